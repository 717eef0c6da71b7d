/*
 * Registers the component library with Grasshopper, supplying its name, description, icon,
 * version, id, license level and author details for the library window.
 */
using System;
using System.Drawing;
using System.Reflection;
using Grasshopper;
using Grasshopper.Kernel;

// Set the plug-in description (which will appear in the Grasshopper Component Libary window) for this assembly.
[assembly: AssemblyDescription("提供用于变换和畸变操作的电池")]

public class XFormComponentsInfo : GH_AssemblyInfo
{
  public override string Description
  {
    // Returns the same text as the assembly description attribute above.
    get { return "提供用于变换和畸变操作的电池"; }
  }

  public override Bitmap Icon
  {
    get { return XformComponents.Properties.Resources.TransformComponentsLibrary; }
  }

  public override GH_LibraryLicense License
  { get { return GH_LibraryLicense.developer; } }

  public override string Name
  {
    get
    { return "变换电池"; }
  }

  public override string Version
  {
    get
    { return "1.0.0.0"; }
  }

  /// <summary>
  /// Grasshopper uses this Guid to identify the assembly, so it must not change between releases.
  /// </summary>
  public override Guid Id
  {
    get
    { return new Guid("{AC1AF2EC-B5E5-4188-92C2-7ECCCE783090}"); }
  }

  public override string AuthorName
  {
    get
    { return "Example Works(示例译者 译)"; }
  }

  public override string AuthorContact
  {
    get
    { return "http://www.xform-plugin.example (translator@xform-plugin.example)"; }
  }
}
