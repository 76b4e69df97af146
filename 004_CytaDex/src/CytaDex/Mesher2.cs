/*
 * Works like the 3D mesher for planar input: each Vec2 is lifted to z = 0, triangulated, and
 * turned back into 2D with ToVec2. Mesh must run first, or GetMesh and GetHulls return empty
 * results. Each call replaces the stored triangulation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
    public class Mesher2 : IDisposable {
        private readonly MesherSettings _settings;
        private readonly bool _addHull;
        private Triangulation _result;


        public Mesher2(MesherSettings settings, bool addHull) { _settings = settings; _addHull = addHull; }

        /// <summary>
        /// A point (1, 2) goes in as (1, 2, 0), and hole seeds stay 2D.
        /// </summary>
        public void Mesh(ICollection<Vec2> points, IList<int> constraints, ICollection<Vec2> holeSeedPoints) { _result = Triangulation.Run(points.Select(p => new Vec3(p.X, p.Y, 0)).ToList(), constraints, holeSeedPoints, _settings, _addHull); }

        public Mesh2 GetMesh() { return _result == null ? new Mesh2(0, 0) : new Mesh2(new Points2(_result.Points.Select(p => p.ToVec2())), new Indices(_result.Triangles), false); }

        /// <summary>
        /// Loop indices are mapped to triangulation points, then flattened to 2D. Empty before Mesh
        /// has run.
        /// </summary>
        public Vec2[][] GetHulls() { return _result == null ? new Vec2[0][] : _result.BoundaryLoops().Select(l => l.Select(i => _result.Points[i].ToVec2()).ToArray()).ToArray(); }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
