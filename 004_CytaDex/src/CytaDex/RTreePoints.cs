using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    /// <summary>
    /// Point-only index with box, nearest and distance queries. Constructors ignore their input and
    /// set HasPoints to false, and no method here changes it.
    /// </summary>
    public class RTreePoints : IDisposable {

        public bool HasPoints;

        public RTreePoints(List<Vec3> points) { HasPoints = false; }

        public RTreePoints() { HasPoints = false; }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        public void AddPoint(Vec3 point) { }

        /// <summary>
        /// Returns a new empty array on each call, as KnnSearch does.
        /// </summary>
        public Vec3[] IntersectBox(Vec3 minPoint, Vec3 maxPoint) { return new Vec3[0]; }

        public Vec3[] KnnSearch(Vec3 point, int numNearest) { return new Vec3[0]; }

        /// <summary>
        /// Returns 0 for any point, so a zero here doesn't show that a point lies at the query
        /// position.
        /// </summary>
        public double NearestDistSq(Vec3 point) { return 0; }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
