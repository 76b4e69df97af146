using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using SYMENIA.CalroTec.Geometry;
using Xunit;

namespace CytaDex.Tests
{
    public class SerializationTests
    {
        public class Model
        {
            public Points3 P3;
            public Points2 P2;
            public Points1 P1;
            public Indices I;
        }

        private static Model RoundTrip(Model model)
        {
            var serializer = new XmlSerializer(typeof(Model));
            var text = new StringWriter();
            serializer.Serialize(text, model);
            return (Model)serializer.Deserialize(new StringReader(text.ToString()));
        }

        [Theory]
        [InlineData(3, true)]
        [InlineData(3, false)]
        [InlineData(5000, true)]
        [InlineData(5000, false)]
        public void PointListsReadBackFromXml(int count, bool fullPrecision)
        {
            var random = new Random(count);
            var model = new Model
            {
                P3 = new Points3(Enumerable.Range(0, count).Select(i => new Vec3(random.NextDouble() * 1e3, i, -i * 0.5)).ToArray(), false) { SerializeFullPrecision = fullPrecision },
                P2 = new Points2(Enumerable.Range(0, count).Select(i => new Vec2(i * 0.25, random.NextDouble()))) { SerializeFullPrecision = fullPrecision },
                P1 = new Points1(Enumerable.Range(0, count).Select(i => i / 3.0).ToArray(), false) { SerializeFullPrecision = fullPrecision },
                I = new Indices(Enumerable.Range(0, count).Select(i => i % 7).ToArray()),
            };
            Model back = RoundTrip(model);
            // reduced precision keeps single-precision values
            Func<double, double> kept = v => fullPrecision ? v : (float)v;
            Assert.Equal(model.P3.P.Select(p => new Vec3(kept(p.X), kept(p.Y), kept(p.Z))), back.P3.P);
            Assert.Equal(model.P2.P.Select(p => new Vec2(kept(p.X), kept(p.Y))), back.P2.P);
            Assert.Equal(model.P1.V.Select(kept), back.P1.V);
            Assert.Equal(model.I.I, back.I.I);
            Assert.Equal(fullPrecision, back.P3.SerializeFullPrecision);
        }

        [Fact]
        public void EncryptedFileReadsBackItsLines()
        {
            string folder = Path.Combine(Path.GetTempPath(), "cytadex-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                using (var manager = new EncryptedFilesManager("model", null, null, folder))
                {
                    using (TextFileWriter writer = manager.GetTextFileWriter("mesh.txt"))
                    {
                        writer.WriteLine("NODES 3");
                        writer.Write("1 0.5 ");
                        writer.Write("2.25");
                        writer.WriteLine();
                        writer.WriteLine("ünïcode" + Environment.NewLine + "last");
                    }
                    Assert.Null(manager.GetTextFileReader("other.txt"));
                    using (TextFileReader reader = manager.GetTextFileReader("mesh.txt"))
                    {
                        Assert.Equal(new[] { "NODES 3", "1 0.5 2.25", "ünïcode", "last" }, reader.ReadAllLines());
                    }
                }
                // the file holds no plain text
                string file = Directory.GetFiles(folder).Concat(Directory.GetFiles(Path.GetDirectoryName(folder), Path.GetFileName(folder) + "*")).First(f => f.EndsWith("mesh.txt"));
                Assert.DoesNotContain("NODES", File.ReadAllText(file));
            }
            finally
            {
                foreach (string f in Directory.GetFiles(Path.GetDirectoryName(folder), Path.GetFileName(folder) + "*")) File.Delete(f);
                Directory.Delete(folder, true);
            }
        }
    }
}
