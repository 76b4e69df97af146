// Stand-in for the outside seismic solver executable (SeismicAnalysisApp.exe) started by TalbeNo.SeismicAnalysisModel.
// It does no dynamic analysis: it reads the general controls the program wrote for the project
// ("<execute path>\input\<project>.temp"), checks that the input files named there exist, writes a run log,
// and on success writes "output\ProcessFinished.txt", the file Miscelllaneous.CheckModelResultFile reads back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SeismicSolver
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: SeismicAnalysisApp <project execute path> <project name> [controls]");
                return 2;
            }
            string root = args[0].Replace('\\', Path.DirectorySeparatorChar).TrimEnd(Path.DirectorySeparatorChar);
            string project = args[1];
            string inputDir = Path.Combine(root, "input");
            string outputDir = Path.Combine(root, "output");
            Directory.CreateDirectory(outputDir);
            var log = new List<string> { $"Seismic solver stand-in: project {project} in {root}, controls '{string.Join(" ", args.Skip(2))}'" };

            string controls = Path.Combine(inputDir, project + ".temp");
            bool ok = File.Exists(controls);
            if (!ok)
                log.Add("Missing general controls: " + controls);
            else
            {
                string[] lines = File.ReadAllLines(controls);
                log.Add($"General controls: {lines.Length} lines");
                log.AddRange(lines.Take(2));
                int inputs = Directory.GetFiles(inputDir).Length;
                log.Add($"Input files: {inputs}");
            }
            log.Add(ok ? "Run finished." : "Run failed.");
            File.WriteAllLines(Path.Combine(outputDir, project + ".log"), log);
            if (ok) File.WriteAllText(Path.Combine(outputDir, "ProcessFinished.txt"), DateTime.Now.ToString("o") + Environment.NewLine);
            return ok ? 0 : 1;
        }
    }
}
