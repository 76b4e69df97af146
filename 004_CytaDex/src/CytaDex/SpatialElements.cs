using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// The managed store behind GeometryTree and PointTree: points, segments and triangles, each
    /// with a caller's id, and the ray and frustum tests on them.
    /// Frustum convention: frustum maps a world point p to clip coordinates c = frustum * (p, 1);
    /// p lies inside when -c.w &lt;= c.x, c.y, c.z &lt;= c.w. The t of a frustum hit is the distance
    /// from origin to the hit point, the nearest part of the element inside the frustum.
    /// </summary>
    internal sealed class SpatialElements
    {
        internal readonly List<ulong> Ids = new List<ulong>();
        internal readonly List<Vec3[]> Shapes = new List<Vec3[]>();

        public void Add(ulong id, params Vec3[] vertices)
        {
            Ids.Add(id);
            Shapes.Add(vertices);
        }

        private volatile CellLookup _plan;

        /// <summary>
        /// The indices of the triangles whose plan boxes may meet the box min..max in plan.
        /// </summary>
        public IEnumerable<int> TrianglesNear(Vec2 min, Vec2 max)
        {
            CellLookup plan = _plan;
            if (plan == null || plan.Count != Shapes.Count)
            {
                // filled before it is published, for callers on other threads
                plan = new CellLookup(2);
                for (int e = 0; e < Shapes.Count; e++)
                {
                    Vec3[] s = Shapes[e];
                    // segments and points get an empty stand-in so the indices stay aligned
                    double[] corners = s.Length == 3 ? new[] { s[0].X, s[0].Y, s[1].X, s[1].Y, s[2].X, s[2].Y } : new[] { s[0].X, s[0].Y };
                    plan.Add(corners, null, e);
                }
                _plan = plan;
            }
            var centre = new[] { (min.X + max.X) / 2, (min.Y + max.Y) / 2 };
            double reach = Math.Max(max.X - min.X, max.Y - min.Y) / 2;
            foreach (int item in plan.Near(centre, reach))
            {
                if (Shapes[item].Length == 3) yield return item;
            }
        }

        public void Clear()
        {
            Ids.Clear();
            Shapes.Clear();
            _plan = null;
        }

        private static double[] Row(Mat4 m, int r)
        {
            switch (r)
            {
                case 0: return new[] { m.m00, m.m01, m.m02, m.m03 };
                case 1: return new[] { m.m10, m.m11, m.m12, m.m13 };
                case 2: return new[] { m.m20, m.m21, m.m22, m.m23 };
                default: return new[] { m.m30, m.m31, m.m32, m.m33 };
            }
        }

        /// <summary>
        /// The six planes w+x, w-x, w+y, w-y, w+z, w-z as affine functions of the world point;
        /// a point is inside where all are non-negative.
        /// </summary>
        private static double[][] Planes(Mat4 m)
        {
            double[] w = Row(m, 3);
            var planes = new double[6][];
            for (int r = 0; r < 3; r++)
            {
                double[] a = Row(m, r);
                var plus = new double[4];
                var minus = new double[4];
                for (int k = 0; k < 4; k++)
                {
                    plus[k] = w[k] + a[k];
                    minus[k] = w[k] - a[k];
                }
                planes[r * 2] = plus;
                planes[r * 2 + 1] = minus;
            }
            return planes;
        }

        private static double Eval(double[] plane, Vec3 p)
        {
            return plane[0] * p.X + plane[1] * p.Y + plane[2] * p.Z + plane[3];
        }

        /// <summary>
        /// The part of the polygon (a segment when it has two vertices) inside the frustum.
        /// </summary>
        private static List<Vec3> Clip(double[][] planes, Vec3[] shape)
        {
            var poly = new List<Vec3>(shape);
            bool closed = shape.Length > 2;
            foreach (double[] plane in planes)
            {
                if (poly.Count == 0) break;
                var output = new List<Vec3>();
                int edges = closed ? poly.Count : poly.Count - 1;
                if (poly.Count == 1)
                {
                    if (Eval(plane, poly[0]) >= 0) output.Add(poly[0]);
                }
                for (int i = 0; i < edges; i++)
                {
                    Vec3 a = poly[i];
                    Vec3 b = poly[(i + 1) % poly.Count];
                    double da = Eval(plane, a);
                    double db = Eval(plane, b);
                    if (da >= 0 && (closed || i == 0)) output.Add(a);
                    if ((da >= 0) != (db >= 0))
                    {
                        output.Add(a + (b - a) * (da / (da - db)));
                    }
                    if (!closed && db >= 0) output.Add(b);
                }
                poly = output;
                if (!closed && poly.Count > 2)
                {
                    poly = new List<Vec3> { poly[0], poly[poly.Count - 1] };
                }
            }
            return poly;
        }

        private static bool Inside(double[][] planes, Vec3 p)
        {
            foreach (double[] plane in planes)
            {
                if (Eval(plane, p) < 0) return false;
            }
            return true;
        }

        /// <summary>
        /// For each element touching the frustum (or, with mustContain, lying wholly in it): its
        /// index, and the distance and point nearest to origin of its part inside.
        /// </summary>
        public List<(int index, double t, Vec3 hit)> Frustum(Vec3 origin, Mat4 frustum, bool mustContain)
        {
            double[][] planes = Planes(frustum);
            var result = new List<(int, double, Vec3)>();
            for (int e = 0; e < Shapes.Count; e++)
            {
                Vec3[] shape = Shapes[e];
                if (mustContain && !Array.TrueForAll(shape, p => Inside(planes, p))) continue;
                List<Vec3> part = Clip(planes, shape);
                if (part.Count == 0) continue;
                double best = double.MaxValue;
                Vec3 hit = part[0];
                foreach (Vec3 p in part)
                {
                    Vec3 q = p;
                    double d = origin.DistanceTo(ref q);
                    if (d < best)
                    {
                        best = d;
                        hit = p;
                    }
                }
                result.Add((e, best, hit));
            }
            return result;
        }

        /// <summary>
        /// The nearest triangle crossed by the ray origin + t * direction, t &gt;= 0, both faces
        /// counting; index -1 when none is.
        /// </summary>
        public (int index, double t) Ray(Vec3 origin, Vec3 direction)
        {
            int bestIndex = -1;
            double bestT = double.MaxValue;
            for (int e = 0; e < Shapes.Count; e++)
            {
                Vec3[] s = Shapes[e];
                if (s.Length != 3) continue;
                Vec3 e1 = s[1] - s[0];
                Vec3 e2 = s[2] - s[0];
                Vec3 pv = direction.Cross(e2);
                double det = e1.Dot(pv);
                if (Math.Abs(det) < 1e-300) continue;
                Vec3 tv = origin - s[0];
                double u = tv.Dot(pv) / det;
                if (u < 0 || u > 1) continue;
                Vec3 qv = tv.Cross(e1);
                double v = direction.Dot(qv) / det;
                if (v < 0 || u + v > 1) continue;
                double t = e2.Dot(qv) / det;
                if (t >= 0 && t < bestT)
                {
                    bestT = t;
                    bestIndex = e;
                }
            }
            return (bestIndex, bestIndex < 0 ? -1.0 : bestT);
        }
    }
}
