/*
 * Finds the regions that a set of plan segments encloses and arranges them into a nesting tree.
 * Faces nodes and polygonizes the segments once and caches the result. Outlines merges the
 * regions' outer rings into one outline per connected group. Tree hangs each region under the
 * smallest hole ring containing its inside point, then sets depths from the outermost rings
 * inward.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.Polygonize;
using NetTopologySuite.Operation.Union;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// The regions (faces) the segments enclose. NetTopologySuite nodes the segments where they
    /// cross and polygonizes them; dangling segments bound nothing and are dropped. The
    /// unbounded region has as holes the outlines of the connected groups of regions; the tree
    /// nests each region under the hole (of the unbounded region or of another region) that
    /// directly holds it.
    /// </summary>
    public partial class Arrangement2
    {
        private readonly List<LineSegment2> _segments = new List<LineSegment2>();
        /// <summary>
        /// Null until Faces first runs; after that Faces returns this list unchanged, even when it
        /// is empty.
        /// </summary>
        private List<Face> _faces;
        private readonly GeometryFactory _factory = new GeometryFactory();

        /// <summary>
        /// Inside is a point strictly within the region, used for containment tests. Area comes
        /// from NetTopologySuite and excludes the holes.
        /// </summary>
        private sealed class Face
        {
            public Poly2 Outer;
            public List<Poly2> Holes = new List<Poly2>();
            public Vec2 Inside;
            public double Area;
        }

        /// <summary>
        /// NetTopologySuite rings repeat the first coordinate at the end, so that copy is dropped:
        /// a ring of 5 coordinates gives a 4-vertex Poly2.
        /// </summary>
        private static Poly2 ToPoly(LineString ring)
        {
            Coordinate[] c = ring.Coordinates;
            var poly = new Poly2(c.Length - 1);
            for (int i = 0; i < c.Length - 1; i++) poly.P[i] = new Vec2(c[i].X, c[i].Y);
            return poly;
        }

        private List<Face> Faces()
        {
            if (_faces != null) return _faces;
            _faces = new List<Face>();
            if (_segments.Count == 0) return _faces;
            // Segments whose ends coincide are dropped, since they can bound nothing.
            var lines = _segments.Where(s => s.StartPoint.X != s.EndPoint.X || s.StartPoint.Y != s.EndPoint.Y)
                .Select(s => (Geometry)_factory.CreateLineString(new[] { new Coordinate(s.StartPoint.X, s.StartPoint.Y), new Coordinate(s.EndPoint.X, s.EndPoint.Y) }))
                .ToArray();
            // The union splits the segments at every crossing. Without it the polygonizer would
            // miss regions formed by segments that cross without sharing an end point.
            Geometry noded = _factory.CreateMultiLineString(lines.Cast<LineString>().ToArray()).Union();
            var polygonizer = new Polygonizer();
            polygonizer.Add(noded);
            foreach (Polygon polygon in polygonizer.GetPolygons().Cast<Polygon>())
            {
                var face = new Face { Outer = ToPoly(polygon.ExteriorRing), Area = polygon.Area };
                foreach (LineString hole in polygon.InteriorRings) face.Holes.Add(ToPoly(hole));
                // InteriorPoint lies inside the polygon, unlike a centroid, which can fall in a
                // hole or outside a concave region.
                Point inside = polygon.InteriorPoint;
                face.Inside = new Vec2(inside.X, inside.Y);
                _faces.Add(face);
            }
            return _faces;
        }

        /// <summary>
        /// The outlines of the connected groups of regions.
        /// </summary>
        private List<Poly2> Outlines()
        {
            List<Face> faces = Faces();
            if (faces.Count == 0) return new List<Poly2>();
            // The first point is appended again to close each ring, undoing the drop made by
            // ToPoly.
            var polygons = faces.Select(f => (Geometry)_factory.CreatePolygon(f.Outer.P.Concat(new[] { f.Outer.P[0] }).Select(p => new Coordinate(p.X, p.Y)).ToArray())).ToList();
            // Touching regions merge, so each polygon in the union is one connected group; only
            // its exterior ring is kept.
            Geometry union = CascadedPolygonUnion.Union(polygons);
            var outlines = new List<Poly2>();
            for (int i = 0; i < union.NumGeometries; i++)
            {
                if (union.GetGeometryN(i) is Polygon p) outlines.Add(ToPoly(p.ExteriorRing));
            }
            return outlines;
        }

        /// <summary>
        /// Shoelace formula, taken as an absolute value so ring orientation does not matter. The
        /// square (0,0),(1,0),(1,1),(0,1) sums 0+1+1+0=2, giving area 1.
        /// </summary>
        private static double RingArea(Poly2 ring)
        {
            double area = 0.0;
            for (int i = 0; i < ring.P.Length; i++)
            {
                Vec2 a = ring.P[i], b = ring.P[(i + 1) % ring.P.Length];
                area += a.X * b.Y - b.X * a.Y;
            }
            return Math.Abs(area / 2);
        }

        private PolyTreeNode Tree()
        {
            List<Face> faces = Faces();
            var root = new PolyTreeNode { depth = 0, outer = null, holes = new List<(Poly2, List<PolyTreeNode>)>() };
            // every hole ring (the unbounded region's and each region's) with the node owning it
            var rings = new List<(Poly2 ring, List<PolyTreeNode> children, Func<int> depth)>();
            foreach (Poly2 outline in Outlines())
            {
                var children = new List<PolyTreeNode>();
                root.holes.Add((outline, children));
                rings.Add((outline, children, () => 0));
            }
            var nodes = faces.Select(f => new PolyTreeNode { outer = f.Outer, holes = new List<(Poly2, List<PolyTreeNode>)>() }).ToList();
            for (int i = 0; i < faces.Count; i++)
            {
                foreach (Poly2 hole in faces[i].Holes)
                {
                    var children = new List<PolyTreeNode>();
                    nodes[i].holes.Add((hole, children));
                    int owner = i;
                    // The depth is read lazily, so the owning region must get its depth before any
                    // child is hung on this ring.
                    rings.Add((hole, children, () => nodes[owner].depth));
                }
            }
            // a region hangs under the smallest hole ring holding its inside point
            var parent = new int[faces.Count];
            for (int i = 0; i < faces.Count; i++)
            {
                parent[i] = -1;
                double best = double.MaxValue;
                for (int r = 0; r < rings.Count; r++)
                {
                    if (!rings[r].ring.PointInside(faces[i].Inside)) continue;
                    double area = RingArea(rings[r].ring);
                    // An inside point also lies in every ring around its direct container. For
                    // example, a hole of area 4 inside an outline of area 100 both contain it, and
                    // the smaller hole is chosen as parent.
                    if (area < best)
                    {
                        best = area;
                        parent[i] = r;
                    }
                }
            }
            // depths in order of growing nesting: larger rings first
            var order = Enumerable.Range(0, faces.Count).OrderByDescending(i => faces[i].Area + faces[i].Holes.Sum(RingArea)).ToList();
            foreach (int i in order)
            {
                // A region that lies in no ring stays out of the tree.
                if (parent[i] < 0) continue;
                var (ring, children, depth) = rings[parent[i]];
                nodes[i].depth = depth() + 1;
                children.Add(nodes[i]);
            }
            return root;
        }
    }
}
