// Stand-in for the outside seismic solver executable (SeismicAnalysisApp.exe) started by TalbeNo.SeismicAnalysisModel.
// It does no dynamic analysis: it reads the general controls the program wrote for the project
// ("<execute path>\input\<project>.temp"), checks that the input files named there exist (Mesh, Soils, BodyForces and
// the ForceFunctions files), writes a run log, writes the result file named by "ResultFile>" into the output folder as
// the mesh it was given (the FEM3D mesh text: nodes and elements, one zone per region, every displacement 0), and on
// success writes "output\ProcessFinished.txt", the file Miscelllaneous.CheckModelResultFile reads back.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace SeismicSolver
{
    public static class Program
    {
        static string LocalPath(string p) => p.Trim().Replace('\\', Path.DirectorySeparatorChar);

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
                string Value(string key) => lines.Where(l => l.StartsWith(key + ">")).Select(l => l.Substring(key.Length + 1).Trim()).FirstOrDefault();
                var inputs = new List<string> { Value("Mesh"), Value("Soils"), Value("BodyForces") };
                int f = Array.FindIndex(lines, l => l.StartsWith("ForceFunctions>"));
                if (f >= 0)
                    inputs.AddRange(lines.Skip(f + 1).Take(int.Parse(Value("ForceFunctions"), CultureInfo.InvariantCulture)));
                foreach (string input in inputs)
                {
                    if (input != null && File.Exists(LocalPath(input))) continue;
                    log.Add("Missing input: " + input);
                    ok = false;
                }
                log.Add($"Input files: {inputs.Count}");
                string result = Value("ResultFile");
                if (ok && !string.IsNullOrEmpty(result))
                {
                    WriteResult(LocalPath(Value("Mesh")), Path.Combine(outputDir, result), project);
                    log.Add("Result: " + result);
                }
            }
            log.Add(ok ? "Run finished." : "Run failed.");
            File.WriteAllLines(Path.Combine(outputDir, project + ".log"), log);
            if (ok) File.WriteAllText(Path.Combine(outputDir, "ProcessFinished.txt"), DateTime.Now.ToString("o") + Environment.NewLine);
            return ok ? 0 : 1;
        }

        // The mesh as SVSeismicUtilities.Write_FEM3D_Mesh writes it: "#nSpaceDim" (dimension, units), "#NP" (node and
        // element counts), "#Node X Y Z" rows, "#Elem MatNo RegionNo Nodes..." rows and "#NRegion" names. The result is
        // the results (.dat) text the program reads: Xm, Ym (Zm) and Ux, Uy (Uz), one zone per region at time 0.
        static void WriteResult(string meshFile, string datFile, string project)
        {
            string[] mesh = File.ReadAllLines(meshFile);
            string[] Row(int i) => mesh[i].Split(new[] { '\t', ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
            int At(string head) => Array.FindIndex(mesh, l => l.StartsWith(head));
            int dim = int.Parse(Row(At("#nSpaceDim") + 1)[0], CultureInfo.InvariantCulture);
            bool imperial = Row(At("#nSpaceDim") + 1)[1] == "1";
            string[] counts = Row(At("#NP,") + 1);
            int np = int.Parse(counts[0], CultureInfo.InvariantCulture);
            int ne = int.Parse(counts[1], CultureInfo.InvariantCulture) + int.Parse(counts[2], CultureInfo.InvariantCulture);
            int nodes = At("#Node\tX");
            int elems = At("#Elem");
            int names = At("#NRegion");
            var regionNames = Enumerable.Range(names + 2, int.Parse(Row(names + 1)[0], CultureInfo.InvariantCulture)).Select(i => mesh[i].Trim()).ToList();
            var elements = Enumerable.Range(elems + 1, ne).Select(Row).ToList();

            var dat = new List<string>
            {
                $"TITLE=\"{project} lengthunit:{(imperial ? "ft" : "m")} timeunit:sec\"",
                dim == 3 ? "VARIABLES=\"Xm\",\"Ym\",\"Zm\",\"Ux\",\"Uy\",\"Uz\"" : "VARIABLES=\"Xm\",\"Ym\",\"Ux\",\"Uy\""
            };
            for (int r = 1; r <= regionNames.Count; r++)
            {
                var own = elements.Where(e => e[2] == r.ToString(CultureInfo.InvariantCulture)).ToList();
                if (own.Count == 0) continue;
                int corners = own[0].Length - 3;
                string type = corners == 2 ? "FELINESEG" : dim == 3 ? (corners == 4 ? "FETETRAHEDRON" : "FEBRICK") : (corners == 3 ? "FETRIANGLE" : "FEQUADRILATERAL");
                dat.Add($"ZONE T=\"{regionNames[r - 1]}\", N={np}, E={own.Count}, ZONETYPE={type}, DATAPACKING=POINT, SOLUTIONTIME=0");
                for (int i = 1; i <= np; i++)
                {
                    string[] xyz = Row(nodes + i);
                    dat.Add(string.Join(" ", xyz.Skip(1).Take(dim == 3 ? 3 : 2).Concat(Enumerable.Repeat("0", dim == 3 ? 3 : 2))));
                }
                dat.AddRange(own.Select(e => string.Join(" ", e.Skip(3))));
            }
            File.WriteAllLines(datFile, dat);
        }
    }
}
