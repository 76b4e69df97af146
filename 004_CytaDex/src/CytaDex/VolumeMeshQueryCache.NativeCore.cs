using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// The triangles of a closed mesh in plan, for the crossings of vertical lines with it.
    /// </summary>
    public partial class VolumeMeshQueryCache
    {
        public unsafe VolumeMeshQueryCache(Mesh mesh)
        {
            var lookup = new CellLookup(2);
            Vec3[] p = mesh.Points.P;
            int corners = mesh.indexed ? mesh.Inds.I.Length : p.Length;
            for (int i = 0; i + 2 < corners; i += 3)
            {
                Vec3 a = p[mesh.indexed ? mesh.Inds.I[i] : i];
                Vec3 b = p[mesh.indexed ? mesh.Inds.I[i + 1] : i + 1];
                Vec3 c = p[mesh.indexed ? mesh.Inds.I[i + 2] : i + 2];
                lookup.Add(new[] { a.X, a.Y, b.X, b.Y, c.X, c.Y }, new[] { a.Z, b.Z, c.Z }, i / 3);
            }
            _quadtree = Module1.Attach((ElevationQuadtree*)Module1.@new(176), lookup);
        }

        /// <summary>
        /// The Z of each place where the vertical line through (x, y) meets the mesh, highest
        /// first; crossings at one height (a shared edge or vertex) count once.
        /// </summary>
        public unsafe List<double> FindVerticalIntersections(double x, double y)
        {
            var lookup = (CellLookup)Module1.Attached(_quadtree, this);
            var found = new List<double>();
            foreach (int item in lookup.Near(new[] { x, y }, 0.0))
            {
                double[] t = lookup.Corners(item);
                double[] z = lookup.Values(item);
                if (CellLookup.Barycentric2(t, x, y, out double w0, out double w1, out double w2) && w0 >= -1e-12 && w1 >= -1e-12 && w2 >= -1e-12)
                {
                    found.Add(w0 * z[0] + w1 * z[1] + w2 * z[2]);
                }
            }
            found.Sort((a, b) => b.CompareTo(a));
            var result = new List<double>();
            foreach (double z in found)
            {
                if (result.Count == 0 || Math.Abs(result[result.Count - 1] - z) > 1e-9 * (1.0 + Math.Abs(z))) result.Add(z);
            }
            return result;
        }
    }
}
