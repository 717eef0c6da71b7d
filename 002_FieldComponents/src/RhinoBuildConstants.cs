/// <summary>
/// Compile-time constants describing the Rhino build this project targets. They hold the version as
/// strings and integers, a build timestamp split into separate fields, release and license flags,
/// and an analytics tracking ID. They also hold license Guids and a registry key path built from
/// MAJOR_VERSION.
/// </summary>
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
	public const string GoogleAnalyticsRhinoTrackingID = "YOUR_ANALYTICS_TRACKING_ID";
	public static string RegistryRoot
	{
		get
		{
			return string.Format("Software\\TelteRa\\Rhinoceros\\{0}.0", MAJOR_VERSION);
		}
	}
	public static readonly System.Guid LICENSE_GUID_WINDOWS_WIP = new System.Guid("06BB1079-5A56-47A1-AD6D-0B45183D894B");
	public static readonly System.Guid LICENSE_GUID_COMMERCIAL = new System.Guid("55500D41-3A41-4474-99B3-684032A4F4DF");
	public static readonly System.Guid LICENSE_GUID_MAC_WIP = new System.Guid("647CE25D-B13A-4D7C-8C66-F08C9BFA41DB");
}
