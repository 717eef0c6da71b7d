/*
 * Registers the plugin library with Grasshopper: CurveComponentsInfo overrides GH_AssemblyInfo so
 * the host can read the library's name, description, icon, license kind, version, author and a
 * fixed identifier, while RhinoBuildConstants holds compile-time build values and a registry path
 * derived from them.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using CurveComponents.Properties;

internal static class RhinoBuildConstants
{ 
    public const string VERSION_STRING = "6.28.20199.17141";
    public const string MAJOR_MINOR_VERSION_STRING = "6.28";
    public const string MAJOR_VERSION_STRING = "6";
    public const int MAJOR_VERSION = 6;
    public const int MINOR_VERSION = 28;
    public const int YEAR = 2020;
    public const int MONTH = 7;
    public const int DAY_OF_MONTH = 17;
    public const int HOUR = 17;
    public const int MINUTE = 14;
    public const bool PRE_RELEASE = false;
    public const bool USE_COMMERCIAL_LICENSE = true;
    public const string GoogleAnalyticsRhinoTrackingID = "UA-XXXXXX-XX";
    /// <summary>
    /// Built on each read from the major-version constant, so with MAJOR_VERSION at 6 the path ends
    /// in "6.0"; changing that constant moves the path with it.
    /// </summary>
    public static string RegistryRoot{ get { return "Software\\TelteRa\\Rhinoceros\\" + MAJOR_VERSION + ".0"; }}
    public static readonly Guid LICENSE_GUID_WINDOWS_WIP = new Guid("06BB1079-5A56-47A1-AD6D-0B45183D894B");
    public static readonly Guid LICENSE_GUID_COMMERCIAL = new Guid("55500D41-3A41-4474-99B3-684032A4F4DF");
    public static readonly Guid LICENSE_GUID_MAC_WIP = new Guid("647CE25D-B13A-4D7C-8C66-F08C9BFA41DB");
}

public class CurveComponentsInfo : GH_AssemblyInfo
{
	public override string Description{get{return "提供曲线创建，操作和分析的电池";}}
	public override Bitmap Icon{get{return Resources.CurveComponentLibrary;}}
	public override GH_LibraryLicense License{get{return GH_LibraryLicense.developer;}}
	public override string Name {get {return "曲线电池";}}
	public override string Version { get { return "1.0.0.0"; } }
	/// <summary>
	/// A new Guid object is made on each call, but its value is constant; it must stay the same
	/// across builds for the assembly to keep one identity.
	/// </summary>
	public override Guid Id { get { return new Guid("{A36F8C3F-A2DA-46a5-85B4-D0F6CAA50E89}"); } }
	public override string AuthorName { get { return "Sample Design Studio(示例译者 译)"; } }
	public override string AuthorContact { get { return "http://www.vendor.example (translator@mail.example)"; } }
}
