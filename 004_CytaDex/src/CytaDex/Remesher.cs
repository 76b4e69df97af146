/*
 * Holds remeshing options for coloured or plain meshes and offers a run step plus getters for
 * meshes, quality, warnings and error distance. The three constructors ignore their arguments and
 * set the same defaults. As written, Remesh and the getters return fresh empty or zero values
 * whatever settings or options were set before.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public class Remesher : IDisposable {

        public bool MergeInputNodes;
        public bool AllowBoundaryEdgeRemeshing;
        public bool OnlyRemeshBoundaryElements;
        public bool OnlyRemeshIntersectionBoundaries;
        public IList<double> boundaryVertices;
        public string DebugDataPath;

        /// <summary>
        /// Defaults: input nodes are merged and boundary edges may be remeshed, with no limit to
        /// boundary or intersection elements. boundaryVertices starts null. DebugDataPath is not
        /// set, so it stays null.
        /// </summary>
        public Remesher(ColoredMesh mesh, List<uint> skeletonEdges, IList<int> hardNodes, IList<int> hardFaces, IList<double> metrics) {
            this.MergeInputNodes = true;
            this.AllowBoundaryEdgeRemeshing = true;
            this.OnlyRemeshBoundaryElements = false;
            this.OnlyRemeshIntersectionBoundaries = false;
            this.boundaryVertices = null;
        }

        public Remesher(ColoredMesh mesh) {
            this.MergeInputNodes = true;
            this.AllowBoundaryEdgeRemeshing = true;
            this.OnlyRemeshBoundaryElements = false;
            this.OnlyRemeshIntersectionBoundaries = false;
            this.boundaryVertices = null;
        }

        public Remesher(List<Mesh> meshes) {
            this.MergeInputNodes = true;
            this.AllowBoundaryEdgeRemeshing = true;
            this.OnlyRemeshBoundaryElements = false;
            this.OnlyRemeshIntersectionBoundaries = false;
            this.boundaryVertices = null;
        }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        public void SetSettings(RemeshSettings settings) { }

        /// <summary>
        /// Both ref arguments are left unchanged, so a caller's progress value stays where it was.
        /// </summary>
        public void Remesh(ref bool requestAbort, ref double progress) { }

        /// <summary>
        /// Each getter returns a new object or zero. A warning code of 0 and a max error distance
        /// of 0 come back even if Remesh never ran.
        /// </summary>
        public List<Mesh> GetMeshes() { return new List<Mesh>(); }

        public ColoredMesh GetColoredMesh() { return new ColoredMesh(); }

        public List<double> GetElementShapeQuality() { return new List<double>(); }

        public int GetWarningCode() { return 0; }

        public double GetMaxErrorDistance() { return 0; }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
