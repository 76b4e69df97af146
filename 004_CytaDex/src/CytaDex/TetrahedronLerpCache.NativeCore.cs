/*
 * Interpolates per-corner values linearly over tetrahedra. AddTetrahedron puts each tetrahedron,
 * its four corner values and its id into a three-axis CellLookup reached through the handle the
 * constructor attaches. GetValueAtPoint takes the candidates whose grid cells meet the point's
 * tolerance box. It answers from the first candidate that contains the point, and otherwise from
 * the nearest face point within tolerance, using barycentric weights for both.
 */
using System;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Values over tetrahedra, interpolated linearly inside a tetrahedron.
    /// </summary>
    public partial class TetrahedronLerpCache
    {
        /// <summary>
        /// The lookup is fetched through the attached handle on each use; it is the only store of
        /// the tetrahedra.
        /// </summary>
        private unsafe CellLookup Tetrahedra => (CellLookup)Module1.Attached(_octree, this);

        public unsafe TetrahedronLerpCache(double minX, double maxX, double minY, double maxY, double minZ, double maxZ)
        {
            // A CellLookup of dimension 3 reads each tetrahedron's twelve coordinates as four x,
            // y, z corners and grids them in space.
            _octree = Module1.Attach((Octree*)Module1.@new(192), new CellLookup(3));
        }

        /// <summary>
        /// Corners x, y, z with their value w, then the id.
        /// </summary>
        public void AddTetrahedron(double x0, double y0, double z0, double w0, double x1, double y1, double z1, double w1, double x2, double y2, double z2, double w2, double x3, double y3, double z3, double w3, int id)
        {
            // The values follow the corner order, so weight k of Barycentric pairs with w[k].
            Tetrahedra.Add(new[] { x0, y0, z0, x1, y1, z1, x2, y2, z2, x3, y3, z3 }, new[] { w0, w1, w2, w3 }, id);
        }

        public double GetValueAtPoint(double x, double y, double z, double tolerance, ref double distance)
        {
            int id = -1;
            return GetValueAtPoint(x, y, z, tolerance, ref distance, ref id);
        }

        /// <summary>
        /// The value at the point from the tetrahedron holding it (distance 0), else from the
        /// nearest face within tolerance (distance to it); NaN and id -1 when none is that near.
        /// </summary>
        public double GetValueAtPoint(double x, double y, double z, double tolerance, ref double distance, ref int tetrahedronId)
        {
            CellLookup tets = Tetrahedra;
            var p = new Vec3(x, y, z);
            double best = double.MaxValue;
            double value = double.NaN;
            int bestId = -1;
            // Near returns everything in the grid cells met, which can include tetrahedra far from
            // the point, so each one is still tested.
            foreach (int item in tets.Near(new[] { x, y, z }, tolerance))
            {
                double[] c = tets.Corners(item);
                double[] w = tets.Values(item);
                var v = new Vec3[4];
                for (int k = 0; k < 4; k++) v[k] = new Vec3(c[k * 3], c[k * 3 + 1], c[k * 3 + 2]);
                double[] b = Barycentric(v, p);
                // The slack of 1e-12 lets points on a face or edge count as inside. A flat
                // tetrahedron gives null here and again for its faces, so it never supplies a
                // value.
                if (b != null && b[0] >= -1e-12 && b[1] >= -1e-12 && b[2] >= -1e-12 && b[3] >= -1e-12)
                {
                    distance = 0.0;
                    tetrahedronId = tets.Id(item);
                    return b[0] * w[0] + b[1] * w[1] + b[2] * w[2] + b[3] * w[3];
                }
                for (int f = 0; f < 4; f++)
                {
                    // Face f leaves out corner f; for f = 0 it is corners 1, 2, 3.
                    int i0 = (f + 1) % 4, i1 = (f + 2) % 4, i2 = (f + 3) % 4;
                    Vec3 q = ClosestOnTriangle(p, v[i0], v[i1], v[i2]);
                    double d = p.DistanceTo(ref q);
                    // Because of the strict comparison, the first of several equally near faces is
                    // kept.
                    if (d <= tolerance && d < best)
                    {
                        // q lies on the face, so the weight of the left-out corner is about zero,
                        // and the value comes from the face's three corners.
                        double[] bq = Barycentric(v, q);
                        if (bq == null) continue;
                        best = d;
                        value = bq[0] * w[0] + bq[1] * w[1] + bq[2] * w[2] + bq[3] * w[3];
                        bestId = tets.Id(item);
                    }
                }
            }
            // When no face is within tolerance, distance comes back as double.MaxValue, with value
            // NaN and id -1.
            distance = best;
            tetrahedronId = bestId;
            return value;
        }

        /// <summary>
        /// Solves p - v0 = l1 a + l2 b + l3 c by Cramer's rule. For corners at the origin and the
        /// unit axes with p = (0.25, 0.25, 0.25), det is 1, each l is 0.25, and the first weight is
        /// 0.25.
        /// </summary>
        private static double[] Barycentric(Vec3[] v, Vec3 p)
        {
            Vec3 a = v[1] - v[0], b = v[2] - v[0], c = v[3] - v[0], d = p - v[0];
            double det = a.Dot(b.Cross(c));
            if (det == 0.0) return null;
            double l1 = d.Dot(b.Cross(c)) / det;
            double l2 = a.Dot(d.Cross(c)) / det;
            double l3 = a.Dot(b.Cross(d)) / det;
            return new[] { 1.0 - l1 - l2 - l3, l1, l2, l3 };
        }

        /// <summary>
        /// The point of triangle a, b, c nearest to p (Ericson, Real-Time Collision Detection 5.1.5).
        /// </summary>
        private static Vec3 ClosestOnTriangle(Vec3 p, Vec3 a, Vec3 b, Vec3 c)
        {
            // Checks the regions in this order: corner a, corner b, edge ab, corner c, edge ac,
            // edge bc. Only if none holds does it use the interior point from the weights va, vb
            // and vc.
            Vec3 ab = b - a, ac = c - a, ap = p - a;
            double d1 = ab.Dot(ap), d2 = ac.Dot(ap);
            if (d1 <= 0 && d2 <= 0) return a;
            Vec3 bp = p - b;
            double d3 = ab.Dot(bp), d4 = ac.Dot(bp);
            if (d3 >= 0 && d4 <= d3) return b;
            double vc = d1 * d4 - d3 * d2;
            if (vc <= 0 && d1 >= 0 && d3 <= 0) return a + ab * (d1 / (d1 - d3));
            Vec3 cp = p - c;
            double d5 = ab.Dot(cp), d6 = ac.Dot(cp);
            if (d6 >= 0 && d5 <= d6) return c;
            double vb = d5 * d2 - d1 * d6;
            if (vb <= 0 && d2 >= 0 && d6 <= 0) return a + ac * (d2 / (d2 - d6));
            double va = d3 * d6 - d5 * d4;
            if (va <= 0 && (d4 - d3) >= 0 && (d5 - d6) >= 0) return b + (c - b) * ((d4 - d3) / ((d4 - d3) + (d5 - d6)));
            double denom = 1.0 / (va + vb + vc);
            return a + ab * (vb * denom) + ac * (vc * denom);
        }
    }
}
