// Stand-in for the outside FlexPDE 7 solver (FlexPDE7.exe), run by GlobalSettings.RunFlexPDETestFile as "FlexPDE7 /S <file>.pde".
// It solves nothing. It checks that the script exists and writes the debug file the probe reads
// (Documents/FlexPDE7user/FlexPDE7_debug.txt) with a first line naming this stand-in, which is no licensed
// ("Professional") edition, so the program's FlexPDE licence checks stay unauthorized.
using System;
using System.IO;
using System.Linq;

namespace FlexPDE
{
    public static class Program
    {
        public const string VersionLine = "FlexPDE Stand-in Version 7.00/W64";

        public static int Main(string[] args)
        {
            string script = args.LastOrDefault(a => !a.Equals("/S", StringComparison.OrdinalIgnoreCase));
            string userDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "FlexPDE7user");
            Directory.CreateDirectory(userDir);
            bool found = script != null && File.Exists(script);
            File.WriteAllLines(Path.Combine(userDir, "FlexPDE7_debug.txt"), new[]
            {
                VersionLine,
                found ? "Script " + Path.GetFileName(script) + " read; no solution computed by the stand-in." : "Script not found: " + script
            });
            return found ? 0 : 1;
        }
    }
}
