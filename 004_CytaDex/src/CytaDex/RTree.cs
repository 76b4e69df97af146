using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public class RTree : IDisposable {

        /// <summary>
        /// Each tuple is (min corner, max corner, value), matching the arguments of AddBox.
        /// </summary>
        public RTree(List<Tuple<Vec3, Vec3, int>> boxes) { }

        public RTree() { }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        public void AddBox(Vec3 minPoint, Vec3 maxPoint, int val) { }

        /// <summary>
        /// Query results are int arrays of stored box values, and an empty array, not null, means
        /// no hits.
        /// </summary>
        public int[] IntersectSegment(Vec3 segPoint0, Vec3 segPoint1) { return new int[0]; }

        public int[] IntersectBox(Vec3 minPoint, Vec3 maxPoint) { return new int[0]; }

        /// <summary>
        /// Writes hits into the caller's array and returns how many were written, so one buffer can
        /// be reused across queries.
        /// </summary>
        public int IntersectBoxPrealloc(Vec3 minPoint, Vec3 maxPoint, int[] outInds) { return 0; }

        public int[] KnnSearch(Vec3 point, int numNearest) { return new int[0]; }

        public int? BlockAt(Vec3 point) { return 0; }

        public int[] BlocksAt(Vec3 point) { return new int[0]; }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
