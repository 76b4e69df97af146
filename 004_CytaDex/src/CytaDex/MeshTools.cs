using System;
using System.Collections.Generic;
using System.Linq;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Joins the vertices of a mesh that lie within a tolerance of each other, then drops the
    /// triangles left with two equal corners and the points no triangle uses.
    /// </summary>
    public static class MergeAndSimplifyMesh
    {
        /// <summary>
        /// A new indexed mesh; the input is left as it is. A non-indexed mesh is read as
        /// consecutive corner triples. Each merged vertex keeps the position of the first point.
        /// </summary>
        public static Mesh Execute(Mesh mesh, double tolerance)
        {
            Vec3[] points = mesh.Points.P;
            int[] map = GlobalMergeAndSimplifyMesh.Representatives(points, tolerance);
            int corners = mesh.indexed ? mesh.Inds.I.Length : points.Length;
            var newIndex = new Dictionary<int, int>();
            var newPoints = new List<Vec3>();
            var newInds = new List<int>();
            for (int t = 0; t + 2 < corners; t += 3)
            {
                int a = map[mesh.indexed ? mesh.Inds.I[t] : t];
                int b = map[mesh.indexed ? mesh.Inds.I[t + 1] : t + 1];
                int c = map[mesh.indexed ? mesh.Inds.I[t + 2] : t + 2];
                if (a == b || b == c || a == c) continue;
                foreach (int v in new[] { a, b, c })
                {
                    if (!newIndex.TryGetValue(v, out int n))
                    {
                        n = newPoints.Count;
                        newIndex[v] = n;
                        newPoints.Add(points[v]);
                    }
                    newInds.Add(n);
                }
            }
            return new Mesh(new Points3(newPoints), new Indices(newInds), false);
        }
    }

    /// <summary>
    /// Merging across several meshes whose points are laid end to end.
    /// </summary>
    public static class GlobalMergeAndSimplifyMesh
    {
        /// <summary>
        /// For each point of the meshes laid end to end (mesh 0's points, then mesh 1's, ...), the
        /// global position of the first point within tolerance of it (itself when none is).
        /// </summary>
        public static List<int> Execute(List<Mesh> meshes, double tolerance)
        {
            var all = meshes.SelectMany(m => m.Points.P).ToArray();
            return Representatives(all, tolerance).ToList();
        }

        internal static int[] Representatives(Vec3[] points, double tolerance)
        {
            var map = new int[points.Length];
            var index = new KdIndex(3);
            for (int i = 0; i < points.Length; i++)
            {
                var p = new[] { points[i].X, points[i].Y, points[i].Z };
                int found = -1;
                foreach (int n in index.InRadiusSq(p, tolerance * tolerance, false))
                {
                    int candidate = index.Item(n);
                    if (found < 0 || candidate < found) found = candidate;
                }
                if (found >= 0)
                {
                    map[i] = found;
                }
                else
                {
                    map[i] = i;
                    index.Insert(p, i);
                }
            }
            return map;
        }
    }

    public static class MiscFunctions
    {
        /// <summary>
        /// The next representable value after value in the direction of toward (C nextafter).
        /// </summary>
        public static double NextFloat(double value, double toward)
        {
            if (double.IsNaN(value) || double.IsNaN(toward)) return double.NaN;
            if (value == toward) return toward;
            if (value == 0.0) return toward > 0 ? double.Epsilon : -double.Epsilon;
            long bits = BitConverter.DoubleToInt64Bits(value);
            bits += (value < toward) == (value > 0) ? 1 : -1;
            return BitConverter.Int64BitsToDouble(bits);
        }

        public static float NextFloat(float value, float toward)
        {
            if (float.IsNaN(value) || float.IsNaN(toward)) return float.NaN;
            if (value == toward) return toward;
            if (value == 0.0f) return toward > 0 ? float.Epsilon : -float.Epsilon;
            int bits = BitConverter.ToInt32(BitConverter.GetBytes(value), 0);
            bits += (value < toward) == (value > 0) ? 1 : -1;
            return BitConverter.ToSingle(BitConverter.GetBytes(bits), 0);
        }
    }

    /// <summary>
    /// Where a scalar field over tetrahedra (or a plane through them) cuts them: the linear cut
    /// of each tetrahedron is a triangle or a quadrilateral (two triangles).
    /// </summary>
    internal static class TetrahedronCut
    {
        private static readonly int[,] Edges = { { 0, 1 }, { 0, 2 }, { 0, 3 }, { 1, 2 }, { 1, 3 }, { 2, 3 } };

        /// <summary>
        /// Adds the cut where d (one per corner) is zero as triangles of corner points
        /// (x, y, z and, with values, the value there).
        /// </summary>
        public static void Cut(Vec3[] corners, double[] d, double[] values, List<double> output)
        {
            var points = new List<(Vec3 p, double v)>();
            for (int e = 0; e < 6; e++)
            {
                int i = Edges[e, 0], j = Edges[e, 1];
                if ((d[i] < 0) == (d[j] < 0)) continue;
                double f = d[i] / (d[i] - d[j]);
                points.Add((corners[i] + (corners[j] - corners[i]) * f, values == null ? 0.0 : values[i] + (values[j] - values[i]) * f));
            }
            if (points.Count < 3) return;
            if (points.Count == 4)
            {
                // order the quadrilateral's corners around it: edges 0-1, 0-2... give the cycle
                // by swapping the last two when the diagonal crosses
                Vec3 n = (points[1].p - points[0].p).Cross(points[2].p - points[0].p);
                Vec3 n2 = (points[2].p - points[0].p).Cross(points[3].p - points[0].p);
                if (n.Dot(n2) < 0)
                {
                    var t = points[2];
                    points[2] = points[3];
                    points[3] = t;
                }
            }
            for (int k = 1; k + 1 < points.Count; k++)
            {
                foreach (var (p, v) in new[] { points[0], points[k], points[k + 1] })
                {
                    output.Add(p.X);
                    output.Add(p.Y);
                    output.Add(p.Z);
                    if (values != null) output.Add(v);
                }
            }
        }

        /// <summary>
        /// A brick's eight corners (bottom face 0-3 then top face 4-7, both counter-clockwise) as
        /// six tetrahedra around the diagonal 0-6.
        /// </summary>
        public static readonly int[][] BrickTetrahedra =
        {
            new[] { 0, 1, 2, 6 }, new[] { 0, 2, 3, 6 }, new[] { 0, 3, 7, 6 },
            new[] { 0, 7, 4, 6 }, new[] { 0, 4, 5, 6 }, new[] { 0, 5, 1, 6 },
        };
    }

    /// <summary>
    /// Isosurfaces of a value given at the corners of tetrahedra.
    /// </summary>
    public static class Contouring
    {
        /// <summary>
        /// coords holds x, y, z for each corner, four corners per tetrahedron, and values one
        /// value per corner. For each level, the surface where the value equals it, as nine
        /// doubles (three x, y, z corners) per triangle.
        /// </summary>
        public static List<List<double>> CalculateIsosurfaces(IList<double> coords, IList<double> values, IList<double> levels)
        {
            var result = new List<List<double>>();
            foreach (double level in levels)
            {
                var triangles = new List<double>();
                for (int t = 0; t + 3 < values.Count; t += 4)
                {
                    var corners = new Vec3[4];
                    var d = new double[4];
                    for (int k = 0; k < 4; k++)
                    {
                        corners[k] = new Vec3(coords[(t + k) * 3], coords[(t + k) * 3 + 1], coords[(t + k) * 3 + 2]);
                        d[k] = values[t + k] - level;
                    }
                    TetrahedronCut.Cut(corners, d, null, triangles);
                }
                result.Add(triangles);
            }
            return result;
        }

        /// <summary>
        /// The same for levels the user chose.
        /// </summary>
        public static List<List<double>> CalculateCustomIsosurfaces(IList<double> coords, IList<double> values, IList<double> levels)
        {
            return CalculateIsosurfaces(coords, values, levels);
        }
    }

    /// <summary>
    /// Cuts of volume meshes by the plane Ax + By + Cz + D = 0.
    /// </summary>
    public static class Slicing
    {
        /// <summary>
        /// nodes holds x, y, z for four corners per tetrahedron and values one value per corner;
        /// the result holds x, y, z and the value for each triangle corner, 12 per triangle.
        /// </summary>
        public static List<double> SliceTetrahedralMesh(IList<double> nodes, IList<double> values, double a, double b, double c, double d)
        {
            var output = new List<double>();
            for (int t = 0; t + 3 < values.Count; t += 4)
            {
                SliceCorners(nodes, values, new[] { t, t + 1, t + 2, t + 3 }, a, b, c, d, output);
            }
            return output;
        }

        /// <summary>
        /// As SliceTetrahedralMesh for bricks of eight corners each.
        /// </summary>
        public static List<double> SliceBlockMesh(IList<double> nodes, IList<double> values, double a, double b, double c, double d)
        {
            var output = new List<double>();
            for (int brick = 0; brick + 7 < values.Count; brick += 8)
            {
                foreach (int[] tet in TetrahedronCut.BrickTetrahedra)
                {
                    SliceCorners(nodes, values, tet.Select(k => brick + k).ToArray(), a, b, c, d, output);
                }
            }
            return output;
        }

        private static void SliceCorners(IList<double> nodes, IList<double> values, int[] ids, double a, double b, double c, double d, List<double> output)
        {
            var corners = new Vec3[4];
            var dist = new double[4];
            var vals = new double[4];
            for (int k = 0; k < 4; k++)
            {
                corners[k] = new Vec3(nodes[ids[k] * 3], nodes[ids[k] * 3 + 1], nodes[ids[k] * 3 + 2]);
                dist[k] = a * corners[k].X + b * corners[k].Y + c * corners[k].Z + d;
                vals[k] = values[ids[k]];
            }
            TetrahedronCut.Cut(corners, dist, vals, output);
        }

        /// <summary>
        /// The corners of the polygon where the plane cuts the box, in order around it; empty when
        /// the plane misses the box.
        /// </summary>
        public static List<Vec3> SliceSingleBlock(double minX, double maxX, double minY, double maxY, double minZ, double maxZ, double a, double b, double c, double d)
        {
            var corners = new Vec3[8];
            for (int k = 0; k < 8; k++)
            {
                corners[k] = new Vec3((k & 1) == 0 ? minX : maxX, (k & 2) == 0 ? minY : maxY, (k & 4) == 0 ? minZ : maxZ);
            }
            var points = new List<Vec3>();
            for (int i = 0; i < 8; i++)
            {
                for (int bit = 1; bit < 8; bit <<= 1)
                {
                    int j = i | bit;
                    if (j == i) continue;
                    double di = a * corners[i].X + b * corners[i].Y + c * corners[i].Z + d;
                    double dj = a * corners[j].X + b * corners[j].Y + c * corners[j].Z + d;
                    if ((di < 0) == (dj < 0) && di != 0 && dj != 0) continue;
                    Vec3 p = di == dj ? corners[i] : corners[i] + (corners[j] - corners[i]) * (di / (di - dj));
                    if (!points.Any(q => (q - p).Length() < 1e-12)) points.Add(p);
                }
            }
            if (points.Count < 3) return points;
            Vec3 centre = points.Aggregate(new Vec3(), (s, p) => s + p) / points.Count;
            var normal = new Vec3(a, b, c);
            Vec3 u = (points[0] - centre).Unit();
            Vec3 v = normal.Cross(u).Unit();
            return points.OrderBy(p => Math.Atan2((p - centre).Dot(v), (p - centre).Dot(u))).ToList();
        }
    }
}
