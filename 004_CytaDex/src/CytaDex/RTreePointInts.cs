/*
 * Point index pairing each Vec3 with an int value. As written, it holds no points: constructors
 * ignore their input and set HasPoints to false, and AddPoint stores nothing.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public class RTreePointInts : IDisposable {

        public bool HasPoints;

        public RTreePointInts(List<(Vec3, int)> points) { HasPoints = false; }

        public RTreePointInts() { HasPoints = false; }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        public void AddPoint(Vec3 point, int val) { }

        /// <summary>
        /// Returns a new empty array on each call.
        /// </summary>
        public (Vec3, int)[] IntersectBox(Vec3 minPoint, Vec3 maxPoint) { return new (Vec3, int)[0]; }

        public (Vec3, int)[] KnnSearch(Vec3 point, int numNearest) { return new (Vec3, int)[0]; }

        /// <summary>
        /// Returns (0.0, 0) for any point. That pair is the same whether or not points were added,
        /// so it can't show that nothing is stored.
        /// </summary>
        public (double, int) NearestDistSq(Vec3 point) { return (0.0, 0); }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
