using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    /// <summary>
    /// Takes a mesh and a patch angle and reports patches by seed. As written, it keeps no state,
    /// and neither the constructor nor Execute changes what later calls return.
    /// </summary>
    public class PatchFinder : IDisposable {

        public PatchFinder(Mesh mesh) { }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        public void Execute(double patchAngle) { }

        /// <summary>
        /// Each call returns a new empty list, whatever the seed.
        /// </summary>
        public List<int> GetFromSeed(int seed) { return new List<int>(); }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
