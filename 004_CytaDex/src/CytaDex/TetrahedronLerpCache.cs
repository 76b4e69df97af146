/*
 * Wraps a native octree of tetrahedra and frees it through Dispose() or through the finalizer. The
 * Vec4d and Vec3d overloads unpack their vectors into scalar arguments and forward to the scalar
 * overloads, passing the ref outputs through unchanged. Both Dispose branches call ReleaseNative,
 * whose null check and pointer reset make a second release do nothing.
 */
using System;

namespace CytaDex
{
    public partial class TetrahedronLerpCache : IDisposable
    {
        private unsafe Octree* _octree;

        private unsafe void ReleaseNative()
        {
            Octree* octree = _octree;
            if (octree != null)
            {
                Module1.DestroyOctree(octree);
                Module1.delete(octree, 192);
                _octree = null;
            }
            GC.KeepAlive(this);
        }

        public void AddTetrahedron(SYMENIA.ManagedGeometry.Vec4d p0, SYMENIA.ManagedGeometry.Vec4d p1, SYMENIA.ManagedGeometry.Vec4d p2, SYMENIA.ManagedGeometry.Vec4d p3, int id)
        {
            // Arguments go in the order p0 to p3, each as X, Y, Z, W, and then the id: 17 values
            // in all.
            AddTetrahedron(p0.X, p0.Y, p0.Z, p0.W, p1.X, p1.Y, p1.Z, p1.W, p2.X, p2.Y, p2.Z, p2.W, p3.X, p3.Y, p3.Z, p3.W, id);
        }

        public double GetValueAtPoint(SYMENIA.ManagedGeometry.Vec3d pnt, double tolerance, ref double distance, ref int tetrahedronId)
        {
            return GetValueAtPoint(pnt.X, pnt.Y, pnt.Z, tolerance, ref distance, ref tetrahedronId);
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
        {
            if (managed)
            {
                ReleaseNative();
            }
            else
            {
                ReleaseNative();
            }
        }

        ~TetrahedronLerpCache()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // Suppressing the finalizer after an explicit release stops it from running the
            // release a second time later.
            GC.SuppressFinalize(this);
        }
    }
}
