// Stand-in: replaces the two online services SYMENIAUtilities.Miscelllaneous calls, on this machine.
//  - the cloud time service (GlobalSettings.ServerTimeURL, read by GetServerTime): any path ending
//    in "time.php" answers this machine's current local time as "yyyy-MM-dd HH:mm:ss";
//  - the URL-lookup service (GlobalSettings.BUDDIServiceURL, read by OpenBUDDIURL): a path ending
//    in "/GetUrl" answers {"resultInfo":{"resultCount":n,"message":""},"result":{"url":...}} for the
//    query's url name, looked up in a table file of "name=url" lines ("name@region=url" for one
//    region); an unknown name gives resultCount 0.
// Usage: CloudServices <listener prefix, e.g. http://localhost:8765/> <url table file>
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

static class CloudServices
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: CloudServices <prefix> <url table file>");
            return 1;
        }
        var table = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        foreach (var line in File.ReadAllLines(args[1]))
        {
            int eq = line.IndexOf('=');
            if (eq > 0) table[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
        }
        var listener = new HttpListener();
        listener.Prefixes.Add(args[0]);
        listener.Start();
        Console.WriteLine("listening on " + args[0]);
        while (true)
        {
            var ctx = listener.GetContext();
            string path = ctx.Request.Url.AbsolutePath, body;
            if (path.EndsWith("time.php", StringComparison.OrdinalIgnoreCase))
                body = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
            else if (path.EndsWith("/GetUrl", StringComparison.OrdinalIgnoreCase))
                body = Lookup(table, ctx.Request.QueryString["url"] ?? "", ctx.Request.QueryString["region"] ?? "");
            else
            {
                ctx.Response.StatusCode = 404;
                body = "";
            }
            var bytes = Encoding.UTF8.GetBytes(body);
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }
    }

    static string Lookup(Dictionary<string, string> table, string name, string region)
    {
        string url;
        bool found = (region.Length > 0 && table.TryGetValue(name + "@" + region, out url)) || table.TryGetValue(name, out url);
        return "{\"resultInfo\":{\"resultCount\":" + (found ? 1 : 0) + ",\"message\":\"\"},\"result\":{\"url\":" +
               (found ? "\"" + url.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"" : "null") + "}}";
    }
}
