// Stand-in for Catfood.Shapefile (not served), written from its caller ImportSHPFile: the members it calls.
// Reading is handed on to NetTopologySuite.IO.Esri.Shapefile; each record becomes the Catfood shape class
// of the file's shape type, with its parts as point arrays and its dBASE fields as metadata.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using NetTopologySuite.Geometries;
using Esri = NetTopologySuite.IO.Esri;

namespace Catfood.Shapefile
{
    public enum ShapeType
    {
        Null = 0, Point = 1, PolyLine = 3, Polygon = 5, MultiPoint = 8,
        PointZ = 11, PolyLineZ = 13, PolygonZ = 15, MultiPointZ = 18,
        PointM = 21, PolyLineM = 23, PolygonM = 25, MultiPointM = 28, MultiPatch = 31
    }

    public struct PointD
    {
        public double X, Y, Z, M;
        public PointD(double x, double y, double z = 0, double m = 0) { X = x; Y = y; Z = z; M = m; }
    }

    public struct RectangleD
    {
        public double Left, Top, Right, Bottom;
        public RectangleD(double left, double top, double right, double bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
    }

    public class Shape
    {
        private readonly Dictionary<string, string> _metadata;
        internal Shape(ShapeType type, int recordNumber, Dictionary<string, string> metadata)
        {
            Type = type; RecordNumber = recordNumber; _metadata = metadata;
        }
        public ShapeType Type { get; }
        public int RecordNumber { get; }
        public string[] GetMetadataNames() => _metadata.Keys.ToArray();
        /// <summary>Field names match case-insensitively; a missing field gives null.</summary>
        public string GetMetadata(string propertyName) =>
            propertyName != null && _metadata.TryGetValue(propertyName, out var v) ? v : null;
    }

    public class ShapePoint : Shape
    {
        internal ShapePoint(ShapeType t, int n, Dictionary<string, string> md, PointD p) : base(t, n, md) { Point = p; }
        public PointD Point { get; }
    }
    public class ShapePointM : ShapePoint { internal ShapePointM(ShapeType t, int n, Dictionary<string, string> md, PointD p) : base(t, n, md, p) { } }
    public class ShapePointZ : ShapePoint { internal ShapePointZ(ShapeType t, int n, Dictionary<string, string> md, PointD p) : base(t, n, md, p) { } }

    public class ShapeMultiPoint : Shape
    {
        internal ShapeMultiPoint(ShapeType t, int n, Dictionary<string, string> md, PointD[] pts) : base(t, n, md) { Points = pts; }
        public PointD[] Points { get; }
    }
    public class ShapeMultiPointM : ShapeMultiPoint { internal ShapeMultiPointM(ShapeType t, int n, Dictionary<string, string> md, PointD[] p) : base(t, n, md, p) { } }
    public class ShapeMultiPointZ : ShapeMultiPoint { internal ShapeMultiPointZ(ShapeType t, int n, Dictionary<string, string> md, PointD[] p) : base(t, n, md, p) { } }

    public class ShapePolygon : Shape
    {
        internal ShapePolygon(ShapeType t, int n, Dictionary<string, string> md, List<PointD[]> parts) : base(t, n, md) { Parts = parts; }
        public List<PointD[]> Parts { get; }
    }
    public class ShapePolygonM : ShapePolygon { internal ShapePolygonM(ShapeType t, int n, Dictionary<string, string> md, List<PointD[]> p) : base(t, n, md, p) { } }
    public class ShapePolygonZ : ShapePolygon { internal ShapePolygonZ(ShapeType t, int n, Dictionary<string, string> md, List<PointD[]> p) : base(t, n, md, p) { } }

    public class ShapePolyLine : Shape
    {
        internal ShapePolyLine(ShapeType t, int n, Dictionary<string, string> md, List<PointD[]> parts) : base(t, n, md) { Parts = parts; }
        public List<PointD[]> Parts { get; }
    }
    public class ShapePolyLineM : ShapePolyLine { internal ShapePolyLineM(ShapeType t, int n, Dictionary<string, string> md, List<PointD[]> p) : base(t, n, md, p) { } }
    public class ShapePolyLineZ : ShapePolyLine { internal ShapePolyLineZ(ShapeType t, int n, Dictionary<string, string> md, List<PointD[]> p) : base(t, n, md, p) { } }

    public class Shapefile : IDisposable, IEnumerable<Shape>
    {
        private readonly List<Shape> _shapes = new List<Shape>();

        public Shapefile() { }
        public Shapefile(string path) { Open(path); }

        public ShapeType Type { get; private set; }
        public RectangleD BoundingBox { get; private set; }
        public int Count => _shapes.Count;

        /// <summary>
        /// Open reads every record into memory and closes the NetTopologySuite reader before it
        /// returns, whereas Catfood.Shapefile keeps the shapefile open and reads records only as
        /// they are enumerated.
        /// </summary>
        public void Open(string path)
        {
            _shapes.Clear();
            using (var reader = Esri.Shapefile.OpenRead(path))
            {
                Type = ToShapeType(reader.ShapeType);
                var bb = reader.BoundingBox;
                BoundingBox = new RectangleD(bb.MinX, bb.MaxY, bb.MaxX, bb.MinY);
                int record = 1;
                while (reader.Read(out bool deleted))
                {
                    if (deleted) continue;
                    var md = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    for (int i = 0; i < reader.Fields.Count; i++)
                    {
                        var f = reader.Fields[i];
                        md[f.Name] = f.IsNull ? null : Convert.ToString(f.Value, CultureInfo.InvariantCulture)?.Trim();
                    }
                    var shape = MakeShape(Type, record++, md, reader.Geometry);
                    if (shape != null) _shapes.Add(shape);
                }
            }
        }

        private static ShapeType ToShapeType(Esri.ShapeType t)
        {
            switch (t)
            {
                case Esri.ShapeType.Point: return ShapeType.Point;
                case Esri.ShapeType.PointM: return ShapeType.PointM;
                case Esri.ShapeType.PointZM: return ShapeType.PointZ;
                case Esri.ShapeType.MultiPoint: return ShapeType.MultiPoint;
                case Esri.ShapeType.MultiPointM: return ShapeType.MultiPointM;
                case Esri.ShapeType.MultiPointZM: return ShapeType.MultiPointZ;
                case Esri.ShapeType.PolyLine: return ShapeType.PolyLine;
                case Esri.ShapeType.PolyLineM: return ShapeType.PolyLineM;
                case Esri.ShapeType.PolyLineZM: return ShapeType.PolyLineZ;
                case Esri.ShapeType.Polygon: return ShapeType.Polygon;
                case Esri.ShapeType.PolygonM: return ShapeType.PolygonM;
                case Esri.ShapeType.PolygonZM: return ShapeType.PolygonZ;
                case Esri.ShapeType.MultiPatch: return ShapeType.MultiPatch;
                default: return ShapeType.Null;
            }
        }

        private static PointD ToPoint(Coordinate c) =>
            new PointD(c.X, c.Y, double.IsNaN(c.Z) ? 0 : c.Z, double.IsNaN(c.M) ? 0 : c.M);

        private static PointD[] ToPoints(Coordinate[] cs) => cs.Select(ToPoint).ToArray();

        /// <summary>Polygon parts: each polygon's outer ring, then its holes.</summary>
        private static List<PointD[]> Parts(Geometry g)
        {
            var parts = new List<PointD[]>();
            for (int i = 0; i < g.NumGeometries; i++)
            {
                var part = g.GetGeometryN(i);
                if (part is Polygon poly)
                {
                    parts.Add(ToPoints(poly.ExteriorRing.Coordinates));
                    foreach (var hole in poly.InteriorRings) parts.Add(ToPoints(hole.Coordinates));
                }
                else parts.Add(ToPoints(part.Coordinates));
            }
            return parts;
        }

        private static Shape MakeShape(ShapeType t, int n, Dictionary<string, string> md, Geometry g)
        {
            if (g == null || g.IsEmpty) return new Shape(ShapeType.Null, n, md);
            switch (t)
            {
                case ShapeType.Point: return new ShapePoint(t, n, md, ToPoint(g.Coordinate));
                case ShapeType.PointM: return new ShapePointM(t, n, md, ToPoint(g.Coordinate));
                case ShapeType.PointZ: return new ShapePointZ(t, n, md, ToPoint(g.Coordinate));
                case ShapeType.MultiPoint: return new ShapeMultiPoint(t, n, md, ToPoints(g.Coordinates));
                case ShapeType.MultiPointM: return new ShapeMultiPointM(t, n, md, ToPoints(g.Coordinates));
                case ShapeType.MultiPointZ: return new ShapeMultiPointZ(t, n, md, ToPoints(g.Coordinates));
                case ShapeType.Polygon: return new ShapePolygon(t, n, md, Parts(g));
                case ShapeType.PolygonM: return new ShapePolygonM(t, n, md, Parts(g));
                case ShapeType.PolygonZ: return new ShapePolygonZ(t, n, md, Parts(g));
                case ShapeType.PolyLine: return new ShapePolyLine(t, n, md, Parts(g));
                case ShapeType.PolyLineM: return new ShapePolyLineM(t, n, md, Parts(g));
                case ShapeType.PolyLineZ: return new ShapePolyLineZ(t, n, md, Parts(g));
                default: return new Shape(t, n, md);
            }
        }

        public IEnumerator<Shape> GetEnumerator() => _shapes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        /// <summary>
        /// Dispose only empties the list of shapes, since no file stays open after Open;
        /// Catfood.Shapefile's Dispose closes the files it holds open for enumeration.
        /// </summary>
        public void Dispose() => _shapes.Clear();
    }
}
