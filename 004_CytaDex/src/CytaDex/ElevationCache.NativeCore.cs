using System;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Values (elevations) over triangles in plan, interpolated linearly inside a triangle.
    /// </summary>
    public unsafe partial class ElevationCache
    {
        private CellLookup Triangles => (CellLookup)Module1.Attached(_quadtree, this);

        /// <summary>
        /// The bounds are those of the triangles to come; the lookup grid is fitted to the
        /// triangles themselves.
        /// </summary>
        public ElevationCache(double minX, double maxX, double minY, double maxY)
        {
            _quadtree = Module1.Attach((ElevationQuadtree*)Module1.@new(176uL), new CellLookup(2));
        }

        public void AddTriangle(double x0, double y0, double z0, double x1, double y1, double z1, double x2, double y2, double z2, int id)
        {
            Triangles.Add(new[] { x0, y0, x1, y1, x2, y2 }, new[] { z0, z1, z2 }, id);
        }

        public double GetElevationAtPoint(double x, double y, double tolerance)
        {
            double distance = 0.0;
            int id = -1;
            return GetElevationAtPoint(x, y, tolerance, ref distance, ref id);
        }

        /// <summary>
        /// The value at (x, y) from the triangle holding it (distance 0), else from the nearest
        /// triangle edge within tolerance (distance to it); NaN and id -1 when none is that near.
        /// </summary>
        public double GetElevationAtPoint(double x, double y, double tolerance, ref double distance, ref int triangleId)
        {
            CellLookup triangles = Triangles;
            double best = double.MaxValue;
            double value = double.NaN;
            int bestId = -1;
            foreach (int item in triangles.Near(new[] { x, y }, tolerance))
            {
                double[] t = triangles.Corners(item);
                double[] z = triangles.Values(item);
                if (CellLookup.Barycentric2(t, x, y, out double w0, out double w1, out double w2) && w0 >= -1e-12 && w1 >= -1e-12 && w2 >= -1e-12)
                {
                    distance = 0.0;
                    triangleId = triangles.Id(item);
                    return w0 * z[0] + w1 * z[1] + w2 * z[2];
                }
                for (int e = 0; e < 3; e++)
                {
                    int a = e, b = (e + 1) % 3;
                    double d = CellLookup.SegmentDistance2(t[a * 2], t[a * 2 + 1], t[b * 2], t[b * 2 + 1], x, y, out double f);
                    if (d <= tolerance && d < best)
                    {
                        best = d;
                        value = z[a] + f * (z[b] - z[a]);
                        bestId = triangles.Id(item);
                    }
                }
            }
            distance = best;
            triangleId = bestId;
            return value;
        }
    }

    /// <summary>
    /// Native block of ElevationCache and VolumeMeshQueryCache: a handle to its CellLookup.
    /// </summary>
    public struct ElevationQuadtree
    {
        public IntPtr lookup;
    }

    /// <summary>
    /// Native block of TetrahedronLerpCache: a handle to its CellLookup.
    /// </summary>
    public struct Octree
    {
        public IntPtr lookup;
    }

    /// <summary>
    /// Native block of SegmentCache2D.
    /// </summary>
    public struct SegmentQuadtree
    {
        public IntPtr lookup;
    }
}

internal partial class Module1
{
    static internal unsafe void DestroyElevationQuadtree(CytaDex.ElevationQuadtree* p) => Detach(p);

    static internal unsafe void DestroyOctree(CytaDex.Octree* p) => Detach(p);

    static internal unsafe void DeinitializeSegmentQuadtree(CytaDex.SegmentQuadtree* p) => Detach(p);
}
