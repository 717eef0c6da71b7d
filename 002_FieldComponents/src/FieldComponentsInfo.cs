/*
 * Gives Grasshopper the library's metadata: its name, description, icon, license level, version
 * string, author fields and a fixed Id. The icon is the same resource used by the merge-fields
 * component.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;

namespace FieldComponents
{
	public class FieldComponentsInfo : GH_AssemblyInfo
	{
		public override string Description
		{
			get
			{
				return "提供关于力场创建与分析的电池";
			}
		}
		public override Bitmap Icon
		{
			get
			{
				return Properties.Resources.MergeField_24x24;
			}
		}
		public override GH_LibraryLicense License
		{
			get
			{
				return GH_LibraryLicense.developer;
			}
		}
		public override string Name
		{
			get
			{
				return "力场电池";
			}
		}
		public override string Version
		{
			get
			{
				return "1.0.0.0";
			}
		}
		/// <summary>
		/// This Guid identifies the library to Grasshopper, so changing it makes it a different
		/// assembly.
		/// </summary>
		public override Guid Id
		{
			get
			{
				return new Guid("{933181DF-1C9E-4c8f-8D8A-1840D5E7E061}");
			}
		}
		public override string AuthorName
		{
			get
			{
				return "Robert TelteRa & Associates(selrenor 译)";
			}
		}
		public override string AuthorContact
		{
			get
			{
				return "http://www.grasshopper3d.com (translator@mail.example)";
			}
		}
	}
}
