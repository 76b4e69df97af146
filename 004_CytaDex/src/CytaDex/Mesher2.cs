using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    /// <summary>
    /// 2D counterpart of Mesher, with the same constructor and call order but Vec2 input and a
    /// Mesh2 result.
    /// </summary>
    public class Mesher2 : IDisposable {

        public Mesher2(MesherSettings settings, bool addHull) { }

        public void Mesh(ICollection<Vec2> points, IList<int> constraints, ICollection<Vec2> holeSeedPoints) { }

        public Mesh2 GetMesh() { return new Mesh2(0, 0); }

        /// <summary>
        /// One Vec2 array per hull; an empty outer array means no hulls.
        /// </summary>
        public Vec2[][] GetHulls() { return new Vec2[0][]; }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
