using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// The constrained triangulation behind Mesher and Mesher2. NetTopologySuite's conforming
    /// Delaunay triangulation does the Delaunay work; here the input is prepared, the regions
    /// outside the constraints (unless the hull is kept) and the holes reachable from the seed
    /// points without crossing a constraint are dropped, and with Refine triangles longer than
    /// MaxEdgeLength, or sharper than MinAngle and not tiny, get their longest edge halved, for a
    /// few rounds. With the
    /// hull kept, HullAlpha above 0 peels it to an alpha shape.
    /// Z (or any value) rides along: points added on a constraint or an edge take it linearly from
    /// its ends.
    /// </summary>
    internal sealed class Triangulation
    {
        private const int RefineRounds = 6;

        public readonly List<Vec3> Points = new List<Vec3>();
        public readonly List<int> Triangles = new List<int>();
        /// <summary>
        /// Index pairs of the triangle edges lying on constraint segments.
        /// </summary>
        public readonly HashSet<(int, int)> ConstraintEdges = new HashSet<(int, int)>();

        public static Triangulation Run(IList<Vec3> points, IList<int> constraints, IEnumerable<Vec2> holeSeeds, MesherSettings settings, bool keepHull)
        {
            double tolerance = settings != null && settings.Tolerance > 0 ? settings.Tolerance : 0.0;
            bool refine = settings != null && settings.Refine;
            double maxEdge = settings != null && settings.MaxEdgeLength > 0 ? settings.MaxEdgeLength : double.NaN;
            double minAngle = settings != null && settings.MinAngle > 0 ? Math.Min(settings.MinAngle, 30.0) : 0.0;
            var seeds = holeSeeds == null ? new List<Vec2>() : holeSeeds.ToList();

            var sites = new List<Vec3>(points);
            var segments = new List<(Vec3, Vec3)>();
            for (int i = 0; constraints != null && i + 1 < constraints.Count; i += 2)
            {
                Vec3 a = points[constraints[i]], b = points[constraints[i + 1]];
                if (a.X == b.X && a.Y == b.Y) continue;
                segments.Add((a, b));
                if (refine && !double.IsNaN(maxEdge))
                {
                    double length = a.DistanceXyTo(ref b);
                    int pieces = (int)Math.Ceiling(length / maxEdge);
                    for (int k = 1; k < pieces; k++) sites.Add(a + (b - a) * ((double)k / pieces));
                }
            }

            // sharp triangles smaller than this are left alone: close input points make them
            if (sites.Count == 0) return new Triangulation();
            double minX = sites.Min(p => p.X), maxX = sites.Max(p => p.X), minY = sites.Min(p => p.Y), maxY = sites.Max(p => p.Y);
            double minSplit = double.IsNaN(maxEdge) ? Math.Sqrt((maxX - minX) * (maxX - minX) + (maxY - minY) * (maxY - minY)) / 200 : maxEdge / 4;
            Triangulation result = null;
            for (int round = 0; round <= RefineRounds; round++)
            {
                result = new Triangulation();
                result.Triangulate(sites, segments, tolerance);
                result.DropRegions(seeds, keepHull, segments.Count > 0);
                if (keepHull && settings != null && settings.HullAlpha > 0) result.PeelHull(settings.HullAlpha);
                if (!refine || round == RefineRounds) break;
                var added = result.Midpoints(maxEdge, minAngle, minSplit);
                if (added.Count == 0) break;
                sites.AddRange(added);
            }
            return result;
        }

        private void Triangulate(List<Vec3> sites, List<(Vec3, Vec3)> segments, double tolerance)
        {
            var factory = new GeometryFactory();
            var builder = new ConformingDelaunayTriangulationBuilder();
            builder.SetSites(factory.CreateMultiPointFromCoords(sites.Select(p => new CoordinateZ(p.X, p.Y, p.Z)).ToArray<Coordinate>()));
            if (segments.Count > 0)
            {
                // noded first, so crossing or overlapping segments meet at shared points
                builder.Constraints = factory.CreateMultiLineString(segments.Select(s => factory.CreateLineString(new Coordinate[] { new CoordinateZ(s.Item1.X, s.Item1.Y, s.Item1.Z), new CoordinateZ(s.Item2.X, s.Item2.Y, s.Item2.Z) })).ToArray()).Union();
            }
            builder.Tolerance = tolerance;
            Geometry triangles = builder.GetTriangles(factory);

            // the input points first, in their order, then any points the triangulation added
            var index = new Dictionary<(double, double), int>();
            foreach (Vec3 p in sites)
            {
                if (!index.ContainsKey((p.X, p.Y)))
                {
                    index[(p.X, p.Y)] = Points.Count;
                    Points.Add(p);
                }
            }
            for (int g = 0; g < triangles.NumGeometries; g++)
            {
                Coordinate[] c = ((Polygon)triangles.GetGeometryN(g)).ExteriorRing.Coordinates;
                var corner = new int[3];
                for (int k = 0; k < 3; k++)
                {
                    if (!index.TryGetValue((c[k].X, c[k].Y), out corner[k]))
                    {
                        corner[k] = Points.Count;
                        index[(c[k].X, c[k].Y)] = corner[k];
                        Points.Add(new Vec3(c[k].X, c[k].Y, ZOnSegments(c[k].X, c[k].Y, segments)));
                    }
                }
                // counter-clockwise
                Vec3 a = Points[corner[0]], b = Points[corner[1]], d = Points[corner[2]];
                bool ccw = (b.X - a.X) * (d.Y - a.Y) - (b.Y - a.Y) * (d.X - a.X) > 0;
                Triangles.Add(corner[0]);
                Triangles.Add(ccw ? corner[1] : corner[2]);
                Triangles.Add(ccw ? corner[2] : corner[1]);
            }
            MarkConstraintEdges(segments, Math.Max(tolerance, 1e-9));
        }

        private static double ZOnSegments(double x, double y, List<(Vec3, Vec3)> segments)
        {
            double best = double.MaxValue, z = 0.0;
            foreach (var (a, b) in segments)
            {
                double d = CellLookup.SegmentDistance2(a.X, a.Y, b.X, b.Y, x, y, out double f);
                if (d < best)
                {
                    best = d;
                    z = a.Z + f * (b.Z - a.Z);
                }
            }
            return z;
        }

        private static (int, int) Key(int a, int b) => a < b ? (a, b) : (b, a);

        private void MarkConstraintEdges(List<(Vec3, Vec3)> segments, double tolerance)
        {
            if (segments.Count == 0) return;
            var index = new KdIndex(2);
            for (int i = 0; i < Points.Count; i++) index.Insert(new[] { Points[i].X, Points[i].Y }, i);
            // for each vertex, the segments it lies on
            var onSegments = new Dictionary<int, List<int>>();
            for (int sIndex = 0; sIndex < segments.Count; sIndex++)
            {
                var (a, b) = segments[sIndex];
                foreach (int n in index.InBox(new[] { Math.Min(a.X, b.X) - tolerance, Math.Min(a.Y, b.Y) - tolerance }, new[] { Math.Max(a.X, b.X) + tolerance, Math.Max(a.Y, b.Y) + tolerance }))
                {
                    int i = index.Item(n);
                    if (CellLookup.SegmentDistance2(a.X, a.Y, b.X, b.Y, Points[i].X, Points[i].Y, out double f) > tolerance) continue;
                    if (!onSegments.TryGetValue(i, out List<int> list)) onSegments[i] = list = new List<int>();
                    list.Add(sIndex);
                }
            }
            for (int t = 0; t < Triangles.Count; t += 3)
            {
                for (int e = 0; e < 3; e++)
                {
                    int p = Triangles[t + e], q = Triangles[t + (e + 1) % 3];
                    if (onSegments.TryGetValue(p, out List<int> lp) && onSegments.TryGetValue(q, out List<int> lq) && lp.Exists(lq.Contains))
                    {
                        ConstraintEdges.Add(Key(p, q));
                    }
                }
            }
        }

        /// <summary>
        /// Removes the triangles reachable without crossing a constraint from a hole seed, and,
        /// unless the hull is kept, from the hull edges that are not constraints.
        /// </summary>
        private void DropRegions(List<Vec2> seeds, bool keepHull, bool hasConstraints)
        {
            int count = Triangles.Count / 3;
            var edgeTriangles = new Dictionary<(int, int), List<int>>();
            for (int t = 0; t < count; t++)
            {
                for (int e = 0; e < 3; e++)
                {
                    var key = Key(Triangles[t * 3 + e], Triangles[t * 3 + (e + 1) % 3]);
                    if (!edgeTriangles.TryGetValue(key, out List<int> list)) edgeTriangles[key] = list = new List<int>();
                    list.Add(t);
                }
            }
            var removed = new bool[count];
            var queue = new Queue<int>();
            foreach (Vec2 seed in seeds)
            {
                for (int t = 0; t < count; t++)
                {
                    if (Contains(t, seed.X, seed.Y) && !removed[t])
                    {
                        removed[t] = true;
                        queue.Enqueue(t);
                        break;
                    }
                }
            }
            if (!keepHull && hasConstraints)
            {
                foreach (var pair in edgeTriangles)
                {
                    if (pair.Value.Count == 1 && !ConstraintEdges.Contains(pair.Key) && !removed[pair.Value[0]])
                    {
                        removed[pair.Value[0]] = true;
                        queue.Enqueue(pair.Value[0]);
                    }
                }
            }
            while (queue.Count > 0)
            {
                int t = queue.Dequeue();
                for (int e = 0; e < 3; e++)
                {
                    var key = Key(Triangles[t * 3 + e], Triangles[t * 3 + (e + 1) % 3]);
                    if (ConstraintEdges.Contains(key)) continue;
                    foreach (int other in edgeTriangles[key])
                    {
                        if (!removed[other])
                        {
                            removed[other] = true;
                            queue.Enqueue(other);
                        }
                    }
                }
            }
            var kept = new List<int>();
            for (int t = 0; t < count; t++)
            {
                if (!removed[t]) kept.AddRange(Triangles.GetRange(t * 3, 3));
            }
            Triangles.Clear();
            Triangles.AddRange(kept);
        }

        /// <summary>
        /// Alpha shape of the hull: boundary triangles whose circumradius exceeds alpha are taken
        /// away, again and again, as long as the edge they open is not a constraint.
        /// </summary>
        private void PeelHull(double alpha)
        {
            bool changed = true;
            while (changed)
            {
                changed = false;
                var boundary = new HashSet<(int, int)>(WireframeIndexCalculator.BoundaryEdges(Triangles).Select(e => Key(e.Item1, e.Item2)));
                var kept = new List<int>();
                for (int t = 0; t < Triangles.Count; t += 3)
                {
                    bool open = false;
                    for (int e = 0; e < 3 && !open; e++)
                    {
                        var key = Key(Triangles[t + e], Triangles[t + (e + 1) % 3]);
                        open = boundary.Contains(key) && !ConstraintEdges.Contains(key);
                    }
                    if (open && Circumradius(t) > alpha)
                    {
                        changed = true;
                        continue;
                    }
                    kept.AddRange(Triangles.GetRange(t, 3));
                }
                Triangles.Clear();
                Triangles.AddRange(kept);
            }
        }

        private double Circumradius(int t)
        {
            Vec3 a = Points[Triangles[t]], b = Points[Triangles[t + 1]], c = Points[Triangles[t + 2]];
            double ab = a.DistanceXyTo(ref b), bc = b.DistanceXyTo(ref c), ca = c.DistanceXyTo(ref a);
            double area2 = Math.Abs((b.X - a.X) * (c.Y - a.Y) - (c.X - a.X) * (b.Y - a.Y));
            return area2 == 0 ? double.PositiveInfinity : ab * bc * ca / (2 * area2);
        }

        private bool Contains(int t, double x, double y)
        {
            Vec3 a = Points[Triangles[t * 3]], b = Points[Triangles[t * 3 + 1]], c = Points[Triangles[t * 3 + 2]];
            return CellLookup.Barycentric2(new[] { a.X, a.Y, b.X, b.Y, c.X, c.Y }, x, y, out double w0, out double w1, out double w2) && w0 >= 0 && w1 >= 0 && w2 >= 0;
        }

        /// <summary>
        /// The midpoints of the longest edges of the triangles longer than maxEdge, or sharper
        /// than minAngle while longer than minSplit (longest-edge bisection), each edge once.
        /// </summary>
        private List<Vec3> Midpoints(double maxEdge, double minAngle, double minSplit)
        {
            var added = new List<Vec3>();
            var split = new HashSet<(int, int)>();
            for (int t = 0; t < Triangles.Count; t += 3)
            {
                int[] c = { Triangles[t], Triangles[t + 1], Triangles[t + 2] };
                var len = new double[3];
                for (int e = 0; e < 3; e++)
                {
                    Vec3 p = Points[c[(e + 1) % 3]];
                    len[e] = Points[c[e]].DistanceXyTo(ref p);
                }
                int longest = len[0] >= len[1] && len[0] >= len[2] ? 0 : len[1] >= len[2] ? 1 : 2;
                double shortest = Math.Min(len[0], Math.Min(len[1], len[2]));
                bool tooLong = !double.IsNaN(maxEdge) && len[longest] > maxEdge;
                bool tooSharp = false;
                if (minAngle > 0 && shortest > 0 && len[longest] > minSplit)
                {
                    // the smallest angle is opposite the shortest side
                    int s = Array.IndexOf(len, shortest);
                    double p = len[(s + 1) % 3], q = len[(s + 2) % 3];
                    double angle = Math.Acos(Math.Max(-1, Math.Min(1, (p * p + q * q - shortest * shortest) / (2 * p * q)))) * 180.0 / Math.PI;
                    tooSharp = angle < minAngle;
                }
                if ((tooLong || tooSharp) && split.Add(Key(c[longest], c[(longest + 1) % 3])))
                {
                    added.Add((Points[c[longest]] + Points[c[(longest + 1) % 3]]) / 2.0);
                }
            }
            return added;
        }

        /// <summary>
        /// The closed boundary loops of the triangles, the one enclosing most area first.
        /// </summary>
        public List<List<int>> BoundaryLoops()
        {
            var next = new Dictionary<int, int>();
            foreach (var (p, q) in WireframeIndexCalculator.BoundaryEdges(Triangles))
            {
                next[p] = q;
            }
            var loops = new List<List<int>>();
            var used = new HashSet<int>();
            foreach (int start in next.Keys)
            {
                if (used.Contains(start)) continue;
                var loop = new List<int>();
                int v = start;
                while (!used.Contains(v) && next.ContainsKey(v))
                {
                    used.Add(v);
                    loop.Add(v);
                    v = next[v];
                }
                loops.Add(loop);
            }
            loops.Sort((l1, l2) => Math.Abs(Area(l2)).CompareTo(Math.Abs(Area(l1))));
            return loops;
        }

        private double Area(List<int> loop)
        {
            double area = 0.0;
            for (int i = 0; i < loop.Count; i++)
            {
                Vec3 a = Points[loop[i]], b = Points[loop[(i + 1) % loop.Count]];
                area += a.X * b.Y - b.X * a.Y;
            }
            return area / 2;
        }
    }
}
