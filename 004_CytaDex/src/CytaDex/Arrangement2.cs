/*
 * Collects line segments and reports the bounded regions they enclose in three forms: flat
 * polygons with holes, one polygon holding only the outlines, or a tree. AddSegments appends to
 * _segments and sets _faces to null. GetPolys, GetOuterPoly and GetPolyTree read from Faces(),
 * Outlines() and Tree().
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public partial class Arrangement2 : IDisposable {

        /// <summary>
        /// Nesting node: outer is this region's outline, and each entry in holes pairs a hole
        /// outline with the nodes found inside that hole.
        /// </summary>
        public class PolyTreeNode {
            public int depth;
            public Poly2 outer;
            public List<(Poly2, List<PolyTreeNode>)> holes;
        }

        public Arrangement2() { }

        private void ReleaseManaged() { _segments.Clear(); }

        private void ReleaseUnmanaged() { }

        /// <summary>
        /// Setting _faces to null discards face data computed from the earlier segment set.
        /// </summary>
        public void AddSegments(IList<LineSegment2> segs, bool assumeNonIntersecting) { _segments.AddRange(segs); _faces = null; }

        /// <summary>
        /// The bounded regions, each its outline and the outlines of what lies inside it.
        /// </summary>
        public List<PolyWithHoles2> GetPolys() { return Faces().ConvertAll(f => new PolyWithHoles2(f.Outer, new List<Poly2>(f.Holes))); }

        /// <summary>
        /// Null when there are no outlines; otherwise the outer polygon is null and every outline
        /// becomes a hole, so two separate outlines give one result with two holes.
        /// </summary>
        public PolyWithHoles2? GetOuterPoly() { var outlines = Outlines(); return outlines.Count == 0 ? (PolyWithHoles2?)null : new PolyWithHoles2(null, outlines); }

        public PolyTreeNode GetPolyTree() { return Tree(); }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
