// Stand-in: replaces the slope stability solver executables PLAXISLESlopeStability.exe and
// SOLROTORSolver.exe that SYMENIAUtilities.EvneRaSolver starts from the application folder with
// "<input .svm>" "<output>" <ENTER_CODE> [-tmp]. It does no slope analysis: it reads the input
// model (XML) and writes it as the result file with a slope back end that found no slip surface
// (SYMENIA_Back_End_Model: SlopeBackEnd, and svBESlopeDataSource with the model's system type,
// its SOLROTOR child data if any, and one factor of safety per analysis method, none valid),
// writes the run time in seconds to slope-runtime.txt beside the result, and exits with
// runtime * 10 + EXIT_CODE (SUCCESS = 2, FAILURE = 1), the code EvneRaSolver decodes.
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

static class SlopeSolverStandIn
{
    const int FAILURE = 1, SUCCESS = 2;

    static XmlElement Add(XmlNode parent, string name, string text = null)
    {
        XmlElement e = parent.OwnerDocument.CreateElement(name);
        if (text != null) e.InnerText = text;
        parent.AppendChild(e);
        return e;
    }

    static void AddBackEnd(XmlDocument model)
    {
        XmlElement root = model.DocumentElement;
        XmlNode fe = root.SelectSingleNode("SYMENIA_Front_End_Model");
        XmlNode old = root.SelectSingleNode("SYMENIA_Back_End_Model");
        if (old != null) root.RemoveChild(old);
        XmlElement be = model.CreateElement("SYMENIA_Back_End_Model");
        if (fe != null) root.InsertAfter(be, fe); else root.AppendChild(be);
        Add(be, "SlopeBackEnd", "true");
        XmlElement slope = Add(be, "svBESlopeDataSource");
        XmlNode child = fe?.SelectSingleNode("SolrotorChildInfo");
        if (child != null) slope.AppendChild(child.CloneNode(true));
        XmlElement fos = Add(slope, "FOSAnalysisMethod");
        XmlNodeList methods = fe?.SelectNodes("Model_Configurations/EvneRa_Analysis_Settings/blnAnalysisMethodSelected/boolean");
        for (int i = 0; i < (methods?.Count ?? 0); i++)
        {
            XmlElement one = Add(Add(fos, "ArrayOfMF_FoS"), "MF_FoS");
            Add(one, "ValidFoS", "false");
            Add(one, "HaveSolution", "false");
        }
        string system = fe?.SelectSingleNode("SystemType")?.InnerText;
        if (!string.IsNullOrEmpty(system)) Add(slope, "System_Type_E", system);
    }

    static int Main(string[] args)
    {
        var watch = Stopwatch.StartNew();
        if (args.Length < 2) return FAILURE;
        string input = args[0], output = args[1];
        try
        {
            var model = new XmlDocument();
            model.Load(input);
            AddBackEnd(model);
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
