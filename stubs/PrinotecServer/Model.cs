// Stand-in for the PRINOTEC scripting server: the table of objects of the open project and the
// commands that create and change them. Plain bookkeeping only: no meshing, no calculation
// ("calculate" and "mesh" only record that they were asked).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace PrinotecServer
{
    /// <summary>
    /// A server object. Props maps a property name to the guid of that property.
    /// </summary>
    internal class Obj
    {
        public string Guid, Type;
        public List<string> Commands = new List<string>();
        public Dictionary<string, string> Props = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>
    /// A property: Number (double), Integer (long), Text, Boolean, enum (one of its choices),
    /// Object (guid or null) or List (guids). Staged holds the values set for single phases.
    /// </summary>
    internal class Prop
    {
        public string Guid, Owner, Name, Type;
        public object Value;
        public Dictionary<string, object> Staged = new Dictionary<string, object>();
    }

    internal class State
    {
        public Dictionary<string, Obj> Objects = new Dictionary<string, Obj>();
        public Dictionary<string, Prop> Props = new Dictionary<string, Prop>();
        public Dictionary<string, int> Counters = new Dictionary<string, int>();
    }

    internal class Model
    {
        private const string NULL_GUID = "{00000000-0000-0000-0000-000000000000}";
        private const string GLOBAL = "";

        private static readonly Dictionary<string, string[]> CHOICES = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase)
        {
            ["UnitLength"] = new[] { "mm", "cm", "m", "km", "in", "ft", "yd" },
            ["UnitForce"] = new[] { "N", "kN", "MN", "lbf", "kip" },
            ["UnitTime"] = new[] { "s", "min", "h", "day" },
            ["ModelType"] = new[] { "planestrain", "axisymmetry" },
            ["Distribution"] = new[] { "uniform", "linear" },
        };

        private static readonly string[] GLOBAL_COMMANDS = { "gotosoil", "gotostructures", "gotomesh", "gotoflow", "gotostages", "point", "line",
            "polygon", "pointload", "lineload", "waterlevel", "fixedendanchor", "geogrid", "n2nanchor", "embeddedbeam", "connection",
            "soilmat", "anchormat", "geogridmat", "embeddedbeammat", "phase", "mesh", "calculate", "save", "echo", "nurbssurface" };

        private static readonly string[] GLOBAL_LISTS = { "Points", "Lines", "Polygons", "SoilPolygons", "Soils", "Materials", "PointLoads",
            "LineLoads", "FixedEndAnchors", "Geogrids", "NodeToNodeAnchors", "EmbeddedBeams", "UserWaterLevels", "Connections",
            "NurbsSurfaces", "Phases" };

        private static readonly string[] STRUCTURES = { "FixedEndAnchor", "Geogrid", "NodeToNodeAnchor", "EmbeddedBeam" };

        private State state_;
        private readonly List<string> errors_ = new List<string>();
        private readonly List<string> selection_ = new List<string>();

        internal Model()
        {
            Reset_();
        }

        #region Table

        /// <summary>
        /// An empty project. The global object and its properties keep their guids.
        /// </summary>
        private void Reset_()
        {
            state_ = new State();
            selection_.Clear();
            var global = new Obj { Guid = GLOBAL, Type = "PlxGlobal", Commands = GLOBAL_COMMANDS.ToList() };
            state_.Objects[GLOBAL] = global;
            foreach (var list in GLOBAL_LISTS)
                AddProp_(global, list, "List", new List<string>());
            AddProp_(global, "Project", "Object", NewObj_("Project", null, ("Title", "Text", ""), ("AssociatedProjectID", "Text", ""),
                ("UnitLength", "enum", "m"), ("UnitForce", "enum", "kN"), ("UnitTime", "enum", "day"), ("ModelType", "enum", "planestrain"),
                ("Mode", "Integer", 0L), ("MeshSize", "Number", 0.0), ("CalculationRequests", "Integer", 0L), ("Filename", "Text", ""),
                ("Comments", "Text", "")).Guid);
            AddProp_(global, "Water", "Object", NewObj_("Water", null, ("GlobalWaterLevel", "Object", null)).Guid);
            var contour = NewObj_("SoilContour", null, ("xmin", "Number", 0.0), ("ymin", "Number", 0.0), ("xmax", "Number", 0.0), ("ymax", "Number", 0.0));
            contour.Commands.Add("initializerectangular");
            AddProp_(global, "SoilContour", "Object", contour.Guid);
            Set_(Prop_(NewObj_("Phase", "Phases", ("PreviousPhase", "Object", null)), "Name"), "InitialPhase");
        }

        private static string NameGuid_(string text)
        {
            using (var md5 = System.Security.Cryptography.MD5.Create())
                return new Guid(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))).ToString("B");
        }

        private void AddProp_(Obj owner, string name, string type, object value)
        {
            var prop = new Prop { Guid = NameGuid_(owner.Guid + "." + name), Owner = owner.Guid, Name = name, Type = type, Value = value };
            state_.Props[prop.Guid] = prop;
            owner.Props[name] = prop.Guid;
        }

        /// <summary>
        /// A new object named Type_n (n counts per type), added to the global list given.
        /// </summary>
        private Obj NewObj_(string type, string list, params (string name, string type, object value)[] props)
        {
            var obj = new Obj { Guid = Guid.NewGuid().ToString("B"), Type = type };
            state_.Objects[obj.Guid] = obj;
            var shortType = type.Replace("staged.", "");
            state_.Counters[shortType] = state_.Counters.TryGetValue(shortType, out var n) ? n + 1 : 1;
            AddProp_(obj, "Name", "Text", shortType + "_" + state_.Counters[shortType]);
            foreach (var prop in props)
                AddProp_(obj, prop.name, prop.type, prop.value);
            if (list != null)
                List_(list).Add(obj.Guid);
            return obj;
        }

        private List<string> List_(string globalList) => (List<string>)Prop_(state_.Objects[GLOBAL], globalList).Value;

        private Prop Prop_(Obj obj, string name)
        {
            if (obj == null || !obj.Props.TryGetValue(name, out var guid))
                throw new ScriptError("Object has no property " + name);
            return state_.Props[guid];
        }

        /// <summary>
        /// The object of a guid; an object property stands for the object it holds.
        /// </summary>
        private Obj Target_(string guid)
        {
            if (guid != null && state_.Objects.TryGetValue(guid, out var obj))
                return obj;
            if (guid != null && state_.Props.TryGetValue(guid, out var prop) && prop.Type == "Object" && prop.Value != null)
                return state_.Objects[(string)prop.Value];
            return null;
        }

        private void Set_(Prop prop, object value, string phase = null)
        {
            object stored = null;
            bool ok = true;
            switch (prop.Type)
            {
                case "Number": ok = value is long || value is double; if (ok) stored = Convert.ToDouble(value); break;
                case "Integer": ok = value is long; stored = value; break;
                case "Text": ok = value is string; stored = value; break;
                case "Boolean": ok = value is bool; stored = value; break;
                case "enum":
                    var choices = CHOICES[prop.Name];
                    stored = value is long index && index >= 0 && index < choices.Length ? choices[index]
                        : choices.FirstOrDefault(c => string.Equals(c, value as string, StringComparison.OrdinalIgnoreCase));
                    ok = stored != null; break;
                case "Object": ok = value == null || value is Obj; stored = (value as Obj)?.Guid; break;
                default: ok = false; break;
            }
            if (!ok)
                throw new ScriptError("Cannot set " + prop.Name + " to " + (value is Obj o ? o.Type : value ?? "null"));
            if (phase != null)
                prop.Staged[phase] = stored;
            else
                prop.Value = stored;
        }

        internal JObject ObjData(Obj obj) => new JObject { ["guid"] = obj.Guid, ["type"] = obj.Type, ["islistable"] = false };

        private JObject PropData_(Prop prop) => new JObject { ["guid"] = prop.Guid, ["type"] = prop.Type, ["islistable"] = prop.Type == "List" };

        private JObject MemberData_(Prop prop) => new JObject(PropData_(prop)) { ["ownerguid"] = prop.Owner };

        #endregion

        #region Queries

        internal JObject Members(string guid)
        {
            var obj = Target_(guid);
            // An object property that holds an object lists that object's members and its own set.
            if (obj != null)
                return new JObject
                {
                    ["commands"] = new JArray(state_.Props.ContainsKey(guid) ? obj.Commands.Append("set") : obj.Commands),
                    ["properties"] = new JObject(obj.Props.Select(p => new JProperty(p.Key, PropData_(state_.Props[p.Value]))))
                };
            if (state_.Props.TryGetValue(guid, out var prop))
                return new JObject { ["commands"] = new JArray(prop.Type == "List" ? new string[0] : new[] { "set" }), ["properties"] = new JObject() };
            return new JObject();
        }

        internal Obj FindByName(string name)
        {
            var global = state_.Objects[GLOBAL];
            if (global.Props.TryGetValue(name, out var guid))
                return Target_(guid);
            return state_.Objects.Values.FirstOrDefault(o => o.Guid != GLOBAL && string.Equals(Prop_(o, "Name").Value as string, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// A primitive as a raw value, an object as its description (none as the zero guid), a list
        /// as a listable. Properties of staged objects come as {guid, type, value} for the phase.
        /// </summary>
        internal JObject PropertyValue(string ownerGuid, string name, string phase)
        {
            var owner = Target_(ownerGuid);
            if (owner == null || !owner.Props.TryGetValue(name, out var guid))
                return new JObject();
            var prop = state_.Props[guid];
            var value = !string.IsNullOrEmpty(phase) && prop.Staged.TryGetValue(phase, out var staged) ? staged : prop.Value;
            JToken data = prop.Type == "List" ? PropData_(prop)
                : prop.Type == "Object" ? (value == null ? (JToken)NULL_GUID : ObjData(state_.Objects[(string)value]))
                : new JValue(value);
            if (owner.Type.StartsWith("staged.") && prop.Type != "List")
                data = prop.Type == "Object" ? new JObject { ["type"] = "Object", ["value"] = data }
                    : new JObject { ["guid"] = prop.Guid, ["type"] = prop.Type, ["value"] = data };
            return new JObject { ["properties"] = new JObject { [name] = data } };
        }

        /// <summary>
        /// count, index, sublist, memberindex and membersublist of a list (stopindex exclusive).
        /// </summary>
        internal JObject ListQuery(JObject query)
        {
            var method = query["method"].ToString();
            var names = query["membernames"] as JArray ?? new JArray();
            var reply = new JObject { ["success"] = true, ["methodname"] = method, ["membernames"] = names, ["extrainfo"] = "" };
            try
            {
                if (!state_.Props.TryGetValue(query["guid"].ToString(), out var listProp) || listProp.Type != "List")
                    throw new ScriptError("Object is not a list");
                var items = (List<string>)listProp.Value;
                int start = query["startindex"] != null ? int.Parse(query["startindex"].ToString()) : 0;
                int stop = query["stopindex"] != null ? int.Parse(query["stopindex"].ToString()) : items.Count;
                if (method != "count" && (start < 0 || start >= items.Count && method.EndsWith("index") || stop > items.Count || stop < start))
                    throw new ScriptError("Index out of range");
                var range = items.Skip(start).Take(method.EndsWith("index") ? 1 : stop - start).Select(g => state_.Objects[g]).ToList();
                switch (method)
                {
                    case "count": reply["outputdata"] = items.Count; break;
                    case "index": reply["outputdata"] = ObjData(range[0]); break;
                    case "sublist": reply["outputdata"] = new JArray(range.Select(ObjData)); break;
                    case "memberindex": reply["outputdata"] = new JObject { [names[0].ToString()] = MemberData_(Prop_(range[0], names[0].ToString())) }; break;
                    case "membersublist":
                        reply["outputdata"] = new JObject { [names[0].ToString()] = new JArray(range.Select(o => MemberData_(Prop_(o, names[0].ToString())))) }; break;
                    default: throw new ScriptError("Unknown list method " + method);
                }
            }
            catch (ScriptError err)
            {
                reply["success"] = false;
                reply["extrainfo"] = err.Message;
            }
            return reply;
        }

        internal string LastError(bool clear)
        {
            var last = errors_.LastOrDefault() ?? "";
            if (clear)
                errors_.Clear();
            return last;
        }

        internal JArray Select(string action, string[] guids)
        {
            var objs = (guids ?? new string[0]).Select(g => Target_(g) ?? throw new HttpError(404, "Unknown object " + g)).Select(o => o.Guid).ToList();
            switch (action)
            {
                case "set": selection_.Clear(); selection_.AddRange(objs); break;
                case "append": selection_.AddRange(objs.Except(selection_)); break;
                case "remove": selection_.RemoveAll(objs.Contains); break;
            }
            return new JArray(selection_.Select(g => ObjData(state_.Objects[g])));
        }

        internal void Environment(string action, string fileName)
        {
            switch (action)
            {
                case "new":
                case "close":
                case "recover":
                    Reset_();
                    break;
                case "open":
                    if (!File.Exists(fileName))
                        throw new HttpError(404, "File not found");
                    state_ = JsonConvert.DeserializeObject<State>(File.ReadAllText(fileName));
                    foreach (var obj in state_.Objects.Values)
                        obj.Props = new Dictionary<string, string>(obj.Props, StringComparer.OrdinalIgnoreCase);
                    foreach (var prop in state_.Props.Values.Where(p => p.Value is JArray))
                        prop.Value = ((JArray)prop.Value).ToObject<List<string>>();
                    selection_.Clear();
                    break;
                default:
                    throw new HttpError(400, "Unknown environment action " + action);
            }
        }

        #endregion

        #region Commands

        /// <summary>
        /// Runs one command line; a failure gives success false and goes on the exception stack.
        /// </summary>
        internal JObject Run(string cmd)
        {
            try
            {
                var values = new List<object>();
                var info = "";
                var objs = Execute_(cmd, values, ref info);
                return new JObject
                {
                    ["success"] = true, ["extrainfo"] = info,
                    ["returnedobjects"] = new JArray(objs.Select(ObjData)), ["returnedvalues"] = new JArray(values)
                };
            }
            catch (ScriptError err)
            {
                errors_.Add("exception class : ScriptError\nexception message : " + err.Message);
                return new JObject { ["success"] = false, ["extrainfo"] = err.Message, ["returnedobjects"] = new JArray(), ["returnedvalues"] = new JArray() };
            }
        }

        /// <summary>
        /// <c>command arg ...</c> runs on the global object, <c>{guid}.command arg ...</c> on that
        /// object or property. A line of only a comment is added to the project's comments.
        /// </summary>
        private List<Obj> Execute_(string cmd, List<object> values, ref string info)
        {
            var tokenized = Tokenizer.Tokenize(cmd);
            if (!(bool)tokenized["success"])
                throw new ScriptError("Unrecognized token at position " + tokenized["errorpos"]);
            var tokens = tokenized["tokens"].Where(t => t["type"].ToString() != "comment").ToList();
            if (tokens.Count == 0)
            {
                var comments = Prop_(FindByName("Project"), "Comments");
                comments.Value = (string)comments.Value + cmd.Trim() + "\n";
                return new List<Obj>();
            }
            if (tokens[0]["type"].ToString() != "identifier")
                throw new ScriptError("A command must start with a name");
            int pos = 1;
            string method = tokens[0]["value"].ToString();
            object target = null;
            if (tokens.Count > 1 && tokens[1]["type"].ToString() == "member")
            {
                var member = tokens[1]["value"].ToString();
                target = state_.Props.TryGetValue(method, out var prop) && (prop.Type != "Object" || member.Equals("set", StringComparison.OrdinalIgnoreCase))
                    ? (object)prop : Arg_(method);
                method = member;
                pos = 2;
            }
            var args = Args_(tokens, ref pos);
            if (target is Prop targetProp)
            {
                if (!method.Equals("set", StringComparison.OrdinalIgnoreCase) || args.Count < 1 || args.Count > 2)
                    throw new ScriptError("A property takes only: set [phase] value");
                if (args.Count == 2 && !(args[0] is Obj phase && phase.Type == "Phase"))
                    throw new ScriptError("The first of two arguments of set must be a phase");
                Set_(targetProp, args.Last(), args.Count == 2 ? ((Obj)args[0]).Guid : null);
                return new List<Obj>();
            }
            if (target is Obj targetObj)
                return ObjectCommand_(targetObj, method, args);
            if (target != null)
                throw new ScriptError("Unknown object " + tokens[0]["value"]);
            return GlobalCommand_(method.ToLowerInvariant(), args, values, ref info);
        }

        private List<object> Args_(List<JToken> tokens, ref int pos, bool inGroup = false)
        {
            var args = new List<object>();
            while (pos < tokens.Count)
            {
                var token = tokens[pos++];
                var value = token["value"];
                switch (token["type"].ToString())
                {
                    case "comma": break;
                    case "integer": args.Add(value.ToObject<long>()); break;
                    case "float": args.Add(value.ToObject<double>()); break;
                    case "text": args.Add(value.ToString()); break;
                    case "identifier": args.Add(Arg_(value.ToString())); break;
                    case "minus":
                        var number = pos < tokens.Count ? tokens[pos++]["value"] : null;
                        if (number == null || number.Type != JTokenType.Integer && number.Type != JTokenType.Float)
                            throw new ScriptError("A number must follow a minus sign");
                        args.Add(number.Type == JTokenType.Integer ? (object)(-number.ToObject<long>()) : -number.ToObject<double>());
                        break;
                    case "bracket":
                        if (value.ToString() == ")" && inGroup)
                            return args;
                        if (value.ToString() != "(")
                            throw new ScriptError("Unexpected " + value);
                        var group = Args_(tokens, ref pos, true);
                        args.Add(group.All(a => a is long || a is double) ? (object)group.Select(Convert.ToDouble).ToArray() : group);
                        break;
                    default: throw new ScriptError("Unexpected " + value);
                }
            }
            if (inGroup)
                throw new ScriptError("Missing )");
            return args;
        }

        /// <summary>
        /// True/False, the zero guid (none), or an object by guid or name.
        /// </summary>
        private object Arg_(string ident)
        {
            if (ident.Equals("true", StringComparison.OrdinalIgnoreCase) || ident.Equals("false", StringComparison.OrdinalIgnoreCase))
                return ident.Equals("true", StringComparison.OrdinalIgnoreCase);
            if (ident == NULL_GUID)
                return null;
            if (state_.Props.TryGetValue(ident, out var prop) && prop.Type == "Object")
                return Target_(ident);
            return Target_(ident) ?? FindByName(ident) ?? throw new ScriptError("Unknown object " + ident);
        }

        private List<Obj> ObjectCommand_(Obj obj, string method, List<object> args)
        {
            if (obj.Type == "SoilContour" && method.Equals("initializerectangular", StringComparison.OrdinalIgnoreCase) && args.Count == 4)
            {
                var names = new[] { "xmin", "ymin", "xmax", "ymax" };
                for (int i = 0; i < 4; i++)
                    Set_(Prop_(obj, names[i]), args[i]);
                return new List<Obj>();
            }
            throw new ScriptError("Unknown command " + method + " of " + obj.Type);
        }

        private List<Obj> GlobalCommand_(string method, List<object> args, List<object> values, ref string info)
        {
            var project = FindByName("Project");
            Obj load, line, structure;
            switch (method)
            {
                case "gotosoil": case "gotostructures": case "gotomesh": case "gotoflow": case "gotostages":
                    Set_(Prop_(project, "Mode"), (long)Array.IndexOf(new[] { "gotosoil", "gotostructures", "gotomesh", "gotoflow", "gotostages" }, method));
                    return new List<Obj>();
                case "point":
                    return args.Select(PointArg_).ToList();
                case "line":
                    Count_(args, 2);
                    line = Line_(PointArg_(args[0]), PointArg_(args[1]));
                    return new List<Obj> { Target_((string)Prop_(line, "First").Value), Target_((string)Prop_(line, "Second").Value), line };
                case "polygon":
                case "waterlevel":
                    var points = args.Select(Coordinates_).ToList();
                    if (points.Count < (method == "polygon" ? 3 : 2))
                        throw new ScriptError("Too few points for " + method);
                    var owner = method == "polygon"
                        ? NewObj_("Polygon", "Polygons", ("x", "Number", 0.0), ("y", "Number", 0.0), ("Points", "List", new List<string>()))
                        : NewObj_("WaterLevel", "UserWaterLevels", ("x", "Number", 0.0), ("y", "Number", 0.0), ("Parent", "Object", null), ("Points", "List", new List<string>()));
                    foreach (var p in points)
                        ((List<string>)Prop_(owner, "Points").Value).Add(NewObj_("PolygonPoint", null, ("x", "Number", p[0]), ("y", "Number", p[1])).Guid);
                    if (method == "waterlevel")
                        return new List<Obj> { owner };
                    return new List<Obj> { owner, NewObj_("staged.Soil", "Soils", ("Material", "Object", null), ("Parent", "Object", owner.Guid)) };
                case "pointload":
                case "fixedendanchor":
                    var point = PointArg_(Count_(args, 1)[0]);
                    load = method == "pointload"
                        ? NewObj_("PointLoad", "PointLoads", ("Parent", "Object", point.Guid), ("Fx", "Number", 0.0), ("Fy", "Number", 0.0))
                        : NewObj_("FixedEndAnchor", "FixedEndAnchors", ("Parent", "Object", point.Guid), ("Direction_x", "Number", 1.0),
                            ("Direction_y", "Number", 0.0), ("Material", "Object", null));
                    Pairs_(load, args, 1);
                    return new List<Obj> { point, load };
                case "lineload":
                case "geogrid":
                case "n2nanchor":
                case "embeddedbeam":
                    var first = PointArg_(Count_(args, 2)[0]);
                    var second = PointArg_(args[1]);
                    line = Line_(first, second);
                    structure = method == "lineload"
                        ? NewObj_("LineLoad", "LineLoads", ("Parent", "Object", line.Guid), ("qx_start", "Number", 0.0), ("qy_start", "Number", 0.0),
                            ("qx_end", "Number", 0.0), ("qy_end", "Number", 0.0), ("q_start", "Number", 0.0), ("q_end", "Number", 0.0),
                            ("Distribution", "enum", "uniform"))
                        : method == "geogrid" ? NewObj_("Geogrid", "Geogrids", ("Parent", "Object", line.Guid), ("Material", "Object", null))
                        : method == "n2nanchor" ? NewObj_("NodeToNodeAnchor", "NodeToNodeAnchors", ("Parent", "Object", line.Guid), ("Material", "Object", null))
                        : NewObj_("EmbeddedBeam", "EmbeddedBeams", ("Parent", "Object", line.Guid), ("Material", "Object", null),
                            ("Behaviour", "Text", "Pile"), ("Connection", "Text", "Rigid"));
                    Pairs_(structure, args, 2);
                    if (method == "lineload") // a line load's magnitudes follow from its components
                        foreach (var end in new[] { "start", "end" })
                            Set_(Prop_(structure, "q_" + end), Math.Sqrt(Math.Pow((double)Prop_(structure, "qx_" + end).Value, 2) + Math.Pow((double)Prop_(structure, "qy_" + end).Value, 2)));
                    return new List<Obj> { first, second, line, structure };
                case "connection":
                    var joined = Flatten_(args).OfType<Obj>().Where(o => STRUCTURES.Contains(o.Type)).ToList();
                    if (joined.Count != 2)
                        throw new ScriptError("A connection joins two structures");
                    return new List<Obj> { NewObj_("Connection", "Connections", ("First", "Object", joined[0].Guid), ("Second", "Object", joined[1].Guid)) };
                case "soilmat":
                case "anchormat":
                case "geogridmat":
                case "embeddedbeammat":
                    var material = method == "soilmat"
                        ? NewObj_("SoilMat", "Materials", ("Identification", "Text", ""), ("Comments", "Text", ""), ("gammaUnsat", "Number", 0.0),
                            ("phi", "Number", 0.0), ("cref", "Number", 0.0), ("SoilModel", "Integer", 2L), ("Colour", "Integer", 0L),
                            ("AbsSigmaCI", "Number", 0.0), ("mi", "Number", 0.0), ("GSI", "Number", 0.0))
                        : method == "geogridmat" ? NewObj_("GeogridMat", "Materials", ("Identification", "Text", ""), ("MaterialType", "Text", "Elastic"),
                            ("EA1", "Number", 0.0))
                        : NewObj_(method == "anchormat" ? "AnchorMat" : "EmbeddedBeamMat", "Materials", ("Identification", "Text", ""),
                            ("MaterialType", "Text", "Elastic"), ("FMaxTens", "Number", 0.0), ("Lspacing", "Number", 0.0));
                    Set_(Prop_(material, "Identification"), Prop_(material, "Name").Value);
                    Pairs_(material, args, 0);
                    return new List<Obj> { material };
                case "phase":
                    if (!(Count_(args, 1)[0] is Obj previous && previous.Type == "Phase"))
                        throw new ScriptError("phase takes the previous phase");
                    return new List<Obj> { NewObj_("Phase", "Phases", ("PreviousPhase", "Object", previous.Guid)) };
                case "mesh":
                    Set_(Prop_(project, "MeshSize"), Count_(args, 1)[0]);
                    return new List<Obj>();
                case "calculate":
                    var asked = Prop_(project, "CalculationRequests");
                    asked.Value = (long)asked.Value + 1;
                    info = "Calculation recorded (the stand-in server does not calculate)";
                    return new List<Obj>();
                case "save":
                    if (!(Count_(args, 1)[0] is string path))
                        throw new ScriptError("save takes a file name");
                    Set_(Prop_(project, "Filename"), path);
                    File.WriteAllText(path, JsonConvert.SerializeObject(state_));
                    info = "Project saved as " + path;
                    return new List<Obj>();
                case "echo":
                    values.AddRange(args.Select(a => a is Obj o ? Prop_(o, "Name").Value : a));
                    return new List<Obj>();
                case "nurbssurface":
                    if (args.Count < 7 || !(args[6] is string continuity))
                        throw new ScriptError("nurbssurface (x y z) (x y z) nx ny mindegree maxdegree \"continuity\" (x, y, z) ...");
                    return new List<Obj> { NewObj_("NurbsSurface", "NurbsSurfaces", ("nx", "Integer", args[2]), ("ny", "Integer", args[3]),
                        ("Continuity", "Text", continuity), ("ControlPoints", "Integer", (long)args.Skip(7).Count())) };
            }
            throw new ScriptError("Unknown command " + method);
        }

        private static List<object> Count_(List<object> args, int min)
        {
            if (args.Count < min)
                throw new ScriptError("Too few arguments");
            return args;
        }

        private static IEnumerable<object> Flatten_(IEnumerable<object> args) => args.SelectMany(a => a is List<object> l ? Flatten_(l) : new[] { a });

        private static double[] Coordinates_(object arg)
        {
            if (arg is double[] xy && xy.Length >= 2)
                return xy;
            throw new ScriptError("A point (x y) was expected");
        }

        /// <summary>
        /// A point object as given, or the point at (x y), made if there is none there yet.
        /// </summary>
        private Obj PointArg_(object arg)
        {
            if (arg is Obj obj && obj.Type == "Point")
                return obj;
            var xy = Coordinates_(arg);
            var existing = List_("Points").Select(g => state_.Objects[g])
                .FirstOrDefault(p => (double)Prop_(p, "x").Value == xy[0] && (double)Prop_(p, "y").Value == xy[1]);
            return existing ?? NewObj_("Point", "Points", ("x", "Number", xy[0]), ("y", "Number", xy[1]));
        }

        private Obj Line_(Obj first, Obj second) =>
            NewObj_("Line", "Lines", ("First", "Object", first.Guid), ("Second", "Object", second.Guid));

        /// <summary>
        /// Sets the "name", value pairs that follow the positional arguments.
        /// </summary>
        private void Pairs_(Obj obj, List<object> args, int from)
        {
            if ((args.Count - from) % 2 != 0)
                throw new ScriptError("Property names and values must come in pairs");
            for (int i = from; i < args.Count; i += 2)
                Set_(Prop_(obj, args[i] as string ?? throw new ScriptError("A property name was expected")), args[i + 1]);
        }

        #endregion
    }
}
