/*
 * Stores axis-aligned boxes, each tagged with an int, and answers segment, box, point and
 * nearest-neighbour queries with the tags of matching boxes. Every AddBox appends to _boxes and
 * sets _nodes to null. Queries run through Query with a box test, or through Nearest.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public partial class RTree : IDisposable {

        /// <summary>
        /// Item1 is the min corner, Item2 the max corner and Item3 the tag.
        /// </summary>
        public RTree(List<Tuple<Vec3, Vec3, int>> boxes) { foreach (var box in boxes) AddBox(box.Item1, box.Item2, box.Item3); }

        public RTree() { }

        private void ReleaseManaged() { _boxes.Clear(); _nodes = null; }

        private void ReleaseUnmanaged() { }

        public void AddBox(Vec3 minPoint, Vec3 maxPoint, int val) { _boxes.Add(new Box(minPoint, maxPoint, val)); _nodes = null; }

        public int[] IntersectSegment(Vec3 segPoint0, Vec3 segPoint1) { return Query(b => b.MeetsSegment(segPoint0, segPoint1)).ToArray(); }

        public int[] IntersectBox(Vec3 minPoint, Vec3 maxPoint) { return Query(b => b.MeetsBox(minPoint, maxPoint)).ToArray(); }

        /// <summary>
        /// Copies at most outInds.Length hits and returns the number copied. With 5 hits and an
        /// array of length 3, it copies the first 3 and returns 3.
        /// </summary>
        public int IntersectBoxPrealloc(Vec3 minPoint, Vec3 maxPoint, int[] outInds) { var hits = Query(b => b.MeetsBox(minPoint, maxPoint)); int n = Math.Min(hits.Count, outInds.Length); hits.CopyTo(0, outInds, 0, n); return n; }

        public int[] KnnSearch(Vec3 point, int numNearest) { return Nearest(point, numNearest); }

        /// <summary>
        /// The point is tested as a zero-size box. The result is the first hit in Query's order, or
        /// null when nothing contains the point.
        /// </summary>
        public int? BlockAt(Vec3 point) { var hits = Query(b => b.MeetsBox(point, point)); return hits.Count == 0 ? (int?)null : hits[0]; }

        public int[] BlocksAt(Vec3 point) { return Query(b => b.MeetsBox(point, point)).ToArray(); }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
