using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;
using NetTopologySuite.Triangulate;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// The constrained triangulation behind Mesher and Mesher2: NetTopologySuite's Delaunay
    /// triangulation of the points, each constraint segment then recovered by edge flips and the
    /// other edges flipped back to Delaunay, so no point is added but where constraints cross.
    /// The regions outside the constraints (unless the hull is kept) and the holes reachable from
    /// the seed points without crossing a constraint are dropped; with the hull kept, HullAlpha
    /// above 0 peels it to an alpha shape. With Refine, constraints are split into pieces no
    /// longer than MaxEdgeLength, and triangles with an edge over MaxEdgeLength or an angle under
    /// MinAngle get their circumcentre added, or, where that would fall in the diametral circle of
    /// a constraint piece or the boundary, that piece is halved instead (Ruppert's refinement),
    /// until none is left.
    /// Z (or any value) rides along: points added on a constraint or an edge take it linearly from
    /// its ends, circumcentres from the triangle holding them.
    /// </summary>
    internal sealed class Triangulation
    {
        private const int RefineRounds = 200;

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
            var input = new List<(Vec3, Vec3)>();
            for (int i = 0; constraints != null && i + 1 < constraints.Count; i += 2)
            {
                Vec3 a = points[constraints[i]], b = points[constraints[i + 1]];
                if (a.X == b.X && a.Y == b.Y) continue;
                input.Add((a, b));
            }
            // noded first, so crossing or overlapping segments meet at shared points, then split
            // into pieces no longer than MaxEdgeLength
            var segments = new List<(Vec3, Vec3)>();
            foreach (var (a, end) in Node(input))
            {
                Vec3 b = end;
                int pieces = refine && !double.IsNaN(maxEdge) ? Math.Max(1, (int)Math.Ceiling(a.DistanceXyTo(ref b) / maxEdge)) : 1;
                for (int k = 0; k < pieces; k++) segments.Add((k == 0 ? a : a + (b - a) * ((double)k / pieces), k == pieces - 1 ? b : a + (b - a) * ((double)(k + 1) / pieces)));
            }

            if (sites.Count == 0) return new Triangulation();
            double minX = sites.Min(p => p.X), maxX = sites.Max(p => p.X), minY = sites.Min(p => p.Y), maxY = sites.Max(p => p.Y);
            // sharp triangles and pieces smaller than this are left alone: small input angles
            // would otherwise be refined without end
            double minSize = Math.Sqrt((maxX - minX) * (maxX - minX) + (maxY - minY) * (maxY - minY)) * 1e-4;
            Triangulation result = null;
            for (int round = 0; round <= RefineRounds; round++)
            {
                result = new Triangulation();
                result.Triangulate(sites, segments, tolerance);
                result.DropRegions(seeds, keepHull && round == 0, segments.Count > 0);
                if (keepHull && round == 0 && settings != null && settings.HullAlpha > 0) result.PeelHull(settings.HullAlpha);
                if (!refine || round == RefineRounds) break;
                if (round == 0)
                {
                    // the boundary is refined as the constraints are, and bounds the later rounds
                    foreach (var (p, q) in WireframeIndexCalculator.BoundaryEdges(result.Triangles))
                    {
                        if (!result.ConstraintEdges.Contains(Key(p, q))) segments.Add((result.Points[p], result.Points[q]));
                    }
                }
                if (!result.Refine(sites, segments, maxEdge, minAngle, minSize)) break;
            }
            return result;
        }

        /// <summary>
        /// The segments cut where they cross or overlap; points made there take Z from the
        /// segments.
        /// </summary>
        private static List<(Vec3, Vec3)> Node(List<(Vec3, Vec3)> segments)
        {
            var noded = new List<(Vec3, Vec3)>();
            if (segments.Count == 0) return noded;
            var factory = new GeometryFactory();
            var ends = new Dictionary<(double, double), Vec3>();
            foreach (var (a, b) in segments)
            {
                ends[(a.X, a.Y)] = a;
                ends[(b.X, b.Y)] = b;
            }
            Geometry lines = factory.CreateMultiLineString(segments.Select(s => factory.CreateLineString(new[] { new Coordinate(s.Item1.X, s.Item1.Y), new Coordinate(s.Item2.X, s.Item2.Y) })).ToArray()).Union();
            Func<Coordinate, Vec3> point = c => ends.TryGetValue((c.X, c.Y), out Vec3 p) ? p : new Vec3(c.X, c.Y, ZOnSegments(c.X, c.Y, segments));
            for (int g = 0; g < lines.NumGeometries; g++)
            {
                Coordinate[] c = lines.GetGeometryN(g).Coordinates;
                for (int k = 0; k + 1 < c.Length; k++)
                {
                    if (!c[k].Equals2D(c[k + 1])) noded.Add((point(c[k]), point(c[k + 1])));
                }
            }
            return noded;
        }

        // the triangle holding each directed edge counter-clockwise, and one triangle of each point
        private readonly Dictionary<(int, int), int> _edges = new Dictionary<(int, int), int>();
        private readonly List<int> _pointTriangle = new List<int>();

        // each point by its position, and the point each is meshed as
        private readonly Dictionary<(double, double), int> _index = new Dictionary<(double, double), int>();
        private readonly List<int> _same = new List<int>();

        private int Vertex(Vec3 p) => _index.TryGetValue((p.X, p.Y), out int i) ? _same[i] : -1;

        private void Triangulate(List<Vec3> sites, List<(Vec3, Vec3)> segments, double tolerance)
        {
            // the input points first, in their order, then the segment ends; a point within
            // tolerance of an earlier one is kept but meshed as that one
            var near = new KdIndex(2);
            Func<Vec3, int> add = p =>
            {
                if (_index.TryGetValue((p.X, p.Y), out int i)) return _same[i];
                _index[(p.X, p.Y)] = i = Points.Count;
                Points.Add(p);
                _pointTriangle.Add(-1);
                int n = tolerance > 0 ? near.Nearest(new[] { p.X, p.Y }) : -1;
                Vec3 q = n < 0 ? p : Points[near.Item(n)];
                _same.Add(n >= 0 && p.DistanceXyTo(ref q) <= tolerance ? near.Item(n) : i);
                if (_same[i] == i) near.Insert(new[] { p.X, p.Y }, i);
                return _same[i];
            };
            foreach (Vec3 p in sites) add(p);
            var pieces = segments.Select(s => (add(s.Item1), add(s.Item2))).Where(s => s.Item1 != s.Item2).ToList();

            var builder = new DelaunayTriangulationBuilder();
            builder.SetSites(Enumerable.Range(0, Points.Count).Where(i => _same[i] == i).Select(i => new Coordinate(Points[i].X, Points[i].Y)).ToList());
            Geometry triangles = builder.GetTriangles(new GeometryFactory());
            for (int g = 0; g < triangles.NumGeometries; g++)
            {
                Coordinate[] c = ((Polygon)triangles.GetGeometryN(g)).ExteriorRing.Coordinates;
                int a = _index[(c[0].X, c[0].Y)], b = _index[(c[1].X, c[1].Y)], d = _index[(c[2].X, c[2].Y)];
                // counter-clockwise
                bool ccw = Orient(a, b, d) > 0;
                SetTriangle(Triangles.Count / 3, a, ccw ? b : d, ccw ? d : b, true);
            }
            var eps = Math.Max(tolerance, 1e-9);
            foreach (var (a, b) in pieces) Recover(a, b, eps);
            RestoreDelaunay();
        }

        private double Orient(int a, int b, int c)
        {
            Vec3 p = Points[a], q = Points[b], r = Points[c];
            return (q.X - p.X) * (r.Y - p.Y) - (q.Y - p.Y) * (r.X - p.X);
        }

        private void SetTriangle(int t, int a, int b, int c, bool append)
        {
            if (append) Triangles.AddRange(new[] { a, b, c });
            else
            {
                Triangles[t * 3] = a;
                Triangles[t * 3 + 1] = b;
                Triangles[t * 3 + 2] = c;
            }
            _edges[(a, b)] = _edges[(b, c)] = _edges[(c, a)] = t;
            _pointTriangle[a] = _pointTriangle[b] = _pointTriangle[c] = t;
        }

        /// <summary>
        /// The corner k places on from corner a of triangle t, counter-clockwise.
        /// </summary>
        private int Corner(int t, int a, int k) => Triangles[t * 3 + (Triangles.IndexOf(a, t * 3, 3) - t * 3 + k) % 3];

        private int Apex(int t, int a, int b)
        {
            for (int k = 0; k < 3; k++)
            {
                int v = Triangles[t * 3 + k];
                if (v != a && v != b) return v;
            }
            return -1;
        }

        /// <summary>
        /// Replaces edge u-v, between triangles u v p and v u q, by p-q.
        /// </summary>
        private void Flip(int u, int v)
        {
            int t1 = _edges[(u, v)], t2 = _edges[(v, u)];
            int p = Apex(t1, u, v), q = Apex(t2, v, u);
            _edges.Remove((u, v));
            _edges.Remove((v, u));
            SetTriangle(t1, q, v, p, false);
            SetTriangle(t2, p, u, q, false);
        }

        /// <summary>
        /// Whether the quadrilateral around edge u-v is strictly convex, so the edge can flip.
        /// </summary>
        private bool CanFlip(int u, int v, out int p, out int q)
        {
            p = q = -1;
            if (!_edges.TryGetValue((u, v), out int t1) || !_edges.TryGetValue((v, u), out int t2)) return false;
            p = Apex(t1, u, v);
            q = Apex(t2, v, u);
            return Orient(q, v, p) > 0 && Orient(p, u, q) > 0;
        }

        /// <summary>
        /// Whether c lies within eps of segment a-b, strictly between its ends.
        /// </summary>
        private bool OnSegment(int c, int a, int b, double eps)
        {
            Vec3 pa = Points[a], pb = Points[b], pc = Points[c];
            double d = CellLookup.SegmentDistance2(pa.X, pa.Y, pb.X, pb.Y, pc.X, pc.Y, out double f);
            return d <= eps && f > 0 && f < 1;
        }

        /// <summary>
        /// Makes a-b an edge: the edges it crosses are flipped away (Sloan's method); a point
        /// lying on it splits it in two.
        /// </summary>
        private void Recover(int a, int b, double eps)
        {
            if (_edges.ContainsKey((a, b)) || _edges.ContainsKey((b, a)))
            {
                ConstraintEdges.Add(Key(a, b));
                return;
            }
            if (_pointTriangle[a] < 0) return;
            // the triangles around a: from a x y on to a y z, then back from a x y to a w x
            var around = new List<int>();
            for (int t = _pointTriangle[a]; t >= 0 && !around.Contains(t); t = _edges.TryGetValue((a, Corner(t, a, 2)), out int n) ? n : -1)
            {
                around.Add(t);
            }
            for (int t = _pointTriangle[a]; _edges.TryGetValue((Corner(t, a, 1), a), out t) && !around.Contains(t);)
            {
                around.Add(t);
            }
            int right = -1, left = -1;
            foreach (int t in around)
            {
                int x = Corner(t, a, 1), y = Corner(t, a, 2);
                foreach (int v in new[] { x, y })
                {
                    if (OnSegment(v, a, b, eps))
                    {
                        Recover(a, v, eps);
                        Recover(v, b, eps);
                        return;
                    }
                }
                if (Orient(a, x, b) > 0 && Orient(a, y, b) < 0)
                {
                    right = x;
                    left = y;
                }
            }
            if (right < 0) return;
            // the edges crossed, walking from a to b; each as (right of a-b, left of a-b)
            var crossed = new Queue<(int, int)>();
            while (true)
            {
                crossed.Enqueue((right, left));
                if (!_edges.TryGetValue((left, right), out int beyond)) return;
                int w = Apex(beyond, left, right);
                if (w == b) break;
                if (OnSegment(w, a, b, eps))
                {
                    Recover(a, w, eps);
                    Recover(w, b, eps);
                    return;
                }
                if (Orient(a, b, w) > 0) left = w;
                else right = w;
            }
            for (int guard = crossed.Count * crossed.Count * 4 + 16; crossed.Count > 0 && guard > 0; guard--)
            {
                var (r, l) = crossed.Dequeue();
                if (!CanFlip(r, l, out int p, out int q))
                {
                    crossed.Enqueue((r, l));
                    continue;
                }
                Flip(r, l);
                // the new edge p-q crosses a-b when each separates the other's ends
                if (p != a && p != b && q != a && q != b && Orient(a, b, p) * Orient(a, b, q) < 0 && Orient(p, q, a) * Orient(p, q, b) < 0)
                {
                    crossed.Enqueue(Orient(a, b, p) < 0 ? (p, q) : (q, p));
                }
            }
            if (_edges.ContainsKey((a, b)) || _edges.ContainsKey((b, a))) ConstraintEdges.Add(Key(a, b));
        }

        /// <summary>
        /// Flips every edge that is not a constraint and whose opposite corner lies inside the
        /// circumcircle of its triangle, until none does (Lawson's method).
        /// </summary>
        private void RestoreDelaunay()
        {
            var stack = new Stack<(int, int)>(_edges.Keys.Where(e => e.Item1 < e.Item2));
            for (int guard = _edges.Count * 20 + 16; stack.Count > 0 && guard > 0; guard--)
            {
                var (u, v) = stack.Pop();
                if (ConstraintEdges.Contains(Key(u, v)) || !CanFlip(u, v, out int p, out int q) || !InCircle(u, v, p, q)) continue;
                Flip(u, v);
                stack.Push((u, q));
                stack.Push((q, v));
                stack.Push((v, p));
                stack.Push((p, u));
            }
        }

        /// <summary>
        /// Whether d lies clearly inside the circumcircle of the counter-clockwise triangle a b c.
        /// </summary>
        private bool InCircle(int a, int b, int c, int d)
        {
            Vec3 pd = Points[d];
            double adx = Points[a].X - pd.X, ady = Points[a].Y - pd.Y;
            double bdx = Points[b].X - pd.X, bdy = Points[b].Y - pd.Y;
            double cdx = Points[c].X - pd.X, cdy = Points[c].Y - pd.Y;
            double ad = adx * adx + ady * ady, bd = bdx * bdx + bdy * bdy, cd = cdx * cdx + cdy * cdy;
            double det = ad * (bdx * cdy - cdx * bdy) + bd * (cdx * ady - adx * cdy) + cd * (adx * bdy - bdx * ady);
            return det > 1e-12 * Math.Max(ad, Math.Max(bd, cd)) * Math.Max(ad, Math.Max(bd, cd));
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
        /// One round of refinement of the kept triangles: the constraint and boundary pieces
        /// longer than maxEdge, or (with minAngle) with the corner of a triangle beside them in
        /// their diametral circle, are halved; each triangle with an edge over maxEdge or an angle
        /// under minAngle gets its circumcentre added, or, when that lies in the diametral circle
        /// of a piece, the piece is halved instead. A circumcentre near one added in this round
        /// waits for the next. False when nothing changed.
        /// </summary>
        private bool Refine(List<Vec3> sites, List<(Vec3, Vec3)> segments, double maxEdge, double minAngle, double minSize)
        {
            var apexes = new Dictionary<(int, int), int>();
            var kept = new CellLookup(2);
            for (int t = 0; t < Triangles.Count; t += 3)
            {
                int a = Triangles[t], b = Triangles[t + 1], c = Triangles[t + 2];
                apexes[(a, b)] = c;
                apexes[(b, c)] = a;
                apexes[(c, a)] = b;
                kept.Add(new[] { Points[a].X, Points[a].Y, Points[b].X, Points[b].Y, Points[c].X, Points[c].Y }, new[] { Points[a].Z, Points[b].Z, Points[c].Z }, t);
            }
            Func<Vec3, Vec3, Vec3, bool> encroaches = (p, a, b) => (a.X - p.X) * (b.X - p.X) + (a.Y - p.Y) * (b.Y - p.Y) < -1e-9 * ((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y));
            var split = new HashSet<int>();
            var pieces = new CellLookup(2);
            for (int s = 0; s < segments.Count; s++)
            {
                var (a, b) = segments[s];
                double r = a.DistanceXyTo(ref b) / 2;
                pieces.Add(new[] { (a.X + b.X) / 2 - r, (a.Y + b.Y) / 2 - r, (a.X + b.X) / 2 + r, (a.Y + b.Y) / 2 + r }, null, s);
                int va = Vertex(a), vb = Vertex(b);
                if (2 * r > maxEdge) split.Add(s);
                else if (minAngle > 0 && 2 * r > minSize)
                {
                    foreach (var e in new[] { (va, vb), (vb, va) })
                    {
                        if (apexes.TryGetValue(e, out int p) && encroaches(Points[p], a, b)) split.Add(s);
                    }
                }
            }

            var bad = new List<(double, Vec2)>();
            for (int t = 0; t < Triangles.Count; t += 3)
            {
                Vec3 a = Points[Triangles[t]], b = Points[Triangles[t + 1]], c = Points[Triangles[t + 2]];
                double[] len = { a.DistanceXyTo(ref b), b.DistanceXyTo(ref c), c.DistanceXyTo(ref a) };
                double longest = len.Max(), shortest = len.Min();
                bool tooLong = longest > maxEdge;
                bool tooSharp = false;
                if (minAngle > 0 && shortest > 0 && longest > minSize)
                {
                    // the smallest angle is opposite the shortest side
                    int k = Array.IndexOf(len, shortest);
                    double p = len[(k + 1) % 3], q = len[(k + 2) % 3];
                    tooSharp = Math.Acos(Math.Max(-1, Math.Min(1, (p * p + q * q - shortest * shortest) / (2 * p * q)))) * 180.0 / Math.PI < minAngle;
                }
                double bx = b.X - a.X, by = b.Y - a.Y, cx = c.X - a.X, cy = c.Y - a.Y, d = 2 * (bx * cy - by * cx);
                if (!(tooLong || tooSharp) || d == 0) continue;
                double ux = (cy * (bx * bx + by * by) - by * (cx * cx + cy * cy)) / d, uy = (bx * (cx * cx + cy * cy) - cx * (bx * bx + by * by)) / d;
                bad.Add((Math.Sqrt(ux * ux + uy * uy), new Vec2(a.X + ux, a.Y + uy)));
            }
            // the largest first
            bad.Sort((p, q) => q.Item1.CompareTo(p.Item1));
            var added = new KdIndex(2);
            foreach (var (radius, centre) in bad)
            {
                var at = new[] { centre.X, centre.Y };
                bool blocked = false;
                foreach (int s in pieces.Near(at, 0.0))
                {
                    var (a, b) = segments[s];
                    if (!encroaches(new Vec3(centre.X, centre.Y, 0), a, b)) continue;
                    blocked = true;
                    if (a.DistanceXyTo(ref b) > minSize) split.Add(s);
                }
                int n = added.Nearest(at);
                if (blocked || n >= 0 && Math.Sqrt(Math.Pow(added.Coord(n, 0) - centre.X, 2) + Math.Pow(added.Coord(n, 1) - centre.Y, 2)) < radius / 2) continue;
                foreach (int item in kept.Near(at, 0.0))
                {
                    double[] z = kept.Values(item);
                    if (CellLookup.Barycentric2(kept.Corners(item), centre.X, centre.Y, out double w0, out double w1, out double w2) && w0 >= -1e-9 && w1 >= -1e-9 && w2 >= -1e-9)
                    {
                        added.Insert(at, sites.Count);
                        sites.Add(new Vec3(centre.X, centre.Y, w0 * z[0] + w1 * z[1] + w2 * z[2]));
                        break;
                    }
                }
            }

            var halves = new List<(Vec3, Vec3)>();
            for (int s = 0; s < segments.Count; s++)
            {
                var (a, b) = segments[s];
                if (split.Contains(s)) halves.AddRange(new[] { (a, (a + b) / 2.0), ((a + b) / 2.0, b) });
                else halves.Add((a, b));
            }
            segments.Clear();
            segments.AddRange(halves);
            return added.Count > 0 || split.Count > 0;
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
