/*
 * Triangulates 3D points with index constraints and hole seed points through Triangulation.Run,
 * then exposes the result as a mesh and as boundary loops. Mesh must run before GetMesh or
 * GetHulls return content. Before that, both give empty results instead of null. Each Mesh call
 * replaces the stored result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public class Mesher : IDisposable {
        private readonly MesherSettings _settings;
        private readonly bool _addHull;
        private Triangulation _result;


        public Mesher(MesherSettings settings, bool addHull) { _settings = settings; _addHull = addHull; }

        /// <summary>
        /// Select(p =&gt; p).ToList() builds a new list, so the triangulation gets its own list
        /// rather than the caller's collection.
        /// </summary>
        public void Mesh(ICollection<Vec3> points, IList<int> constraints, ICollection<Vec2> holeSeedPoints) { _result = Triangulation.Run(points.Select(p => p).ToList(), constraints, holeSeedPoints, _settings, _addHull); }

        /// <summary>
        /// Returns a new Mesh(0, 0) rather than null when nothing was meshed.
        /// </summary>
        public Mesh GetMesh() { return _result == null ? new Mesh(0, 0) : new Mesh(new Points3(_result.Points), new Indices(_result.Triangles), false); }

        /// <summary>
        /// Each boundary loop is a sequence of point indices, mapped here to coordinates. Loop [0,
        /// 2, 5] becomes the points at indices 0, 2 and 5. Returns an empty outer array before Mesh
        /// has run.
        /// </summary>
        public Vec3[][] GetHulls() { return _result == null ? new Vec3[0][] : _result.BoundaryLoops().Select(l => l.Select(i => _result.Points[i]).ToArray()).ToArray(); }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
