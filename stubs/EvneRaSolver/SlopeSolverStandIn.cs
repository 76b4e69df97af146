// Stand-in: replaces the slope stability solver executables PLAXISLESlopeStability.exe and
// SOLROTORSolver.exe that SYMENIAUtilities.EvneRaSolver starts from the application folder with
// "<input .svm>" "<output>" <ENTER_CODE> [-tmp]. It does no slope analysis: it reads the input
// model (XML), writes it unchanged as the result file, writes the run time in seconds to
// slope-runtime.txt beside the result, and exits with runtime * 10 + EXIT_CODE (SUCCESS = 2,
// FAILURE = 1), the code EvneRaSolver decodes.
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

static class SlopeSolverStandIn
{
    const int FAILURE = 1, SUCCESS = 2;

    static int Main(string[] args)
    {
        var watch = Stopwatch.StartNew();
        if (args.Length < 2) return FAILURE;
        string input = args[0], output = args[1];
        try
        {
            var model = new XmlDocument();
            model.Load(input);
            string dir = Path.GetDirectoryName(Path.GetFullPath(output));
            Directory.CreateDirectory(dir);
            model.Save(output);
            int runtime = (int)watch.Elapsed.TotalSeconds;
            File.WriteAllText(Path.Combine(dir, "slope-runtime.txt"), runtime + Environment.NewLine);
            return runtime * 10 + SUCCESS;
        }
        catch (Exception e)
        {
            Console.Error.WriteLine(e.Message);
            return FAILURE;
        }
    }
}
