using System;
using System.Collections.Generic;
using System.Linq;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Imprints surfaces on each other, in 2.5D: for each surface that is a height field (no
    /// vertical triangles), the lines where the other surfaces cross it are worked out in 3D,
    /// projected to plan and, with the surface's own edges, made the constraints of a new
    /// triangulation of its footprint; Z comes from the surface as it was. Surfaces with vertical
    /// triangles (walls) are passed on unchanged.
    /// </summary>
    public partial class SurfaceIntersector
    {
        private readonly List<Mesh> _meshes = new List<Mesh>();

        /// <summary>
        /// modified tells whether any surface was cut; maxDeviation is the largest change in Z
        /// at an input vertex. clipSurfaceIndex (-1 for none) and verbose are kept for the
        /// operations that use them.
        /// </summary>
        public SurfaceIntersector(List<Mesh> meshes, double tolerance, ref bool modified, ref double maxDeviation, int clipSurfaceIndex, bool verbose)
        {
            modified = false;
            maxDeviation = 0.0;
            for (int m = 0; m < meshes.Count; m++)
            {
                Mesh mesh = meshes[m];
                List<Vec3[]> own = Triangles(mesh);
                if (own.Count == 0 || own.Any(IsVertical))
                {
                    _meshes.Add(new Mesh(mesh));
                    continue;
                }
                var cuts = new List<(Vec2, Vec2)>();
                for (int o = 0; o < meshes.Count; o++)
                {
                    if (o == m) continue;
                    foreach (Vec3[] u in Triangles(meshes[o]))
                    {
                        foreach (Vec3[] t in own)
                        {
                            if (Cut(t, u, tolerance, out Vec2 a, out Vec2 b)) cuts.Add((a, b));
                        }
                    }
                }
                if (cuts.Count == 0)
                {
                    _meshes.Add(new Mesh(mesh));
                    continue;
                }
                modified = true;
                _meshes.Add(Imprint(own, cuts, tolerance, ref maxDeviation));
            }
        }

        private static List<Vec3[]> Triangles(Mesh mesh)
        {
            var list = new List<Vec3[]>();
            Vec3[] p = mesh.Points.P;
            int corners = mesh.indexed ? mesh.Inds.I.Length : p.Length;
            for (int t = 0; t + 2 < corners; t += 3)
            {
                list.Add(mesh.indexed ? new[] { p[mesh.Inds.I[t]], p[mesh.Inds.I[t + 1]], p[mesh.Inds.I[t + 2]] } : new[] { p[t], p[t + 1], p[t + 2] });
            }
            return list;
        }

        private static double PlanArea(Vec3[] t)
        {
            return ((t[1].X - t[0].X) * (t[2].Y - t[0].Y) - (t[2].X - t[0].X) * (t[1].Y - t[0].Y)) / 2;
        }

        private static bool IsVertical(Vec3[] t)
        {
            return Math.Abs(PlanArea(t)) < 1e-12;
        }

        /// <summary>
        /// The plan view of the segment where triangle u crosses the (non-vertical) triangle t.
        /// </summary>
        private static bool Cut(Vec3[] t, Vec3[] u, double tolerance, out Vec2 a, out Vec2 b)
        {
            a = b = default(Vec2);
            Vec3 n = (t[1] - t[0]).Cross(t[2] - t[0]).Unit();
            var d = u.Select(p => (p - t[0]).Dot(n)).ToArray();
            if (d.All(x => x > tolerance) || d.All(x => x < -tolerance)) return false;
            // where u's edges meet t's plane
            var hits = new List<Vec3>();
            for (int i = 0; i < 3; i++)
            {
                int j = (i + 1) % 3;
                if (Math.Abs(d[i]) <= tolerance) hits.Add(u[i]);
                else if ((d[i] < 0) != (d[j] < 0) && Math.Abs(d[j]) > tolerance) hits.Add(u[i] + (u[j] - u[i]) * (d[i] / (d[i] - d[j])));
            }
            if (hits.Count < 2) return false;
            Vec2 p0 = hits[0].ToVec2(), p1 = hits[hits.Count - 1].ToVec2();
            // clip p0-p1 to t in plan (Cyrus-Beck against t's three edges)
            double t0 = 0, t1 = 1;
            double sign = PlanArea(t) > 0 ? 1 : -1;
            for (int e = 0; e < 3; e++)
            {
                Vec2 s = t[e].ToVec2(), f = t[(e + 1) % 3].ToVec2();
                Vec2 inward = new Vec2(-(f.Y - s.Y), f.X - s.X) * sign;
                double num = (p0 - s).X * inward.X + (p0 - s).Y * inward.Y;
                double den = (p1 - p0).X * inward.X + (p1 - p0).Y * inward.Y;
                if (den == 0)
                {
                    if (num < 0) return false;
                    continue;
                }
                double r = -num / den;
                if (den > 0) t0 = Math.Max(t0, r); else t1 = Math.Min(t1, r);
                if (t0 > t1) return false;
            }
            a = p0 + (p1 - p0) * t0;
            b = p0 + (p1 - p0) * t1;
            return a.DistanceTo(ref b) > tolerance;
        }

        private static Mesh Imprint(List<Vec3[]> own, List<(Vec2, Vec2)> cuts, double tolerance, ref double maxDeviation)
        {
            var surface = new ElevationCache(0, 0, 0, 0);
            for (int i = 0; i < own.Count; i++)
            {
                Vec3[] t = own[i];
                surface.AddTriangle(ref t[0], ref t[1], ref t[2], i);
            }
            var points = new List<Vec3>();
            var constraints = new List<int>();
            Action<Vec2, Vec2> addSegment = (a, b) =>
            {
                constraints.Add(points.Count);
                points.Add(new Vec3(a.X, a.Y, 0));
                constraints.Add(points.Count);
                points.Add(new Vec3(b.X, b.Y, 0));
            };
            foreach (Vec3[] t in own)
            {
                for (int e = 0; e < 3; e++) addSegment(t[e].ToVec2(), t[(e + 1) % 3].ToVec2());
            }
            foreach (var (a, b) in cuts) addSegment(a, b);
            var settings = new MesherSettings { Tolerance = tolerance };
            Triangulation result = Triangulation.Run(points, constraints, null, settings, true);
            var outPoints = result.Points.Select(p => new Vec3(p.X, p.Y, surface.GetElevationAtPoint(p.X, p.Y, Math.Max(tolerance, 1e-9)))).ToList();
            var outInds = new List<int>();
            for (int t = 0; t < result.Triangles.Count; t += 3)
            {
                Vec3 c = (outPoints[result.Triangles[t]] + outPoints[result.Triangles[t + 1]] + outPoints[result.Triangles[t + 2]]) / 3.0;
                // keep the footprint of the surface only
                if (double.IsNaN(surface.GetElevationAtPoint(c.X, c.Y, 0.0))) continue;
                outInds.AddRange(result.Triangles.GetRange(t, 3));
            }
            foreach (Vec3[] t in own)
            {
                foreach (Vec3 p in t)
                {
                    int nearest = outPoints.FindIndex(q => q.X == p.X && q.Y == p.Y);
                    if (nearest >= 0) maxDeviation = Math.Max(maxDeviation, Math.Abs(outPoints[nearest].Z - p.Z));
                }
            }
            return new Mesh(new Points3(outPoints), new Indices(outInds), false);
        }
    }
}
