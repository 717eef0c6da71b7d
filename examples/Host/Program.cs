/*
 * Dispatches on the arguments: "list" has HostSession list to standard output, "run" feeds a
 * script file, or standard input for -, to a HostSession writing to standard output, and anything
 * else prints usage and returns 2.
 */
using System;
using System.IO;

namespace Host
{
    static class Program
    {
        /// <summary>Host.exe list | Host.exe run SCRIPT (a file, or - for standard input)</summary>
        static int Main(string[] args)
        {
            // Passing false means no byte order mark, so the output starts with the text itself.
            Console.OutputEncoding = new System.Text.UTF8Encoding(false);
            if (args.Length == 1 && args[0] == "list") { HostSession.List(Console.Out); return 0; }
            if (args.Length == 2 && args[0] == "run")
            {
                using (var script = args[1] == "-" ? Console.In : File.OpenText(args[1]))
                    new HostSession(Console.Out).Run(script);
                return 0;
            }
            Console.Error.WriteLine("usage: Host.exe list | Host.exe run SCRIPT|-");
            return 2;
        }
    }
}
