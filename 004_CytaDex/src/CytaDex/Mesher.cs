using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public class Mesher : IDisposable {

        public Mesher(MesherSettings settings, bool addHull) { }

        /// <summary>
        /// Hole seed points are Vec2 even though the input points are Vec3.
        /// </summary>
        public void Mesh(ICollection<Vec3> points, IList<int> constraints, ICollection<Vec2> holeSeedPoints) { }

        /// <summary>
        /// Returns a new Mesh(0, 0) rather than null.
        /// </summary>
        public Mesh GetMesh() { return new Mesh(0, 0); }

        /// <summary>
        /// Jagged array with one Vec3 array per hull; an empty outer array means no hulls.
        /// </summary>
        public Vec3[][] GetHulls() { return new Vec3[0][]; }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
