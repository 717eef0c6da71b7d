// Stand-in for the geometry library's application object: its command line is the console.
namespace Rhino
{
    public static partial class RhinoApp
    {
        public static void WriteLine(string s) => System.Console.WriteLine(s);
    }
}
