using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    /// <summary>
    /// Disposable wrapper that traces polygons from 2D segments; release it with Dispose or a using
    /// block.
    /// </summary>
    public class Arrangement2 : IDisposable {

        public class PolyTreeNode {
            public int depth;
            public Poly2 outer;
            /// <summary>
            /// Each hole carries its own list of child nodes, so nesting continues below a hole
            /// rather than below the outer polygon.
            /// </summary>
            public List<(Poly2, List<PolyTreeNode>)> holes;
        }

        public Arrangement2() { }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        public void AddSegments(IList<LineSegment2> segs, bool assumeNonIntersecting) { }

        /// <summary>
        /// GetPolys, GetOuterPoly and GetPolyTree return null as written, so callers must check
        /// before use.
        /// </summary>
        public List<PolyWithHoles2> GetPolys() { return null; }

        public PolyWithHoles2? GetOuterPoly() { return null; }

        public PolyTreeNode GetPolyTree() { return null; }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            // SuppressFinalize follows Dispose(true) so the finalizer does not release resources a
            // second time.
            GC.SuppressFinalize(this);
        }
    }
}
