using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Triangles and segments by id, for picking by ray and frustum and for the plan crossings of
    /// a segment with the triangles. A miss gives t = -1.
    /// </summary>
    public partial class GeometryTree
    {
        private readonly double[] _bounds;

        /// <summary>
        /// The bounds are those of the geometry to come; they are kept for reference only.
        /// </summary>
        public GeometryTree(double minX, double maxX, double minY, double maxY, double minZ, double maxZ)
        {
            _bounds = new[] { minX, maxX, minY, maxY, minZ, maxZ };
            _nativeTree = new SpatialElements();
        }

        public void AddTriangle(ulong id, Vec3 p0, Vec3 p1, Vec3 p2)
        {
            _nativeTree.Add(id, p0, p1, p2);
        }

        public void AddSegment(ulong id, Vec3 p0, Vec3 p1)
        {
            _nativeTree.Add(id, p0, p1);
        }

        public ManagedResult TraceRay(Vec3 origin, Vec3 direction)
        {
            var (index, t) = _nativeTree.Ray(origin, direction);
            if (index < 0) return new ManagedResult { t = -1.0 };
            return new ManagedResult { id = _nativeTree.Ids[index], t = t, hit = origin + direction * t };
        }

        /// <summary>
        /// The element inside the frustum nearest to origin.
        /// </summary>
        public ManagedResult TraceFrustumSingle(Vec3 origin, Mat4 frustum)
        {
            var best = new ManagedResult { t = -1.0 };
            foreach (var (index, t, hit) in _nativeTree.Frustum(origin, frustum, false))
            {
                if (best.t < 0 || t < best.t) best = new ManagedResult { id = _nativeTree.Ids[index], t = t, hit = hit };
            }
            return best;
        }

        /// <summary>
        /// Every element touching the frustum, or with mustContain every element wholly inside it.
        /// </summary>
        public List<ManagedResult> TraceFrustumMulti(Vec3 origin, Mat4 frustum, bool mustContain)
        {
            var results = new List<ManagedResult>();
            foreach (var (index, t, hit) in _nativeTree.Frustum(origin, frustum, mustContain))
            {
                results.Add(new ManagedResult { id = _nativeTree.Ids[index], t = t, hit = hit });
            }
            return results;
        }

        /// <summary>
        /// Adds to results each point where the segment start-end crosses a triangle edge in plan.
        /// </summary>
        public void GetSegmentTriangleIntersections(Vec2 start, Vec2 end, SegmentIntersections results)
        {
            var segment = new LineSegment2(start, end);
            double minX = Math.Min(start.X, end.X), maxX = Math.Max(start.X, end.X);
            double minY = Math.Min(start.Y, end.Y), maxY = Math.Max(start.Y, end.Y);
            foreach (int index in _nativeTree.TrianglesNear(new Vec2(minX, minY), new Vec2(maxX, maxY)))
            {
                Vec3[] s = _nativeTree.Shapes[index];
                if (Math.Max(s[0].X, Math.Max(s[1].X, s[2].X)) < minX || Math.Min(s[0].X, Math.Min(s[1].X, s[2].X)) > maxX) continue;
                if (Math.Max(s[0].Y, Math.Max(s[1].Y, s[2].Y)) < minY || Math.Min(s[0].Y, Math.Min(s[1].Y, s[2].Y)) > maxY) continue;
                for (int i = 0; i < 3; i++)
                {
                    var edge = new LineSegment2(s[i].ToVec2(), s[(i + 1) % 3].ToVec2());
                    Vec2 crossing = default(Vec2);
                    bool isEndPoint = false;
                    if (segment.IntersectsWithSegment(ref edge, ref crossing, ref isEndPoint, 1e-9))
                    {
                        results.AddPointToResult(start, end, crossing);
                    }
                }
            }
        }

        private void ReleaseNative()
        {
            _nativeTree = null;
            GC.KeepAlive(this);
        }

        public partial class SegmentIntersections
        {
            /// <summary>
            /// Records point as lying on the segment start-end, placed by its distance from start.
            /// </summary>
            public void AddPointToResult(Vec2 start, Vec2 end, Vec2 point)
            {
                resultContainer.Add(new KeyValuePair<double, Vec2>(start.DistanceTo(ref point), point));
            }

            /// <summary>
            /// The points recorded, ordered from the segment start, each position once.
            /// </summary>
            public List<Vec2> GetManagedResult()
            {
                var sorted = new List<KeyValuePair<double, Vec2>>(resultContainer);
                sorted.Sort((a, b) => a.Key.CompareTo(b.Key));
                var points = new List<Vec2>();
                foreach (var pair in sorted)
                {
                    if (points.Count > 0)
                    {
                        Vec2 last = points[points.Count - 1];
                        Vec2 p = pair.Value;
                        if (last.DistanceTo(ref p) < 1e-9) continue;
                    }
                    points.Add(pair.Value);
                }
                return points;
            }
        }
    }
}
