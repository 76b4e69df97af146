// Stand-in for the PRINOTEC scripting server: the HTTP+JSON server that the PRINOTEC 2D host program
// runs on localhost, which is not to be had here. It answers the endpoints that the 002 client
// (Prinotec.dll) uses, with the JSON shapes that client reads, over the object table in Model.cs.
// It does no finite-element work. Start: mono PrinotecServer.exe [--port 10000] [--password text]
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace PrinotecServer
{
    /// <summary>
    /// Serves JSON requests on localhost one at a time: Main reads --port and --password as
    /// flag-value pairs, then loops forever taking each HttpListener context, handing it to one
    /// shared Server and closing the response even when handling throws. Server reads the body as a
    /// JSON object and, when a password was given, first replaces it with the Blowfish-decrypted
    /// RequestData. It then routes on the URL path to the matching Model call and wraps the result
    /// under that endpoint's key. HttpError carries a status and reason out of that path, and any
    /// other exception becomes a 500 with a bugreport.
    /// </summary>
    internal static class Program
    {
        internal const string SERVER_NAME = "PRINOTEC 2D 22.0.0.1234";

        private static int Main(string[] args)
        {
            int port = 10000;
            string password = "";
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--password") password = args[i + 1];
            }
            var listener = new HttpListener();
            listener.Prefixes.Add("http://localhost:" + port + "/");
            listener.Start();
            Console.WriteLine("PRINOTEC scripting server stand-in listening on localhost:" + port);
            var server = new Server(password);
            while (true)
            {
                var ctx = listener.GetContext();
                try { server.Handle(ctx); }
                catch (Exception ex) { Console.Error.WriteLine(ex); }
                finally { ctx.Response.Close(); }
            }
        }
    }

    /// <summary>
    /// Reads a request, passes it to its endpoint, writes the reply. A failure inside the server
    /// answers 500 with a bug report; a password mismatch answers 401.
    /// </summary>
    internal class Server
    {
        private readonly string password_;
        private readonly Model model_ = new Model();

        internal Server(string password)
        {
            password_ = password;
        }

        internal void Handle(HttpListenerContext ctx)
        {
            string body;
            using (var reader = new StreamReader(ctx.Request.InputStream, Encoding.UTF8))
                body = reader.ReadToEnd();
            int status = 200;
            string reason = "OK";
            JToken reply;
            bool decrypted = false;
            try
            {
                var request = JObject.Parse(body);
                if (password_ != "")
                {
                    if (request["Code"] == null || request["RequestData"] == null)
                        throw new HttpError(401, "Password required");
                    try { request = JObject.Parse(Prinotec.BlowFish.Decrypt(request["RequestData"].ToString(), request["Code"].ToString(), password_)); }
                    catch (Exception) { throw new HttpError(401, "Wrong password"); }
                    decrypted = true;
                }
                var action = (JObject)request["action"];
                reply = Dispatch_(ctx.Request.Url.AbsolutePath.Trim('/'), action);
            }
            catch (HttpError err)
            {
                status = err.Status;
                reason = err.Message;
                reply = new JObject();
            }
            catch (Exception ex)
            {
                status = 500;
                reason = "Internal Server Error";
                reply = new JObject
                {
                    ["bugreport"] = "exception class : " + ex.GetType().FullName + "\nexception message : " + ex.Message.Replace("\n", " ")
                        + "\n\nmain thread (" + Environment.CurrentManagedThreadId + "):\n" + ex.StackTrace + "\nthread"
                };
            }
            // Without the password the client gets no body; with it, every reply is encrypted.
            var text = password_ != "" && !decrypted ? "" : reply.ToString(Formatting.None);
            if (decrypted)
                text = new JObject { ["Response"] = Prinotec.BlowFish.Encrypt(text, password_, out var code), ["Code"] = code }.ToString(Formatting.None);
            var bytes = Encoding.UTF8.GetBytes(text);
            ctx.Response.StatusCode = status;
            ctx.Response.StatusDescription = reason;
            ctx.Response.ContentType = "application/json; charset=utf-8";
            ctx.Response.AddHeader("Server", Program.SERVER_NAME);
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
        }

        private JToken Dispatch_(string endpoint, JObject action)
        {
            switch (endpoint)
            {
                case "members":
                    var queries = new JObject();
                    foreach (var guid in action["members"][0].ToString().Split(new[] { ", " }, StringSplitOptions.None))
                        queries[guid] = model_.Members(guid);
                    return new JObject { ["queries"] = queries };
                case "namedobjects":
                    var named = new JObject();
                    foreach (var name in action["namedobjects"])
                    {
                        var obj = model_.FindByName(name.ToString());
                        named[name.ToString()] = new JObject
                        {
                            ["success"] = obj != null,
                            ["extrainfo"] = obj != null ? "" : "Object \"" + name + "\" not found",
                            ["returnedobject"] = obj != null ? model_.ObjData(obj) : null
                        };
                    }
                    return new JObject { ["namedobjects"] = named };
                case "propertyvalues":
                    return new JObject
                    {
                        ["queries"] = new JArray(action["propertyvalues"].Select(q => new JObject
                        {
                            [q["owner"].ToString()] = model_.PropertyValue(q["owner"].ToString(), q["propertyname"].ToString(), q["phaseguid"]?.ToString())
                        }))
                    };
                case "list":
                    return new JObject { ["listqueries"] = new JArray(action["listqueries"].Select(q => model_.ListQuery((JObject)q))) };
                case "commands":
                    return new JObject { ["commands"] = new JArray(action["commands"].Select(c => new JObject { ["feedback"] = model_.Run(c.ToString()) })) };
                case "environment":
                    model_.Environment(action["name"].ToString(), action["filename"]?.ToString() ?? "");
                    return new JObject();
                case "exceptions":
                    return new JObject { ["exceptions"] = new JArray(model_.LastError(action["name"].ToString() == "getlast")) };
                case "selection":
                    return new JObject { ["selection"] = model_.Select(action["name"].ToString(), action["objects"]?.Select(o => o.ToString()).ToArray()) };
                case "tokenizer":
                    return new JObject { ["tokenize"] = new JArray(action["tokenize"].Select(c => Tokenizer.Tokenize(c.ToString()))) };
            }
            throw new HttpError(404, "Unknown endpoint " + endpoint);
        }
    }

    internal class HttpError : Exception
    {
        internal HttpError(int status, string reason) : base(reason) { Status = status; }
        internal int Status { get; }
    }

    /// <summary>
    /// An error of a script command: the command fails and the text goes on the exception stack.
    /// </summary>
    internal class ScriptError : Exception
    {
        internal ScriptError(string msg) : base(msg) { }
    }
}
