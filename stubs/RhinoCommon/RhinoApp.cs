// Stand-in for the geometry library's application object: its command line is the console; there is no UI thread apart from the caller's.
using System;
namespace Rhino
{
    public static partial class RhinoApp
    {
        public static void WriteLine(string s) => Console.WriteLine(s);
        public static void WriteLine(string format, params object[] args) => Console.WriteLine(format, args);
        public static bool IsInternetAccessAllowed => true;
        public static event EventHandler AppSettingsChanged;
        public static event EventHandler Closing;
        // runs the call at once on the calling thread
        public static void InvokeOnUiThread(Delegate method, params object[] args) => method.DynamicInvoke(args);
    }
}
