// Stand-in for the sensor cloud service (JSON-RPC 2.0 objects over a raw TCP stream) used by SYMENIA.SensorNet.SenseMetrics.
// It listens on localhost only and answers from an in-memory store: API keys, sensors, nodes, time series and stored files.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace SensorService
{
    public class SensorServiceStandIn : IDisposable
    {
        /// <summary>API key to user name.</summary>
        public Dictionary<string, string> Users { get; } = new Dictionary<string, string>();
        /// <summary>Sensors as the service describes them (id, device, type, props).</summary>
        public List<JObject> Sensors { get; } = new List<JObject>();
        public List<JObject> Nodes { get; } = new List<JObject>();
        /// <summary>(sensor id, metric) to readings by time.</summary>
        public Dictionary<(string sensor, string metric), SortedDictionary<DateTime, double>> Series { get; } =
            new Dictionary<(string, string), SortedDictionary<DateTime, double>>();
        /// <summary>Stored files: id to (props, data uri text).</summary>
        public Dictionary<string, (JObject props, StringBuilder data)> Files { get; } = new Dictionary<string, (JObject, StringBuilder)>();

        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        private readonly List<TcpClient> clients = new List<TcpClient>();
        private int nextFile = 1;
        private const int FileChunk = 65536;

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;
        public string Host => "localhost";

        public void AddReading(string sensor, string metric, DateTime time, double value)
        {
            if (!Series.TryGetValue((sensor, metric), out var s)) Series[(sensor, metric)] = s = new SortedDictionary<DateTime, double>();
            s[time] = value;
        }

        public void Start()
        {
            listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        private void AcceptLoop()
        {
            try
            {
                while (true)
                {
                    var c = listener.AcceptTcpClient();
                    lock (clients) clients.Add(c);
                    new Thread(() => Serve(c)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        private void Serve(TcpClient c)
        {
            string user = null;
            try
            {
                using (var stream = c.GetStream())
                using (var reader = new StreamReader(stream, new UTF8Encoding(false)))
                using (var writer = new StreamWriter(stream, new UTF8Encoding(false)) { AutoFlush = true })
                {
                    string request;
                    while ((request = NextRequest(reader)) != null)
                    {
                        var req = JObject.Parse(request);
                        int id = (int?)req["id"] ?? 0;
                        string method = (string)req["method"];
                        var p = req["params"] as JObject ?? new JObject();
                        void Reply(object result) => writer.Write(JsonConvert.SerializeObject(new { jsonrpc = "2.0", id, result }));
                        void Error(int code, string message) => writer.Write(JsonConvert.SerializeObject(new { jsonrpc = "2.0", id, error = new { code, message } }));

                        if (method == "authenticate")
                        {
                            string code = (string)p["code"];
                            if (code != null && Users.TryGetValue(code, out var name)) { user = name; Reply(new { time = DateTime.UtcNow, USERNAME = name }); }
                            else Error(401, "invalid API key");
                            continue;
                        }
                        if (method == "time") { Reply(new { time = DateTime.UtcNow }); continue; }
                        if (user == null) { Error(403, "not authenticated"); continue; }

                        switch (method)
                        {
                            case "getSensors": Reply(Sensors); break;
                            case "getNodes": Reply(Nodes); break;
                            case "getMetrics":
                                var wanted = (p["sensors"] as JArray)?.Select(t => (string)t).ToList() ?? new List<string>();
                                var metrics = new JObject();
                                foreach (var s in wanted)
                                    metrics[s] = new JArray(Series.Keys.Where(k => k.sensor == s).Select(k => k.metric));
                                Reply(metrics);
                                break;
                            case "getData":
                                Reply(new { requestStatus = "acknowledged" });
                                string sensor = (string)p["sensor"], metric = (string)p["metric"];
                                DateTime? from = (DateTime?)p["startDate"], to = (DateTime?)p["endDate"];
                                if (Series.TryGetValue((sensor, metric), out var series))
                                {
                                    var data = new JObject();
                                    foreach (var kv in series.Where(kv => (from == null || kv.Key >= from) && (to == null || kv.Key <= to)))
                                        data[kv.Key.ToString("o")] = kv.Value;
                                    Reply(new { sensorId = sensor, metric, unit = (string)p["unit"], data });
                                }
                                Reply(new { sensorId = "", metric = "", unit = "", data = new JObject() });
                                break;
                            case "saveFile":
                                string fid = (string)p["id"];
                                if (fid == null) { fid = "file" + nextFile++; Files[fid] = (new JObject(), new StringBuilder()); }
                                if (!Files.TryGetValue(fid, out var f)) { Error(404, "no such file"); break; }
                                f.data.Append((string)p["data"]);
                                int size = (int?)p["size"] ?? f.data.Length;
                                Reply(new { id = fid, percent = (100 * f.data.Length / Math.Max(1, size)).ToString() });
                                break;
                            case "updateFile":
                                string uid = (string)p["id"];
                                if (!Files.TryGetValue(uid, out var uf)) { Error(404, "no such file"); break; }
                                foreach (var prop in ((JObject)p["props"]).Properties()) uf.props[prop.Name.ToLowerInvariant()] = prop.Value;
                                Reply(new { id = uid, percent = "100" });
                                break;
                            case "removeFile":
                                string rid = (string)p["id"];
                                if (!Files.Remove(rid)) { Error(404, "no such file"); break; }
                                Reply(new { id = rid });
                                break;
                            case "findFiles":
                                string type = (string)p["props"]?["TYPE"];
                                Reply(Files.Where(kv => type == null || (string)kv.Value.props["type"] == type)
                                           .Select(kv => new { id = kv.Key, props = new { name = (string)kv.Value.props["name"], type = (string)kv.Value.props["type"], projection_epsg = (int?)kv.Value.props["projection_epsg"] ?? 0 } }));
                                break;
                            case "getFile":
                                string gid = (string)p["id"];
                                if (!Files.TryGetValue(gid, out var gf)) { Error(404, "no such file"); break; }
                                Reply(new { requestStatus = "acknowledged" });
                                string text = gf.data.ToString();
                                int chunks = Math.Max(1, (text.Length + FileChunk - 1) / FileChunk);
                                for (int i = 0; i < chunks; i++)
                                    Reply(new { id = gid, idx = i, data = text.Substring(i * FileChunk, Math.Min(FileChunk, text.Length - i * FileChunk)), size = chunks });
                                Reply(new { requestStatus = "complete" });
                                break;
                            default: Error(-32601, "method not found: " + method); break;
                        }
                    }
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
        }

        /// <summary>
        /// The next request object of the stream, read a character at a time up to its closing brace (braces inside
        /// strings not counted), so nothing waits for input beyond the request; null when the stream ends first.
        /// </summary>
        private static string NextRequest(StreamReader reader)
        {
            var text = new StringBuilder();
            int depth = 0, ch;
            bool inString = false, escaped = false;
            while ((ch = reader.Read()) >= 0)
            {
                if (depth == 0 && ch != '{') continue;
                text.Append((char)ch);
                if (inString)
                {
                    if (escaped) escaped = false;
                    else if (ch == '\\') escaped = true;
                    else if (ch == '"') inString = false;
                }
                else if (ch == '"') inString = true;
                else if (ch == '{') depth++;
                else if (ch == '}' && --depth == 0) return text.ToString();
            }
            return null;
        }

        public void Dispose()
        {
            listener.Stop();
            lock (clients) foreach (var c in clients) c.Close();
        }
    }
}
