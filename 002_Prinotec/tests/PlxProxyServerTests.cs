/*
 * Integration tests drive PlxProxyServer against a separately launched server executable. StandIn
 * starts one process per test class and passes it to the tests by constructor injection. Each test
 * connects its own client, works on the global object through dynamic calls, and checks what the
 * server reports back. SecretStandIn launches the same executable with a password so
 * EncryptionTests can exercise the password path. The assembly attribute makes all tests run one
 * after another.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Newtonsoft.Json.Linq;
using Xunit;

// HttpTrafficLogger is static: the tests must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Prinotec.Tests
{
    /// <summary>
    /// Starts the stand-in PRINOTEC server (stubs/PrinotecServer, copied beside the tests) on a free
    /// localhost port, and stops it after the tests of a class.
    /// </summary>
    public class StandIn : IDisposable
    {
        /// <summary>
        /// Set once in the constructor. Tests that build their own PlxProxyServer, such as the
        /// wrong-password check, reuse it.
        /// </summary>
        public readonly int Port;
        private readonly Process process_;

        public StandIn() : this("") { }

        protected StandIn(string password)
        {
            // Port 0 lets the system pick a free loopback port. The listener is stopped at once so
            // the server process can bind that port.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrinotecServer.exe");
            // With port 5000 and password "s3cret" this gives "--port 5000 --password s3cret". An
            // empty password adds no password option.
            var args = "--port " + Port + (password == "" ? "" : " --password " + password);
            // When the Mono.Runtime type exists, the executable runs through the mono command with
            // its path quoted; otherwise it is started directly. Standard output is redirected in
            // both cases so it can be read below.
            process_ = Process.Start(Type.GetType("Mono.Runtime") != null
                ? new ProcessStartInfo("mono", "\"" + exe + "\" " + args) { UseShellExecute = false, RedirectStandardOutput = true }
                : new ProcessStartInfo(exe, args) { UseShellExecute = false, RedirectStandardOutput = true });
            // Blocks until the server prints its first line, so no test connects before that. The
            // line itself is ignored.
            process_.StandardOutput.ReadLine();
        }

        /// <summary>
        /// A client on a new, empty project.
        /// </summary>
        public PlxProxyServer Connect(string password = "")
        {
            var server = new PlxProxyServer("localhost", Port, password);
            // Every test calls this, so each one gets its own client and starts from New, while
            // all of them share one server process.
            Assert.Equal("OK", server.New());
            return server;
        }

        public void Dispose()
        {
            // Kill ends the server without a shutdown request. Dispose then frees the Process
            // object. xUnit disposes a class fixture after the last test of its class.
            process_.Kill();
            process_.Dispose();
        }
    }

    public class SecretStandIn : StandIn
    {
        public SecretStandIn() : base("s3cret") { }
    }

    /// <summary>
    /// IClassFixture makes xUnit create a single StandIn for every test in this class and pass it
    /// to the constructor.
    /// </summary>
    public class PlxProxyServerTests : IClassFixture<StandIn>
    {
        private readonly StandIn standIn_;

        public PlxProxyServerTests(StandIn standIn)
        {
            standIn_ = standIn;
        }

        /// <summary>
        /// A point as callers pass it: a structure with X and Y fields.
        /// </summary>
        private struct Point2D
        {
            /// <summary>
            /// InputProcessor finds the public fields X and Y and no Z, so such a point is sent as
            /// "(x y)", for example "(4 2)".
            /// </summary>
            public double X, Y;
        }

        private static Point2D P(double x, double y) => new Point2D { X = x, Y = y };

        private static Exception Fails(Action action)
        {
            // Record.Exception returns null when nothing is thrown. The ?. then yields null and
            // the assertion fails, so a call that succeeds also fails the test.
            var ex = Record.Exception(action);
            // The exception type is compared by name only, and the exception is returned so
            // callers can check its message.
            Assert.Equal("PlxScriptingError", ex?.GetType().Name);
            return ex;
        }

        [Fact]
        public void ConnectReadsServerNameAndVersion()
        {
            var server = standIn_.Connect();
            Assert.StartsWith("PRINOTEC 2D", server.FullName);
            Assert.Equal("PRINOTEC 2D", server.Name);
            Assert.True(server.Is2d && !server.Is3d && server.Active);
            // Version parts arrive as strings, "22" and "0", not numbers.
            Assert.Equal("22", server.MajorVersion);
            Assert.Equal("0", server.MinorVersion);
            // A port freed a moment ago has no listener. The client is expected to report Active
            // as false with the short connect timeout rather than throw.
            var nobody = new TcpListener(IPAddress.Loopback, 0);
            nobody.Start();
            var port = ((IPEndPoint)nobody.LocalEndpoint).Port;
            nobody.Stop();
            Assert.False(new PlxProxyServer("localhost", port, connectTimeout: 1).Active);
        }

        [Fact]
        public void GlobalMembersAndPropertiesAreFoundWhateverTheCase()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.gotoStructures();
            // Member names resolve without regard to case. Mode is compared through
            // TryBinaryOperation, which takes a property's Value, so the comparison is against the
            // number itself.
            Assert.True(g.Project.Mode == 1);
            Assert.True(g.project.MODE != 0);
            // Project.Value is itself a proxy, and its PlxType names the server type.
            Assert.Equal("Project", g.Project.Value.PlxType);
        }

        [Fact]
        public void PropertiesAreSetAndReadBack()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            // Assignment goes through TrySetMember, which sends the value with SetObjectProperty
            // only when the member is a PlxProxyProperty.
            g.Project.Title = "Slope";
            g.Project.UnitLength.StrValue = "FT";
            g.Project.UnitTime.Value = "h";
            Assert.Equal("Slope", g.Project.Title.Value);
            // The unit was set as "FT" and is expected back as "ft", in the server's own spelling.
            Assert.Equal("ft", g.Project.UnitLength.StrValue);
            Assert.Equal("h", g.Project.UnitTime.StrValue);
            // An unknown unit is refused, and the server's refusal surfaces as a PlxScriptingError
            // whose message contains "Cannot set".
            Assert.Contains("Cannot set", Fails(() => g.Project.UnitLength.StrValue = "furlong").Message);
        }

        [Fact]
        public void StagedPropertiesKeepAValuePerPhase()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            // Three corner points make one polygon, which becomes Soils[0].
            g.polygon(P(0.0, 0.0), P(4.0, 0.0), P(4.0, 2.0));
            var clay = g.soilmat("Identification", "Clay");
            var stage = g.phase(g.Phases[0]);
            // Indexing Material by a phase picks that phase's value, and [0] picks the first soil.
            // The initial phase is expected to stay null.
            g.Soils.Material[stage][0] = clay;
            Assert.Null(g.Soils.Material[g.Phases[0]][0]);
            // The factory keeps one proxy per guid, so reading the material back gives the very
            // same clay object.
            Assert.Same(clay, g.Soils.Material[stage][0]);
            Assert.Equal(new object[] { clay }, g.Soils.Material[stage].Value);
        }

        [Fact]
        public void StagedListWidePropertiesOfEverySoil()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.polygon(P(0.0, 0.0), P(4.0, 0.0), P(4.0, 2.0));
            // A second polygon makes a second soil. The soils are then set in reverse order to
            // show each index keeps its own value.
            g.polygon(P(0.0, 0.0), P(4.0, 2.0), P(0.0, 2.0));
            var clay = g.soilmat("Identification", "Clay");
            var sand = g.soilmat("Identification", "Sand");
            var stage = g.phase(g.Phases[0]);
            g.Soils.Material[stage][1] = sand;
            g.Soils.Material[stage][0] = clay;
            Assert.Same(sand, g.Soils.Material[stage][1]);
            // The pair [0, 2] is a sublist with an exclusive end: soils 0 and 1.
            Assert.Equal(new object[] { clay, sand }, g.Soils.Material[stage][0, 2]);
        }

        [Fact]
        public void PropertiesAnswerForTheirOwnObject()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.polygon(P(0.0, 0.0), P(4.0, 0.0), P(4.0, 2.0));
            var clay = g.soilmat("Identification", "Clay");
            var sand = g.soilmat("Identification", "Sand");
            var soil = g.Soils[0];
            soil.Material = clay;
            Assert.Equal("Clay", soil.Material.Identification.Value);
            soil.Material = sand;
            Assert.Equal("Sand", soil.Material.Identification.Value);
            // Assigning sand to the soil replaces the reference only; clay keeps its own
            // Identification.
            Assert.Equal("Clay", clay.Identification.Value);
            Assert.Equal("Clay", g.Materials[0].Identification.Value);
        }

        [Fact]
        public void ObjectPropertyHoldingAnObjectTakesSet()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.polygon(P(0.0, 0.0), P(4.0, 0.0), P(4.0, 2.0));
            var soil = g.Soils[0];
            soil.Material = g.soilmat("Identification", "Clay");
            // soil.Material is a property proxy. set is one of its server commands and is invoked
            // through TryInvokeMember.
            soil.Material.set(g.soilmat("Identification", "Sand"));
            Assert.Equal("Sand", soil.Material.Identification.Value);
        }

        [Fact]
        public void TextOfAStagedObjectReadsAsText()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.polygon(P(0.0, 0.0), P(4.0, 0.0), P(4.0, 2.0));
            // The name is expected as a plain string, not a proxy. Value unwraps a staged proxy to
            // the value it carries.
            Assert.Equal("Soil_1", g.Soils[0].Name.Value);
        }

        [Fact]
        public void ListWidePropertiesIndexRangeAndSet()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.point(P(1.0, 10.0), P(2.0, 20.0), P(3.0, 30.0), P(4.0, 40.0));
            Assert.Equal(3.0, g.Points.x[2].Value);
            // The pair [1, 3] covers points 1 and 2, whose x are 2.0 and 3.0.
            Assert.Equal(new[] { 2.0, 3.0 }, ((IEnumerable<object>)g.Points.x[1, 3]).Select(p => (double)((dynamic)p).Value));
            // The new y is read back through the point itself, showing that the list-wide set
            // reached the object.
            g.Points.y[1] = 99.5;
            Assert.Equal(99.5, g.Points[1].y.Value);
        }

        [Fact]
        public void TextArrivesAsItWasGiven()
        {
            var server = standIn_.Connect();
            dynamic g = server.GlobalObject;
            // InputProcessor sends text in double quotes and puts a backslash before " and \, so
            // 12" gravel goes out as "12\" gravel".
            var names = new[] { "Bob's clay", "12\" gravel", "Fill\\old" };
            foreach (var name in names)
                g.soilmat("Identification", name);
            Assert.Equal(names, ((IEnumerable<object>)g.Materials.Identification.Value).Cast<string>());
            g.Project.Title = "Bob's slope";
            Assert.Equal("Bob's slope", g.Project.Title.Value);
            // A raw command line is sent as is. The server is expected to append a line starting
            // with ##~ to the project comments, followed by a newline.
            server.CallAndHandleCommands("##~ it's 12\" \\ done");
            Assert.Equal("##~ it's 12\" \\ done\n", g.Project.Comments.Value);
            // The folder name contains a space and an apostrophe, so the saved path exercises
            // both.
            var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "h002-" + Guid.NewGuid() + " it's")).FullName;
            // The backslash here is the Windows path separator.
            var file = folder + "\\b.json";
            g.save(file);
            Assert.Equal("OK", server.Open(file));
            // The stored filename must match the given path exactly, character for character.
            Assert.Equal(file, g.Project.Filename.Value);
            Directory.Delete(folder, true);
        }

        [Fact]
        public void ListsGiveCountItemsAndSublists()
        {
            dynamic g = standIn_.Connect().GlobalObject;
            g.point(P(0.0, 1.0), P(2.0, 3.0), P(4.0, 5.0));
            var points = g.Points;
            Assert.Equal(3, points.Count);
            Assert.Equal(2.0, points[1].x.Value);
            Assert.Equal(new[] { 2.0, 4.0 }, ((List<PlxProxyObject>)points[1, 3]).Select(p => (double)((dynamic)p).x.Value));
            Assert.Equal(new object[] { 1.0, 3.0, 5.0 }, points.y.Value);
            Assert.Equal(4.0, points.x[2].Value);
            // Enumerating the list proxy through Enumerable.Cast yields the same three points as
            // Count.
            Assert.Equal(3, ((IEnumerable<object>)Enumerable.Cast<object>(points)).Count());
            // With three points, index 3 is one past the end, and the server's error arrives as a
            // PlxScriptingError.
            Assert.Contains("Index out of range", Fails(() => { var _ = points[3]; }).Message);
            // Adds 109 points (i = 3 to 111), so point i has x = 2i and the list holds 112 points.
            for (var i = 3; i < 112; i++)
                g.point(P(2.0 * i, 1.0));
            // Sublist 1 to 112 (end exclusive) gives 111 points.
            Assert.Equal(111, ((List<PlxProxyObject>)points[1, 112]).Count);
            // The single item at index 11 was made with i = 11, so its x is 22.0.
            Assert.Equal(22.0, ((dynamic)((List<PlxProxyObject>)points[11, 12]).Single()).x.Value);
        }

        [Fact]
        public void CommandsReturnObjectsValuesTextOrTrue()
        {
            var server = standIn_.Connect();
            dynamic g = server.GlobalObject;
            var made = g.lineload(P(0.0, 0.0), P(3.0, 0.0), "qy_start", -5.0, "Distribution", "Linear");
            // ToString of a proxy returns its PlxType. lineload is expected to create two points,
            // a line and the load.
            Assert.Equal(new[] { "Point", "Point", "Line", "LineLoad" }, ((List<object>)made).Select(o => o.ToString()));
            // The load's Parent is the line, and that line's Second point was made at x 3.0.
            Assert.Equal(3.0, made[3].Parent.Second.x.Value);
            Assert.Equal(-5.0, g.LineLoads[0].qy_start.Value);
            Assert.Equal("linear", g.LineLoads[0].Distribution.StrValue);
            Assert.Equal("WaterLevel", g.waterlevel(P(0.0, 1.0), P(3.0, 1.0)).PlxType);
            // echo returns its arguments as a JArray in the first reply item.
            Assert.Equal(new JArray(1, "a", 2.5), server.CallAndHandleCommands("echo 1 \"a\" 2.5")[0]);
            Assert.StartsWith("Calculation recorded", g.calculate());
            // The integer count comes back as a long, so 1L is expected.
            Assert.Equal(1L, g.Project.CalculationRequests.Value);
            Assert.Equal(true, g.gotoflow());
        }

        [Fact]
        public void SessionCommandsOpenWhatWasSaved()
        {
            var server = standIn_.Connect();
            dynamic g = server.GlobalObject;
            var file = Path.Combine(Path.GetTempPath(), "h002-" + Guid.NewGuid() + ".json");
            g.fixedEndAnchor(P(1.0, 2.0), "Direction_x", 0.5);
            g.save(file);
            // After Close the project is empty, yet the same global proxy keeps answering.
            Assert.Equal("OK", server.Close());
            Assert.Equal(0, g.FixedEndAnchors.Count);
            Assert.Equal("OK", server.Open(file));
            Assert.Equal(0.5, g.FixedEndAnchors[0].Direction_x.Value);
            Assert.Equal(2.0, g.FixedEndAnchors[0].Parent.y.Value);
            Assert.Equal("OK", server.Recover());
            Assert.Equal(0, g.Points.Count);
            File.Delete(file);
            // Opening a file that no longer exists is expected to fail with a PlxScriptingError.
            Fails(() => server.Open(file));
        }

        [Fact]
        public void ErrorsRaiseScriptingErrorsAndReachGetError()
        {
            var server = standIn_.Connect();
            dynamic g = server.GlobalObject;
            // With no error recorded, GetError returns an empty string.
            Assert.Equal("", server.GetError());
            Assert.Contains("Unknown object", Fails(() => server.CallAndHandleCommands("nobody.set 1")).Message);
            // With clear set to false the message stays, so the next call sees it again and clears
            // it, and the call after that returns "".
            Assert.Contains("Unknown object nobody", server.GetError(clear: false));
            Assert.Contains("Unknown object nobody", server.GetError());
            Assert.Equal("", server.GetError());
        }

        [Fact]
        public void TokenizerGivesTokensOrTheErrorPosition()
        {
            dynamic good = standIn_.Connect().Tokenize("point (1 -2.5) \"a\"");
            Assert.True(good.success);
            var tokens = (List<TokenBase>)good.Tokens;
            Assert.Equal(new[] { "TokenIdentifier", "TokenBracket", "TokenInteger", "TokenMinus", "TokenFloat", "TokenBracket", "TokenText" },
                tokens.Select(t => t.GetType().Name));
            Assert.Equal(2.5f, ((dynamic)tokens[4]).value);
            // The input is 18 characters long, so the closing quote of "a" sits at zero-based
            // position 17.
            Assert.Equal(17, tokens[6].EndPosition);
            dynamic bad = standIn_.Connect().Tokenize("point $");
            Assert.False(bad.success);
            // The $ sits at zero-based position 6, the same counting EndPosition uses.
            Assert.Equal("Unrecognized token at position 6", bad.error);
            // Only "point" was read before the bad character. Tokens throws on a failed result,
            // while PartialTokens keeps what was read.
            Assert.Single((List<TokenBase>)bad.PartialTokens);
            Fails(() => { var _ = bad.Tokens; });
        }

        [Fact]
        public void SelectionFollowsTheServer()
        {
            var server = standIn_.Connect();
            dynamic g = server.GlobalObject;
            List<object> points = g.point(P(0.0, 0.0), P(1.0, 0.0), P(2.0, 0.0));
            var p = points.Cast<PlxProxyObject>().ToArray();
            server.Selection.Set(p[0], p[1]);
            server.Selection.Append(p[2]);
            // Set p0 and p1, append p2, remove p0: p1 and p2 remain. Refresh reloads the list from
            // the server before the check.
            server.Selection.Remove(p[0]);
            server.Selection.Refresh();
            Assert.Equal(new[] { p[1], p[2] }, server.Selection.ToArray());
            server.Selection.Clear();
            Assert.Empty(server.Selection);
        }

        [Fact]
        public void TrafficIsLoggedToFiles()
        {
            var server = standIn_.Connect();
            var log = Path.Combine(Path.GetTempPath(), "h002-" + Guid.NewGuid() + ".log");
            var json = Path.ChangeExtension(log, ".json");
            server.EnableLogging(log);
            // Traffic is saved under this name, which becomes the key of the JSON written by Save.
            HttpTrafficLogger.CurrentTestName = "traffic";
            HttpTrafficLogger.Start();
            server.CallAndHandleCommands("gotomesh");
            HttpTrafficLogger.Save(json);
            HttpTrafficLogger.Stop();
            server.DisableLogging();
            Assert.Contains("gotomesh", File.ReadAllText(log));
            Assert.Contains("gotomesh", JObject.Parse(File.ReadAllText(json))["traffic"].ToString());
            File.Delete(log);
            File.Delete(json);
        }

        [Fact]
        public void ImageReplyDecodesAndKeepsItsData()
        {
            var png = new MemoryStream();
            new System.Drawing.Bitmap(4, 3).Save(png, System.Drawing.Imaging.ImageFormat.Png);
            // The JObject carries the keys CreateImage reads: the content type and the base64 PNG
            // data.
            var image = PlxImage.CreateImage(new JObject { ["ContentType"] = "image/png", ["data"] = Convert.ToBase64String(png.ToArray()) });
            Assert.Equal((4, 3), (image.Image.Width, image.Image.Height));
            var file = Path.Combine(Path.GetTempPath(), "h002-" + Guid.NewGuid() + ".png");
            image.Save(file);
            var saved = new System.Drawing.Bitmap(new MemoryStream(File.ReadAllBytes(file)));
            var bytes = new System.Drawing.Bitmap(new MemoryStream(image.Bytes));
            // The saved file and the in-memory Bytes must both decode to the original 4 by 3
            // image.
            Assert.Equal((4, 3, 4, 3), (saved.Width, saved.Height, bytes.Width, bytes.Height));
            File.Delete(file);
        }
    }

    public class EncryptionTests : IClassFixture<SecretStandIn>
    {
        private readonly SecretStandIn standIn_;

        public EncryptionTests(SecretStandIn standIn)
        {
            standIn_ = standIn;
        }

        [Fact]
        public void PasswordProtectedServerAnswersOnlyTheRightPassword()
        {
            dynamic g = standIn_.Connect("s3cret").GlobalObject;
            g.Project.Title = "Secret";
            Assert.Equal("Secret", g.Project.Title.Value);
            // The same port with a wrong password: New is expected to fail with a
            // PlxScriptingError instead of answering.
            var wrong = new PlxProxyServer("localhost", standIn_.Port, "guess", connectTimeout: 1);
            Assert.Equal("PlxScriptingError", Record.Exception(() => wrong.New())?.GetType().Name);
        }
    }
}
