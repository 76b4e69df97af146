/*
 * Owns a native elevation quadtree through a raw pointer. Callers add triangles as Vec3d values or
 * as Vec3 values passed by reference, and both overloads flatten the three corners into nine
 * coordinates plus an id for a further AddTriangle overload. Dispose(), the finalizer and
 * InternalDispose all reach DisposeUnmanaged.
 */
using SYMENIA.ManagedGeometry;
using System;
using System.Runtime.InteropServices;

namespace CytaDex
{
    unsafe public partial class ElevationCache : System.IDisposable
    {
        public delegate void SegmentIntersectionCallback(double x, double y, object data);
        private ElevationQuadtree* _quadtree;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        private void DisposeUnmanaged()
        {
            // Destroys the native contents first, then frees the block, then nulls the field.
            // Because of the null check, a second call does nothing.
            ElevationQuadtree* quadtree = _quadtree;
            if (quadtree != null)
            {
                Module1.DestroyElevationQuadtree(quadtree);
                Module1.delete(quadtree, 176uL);
                _quadtree = null;
            }
            // Keeps this object reachable until the native calls return, so the finalizer cannot
            // run while the pointer is still in use.
            GC.KeepAlive(this);
        }

        public void AddTriangle(Vec3d p0, Vec3d p1, Vec3d p2, int id)
        {
            // Coordinates are passed corner by corner (p0, p1, p2), each as X, Y, Z, with the id
            // last.
            AddTriangle(p0.X, p0.Y, p0.Z, p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, id);
        }

        public void AddTriangle(ref SYMENIA.CalroTec.Geometry.Vec3 p0, ref SYMENIA.CalroTec.Geometry.Vec3 p1, ref SYMENIA.CalroTec.Geometry.Vec3 p2, int id)
        {
            AddTriangle(p0.X, p0.Y, p0.Z, p1.X, p1.Y, p1.Z, p2.X, p2.Y, p2.Z, id);
        }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.DisposeUnmanaged();
            }
            else
            {
                this.DisposeUnmanaged();
            }
        }

        ~ElevationCache()
        {
            Dispose(false);
        }

        //
        // Summary:
        //     Performs application-defined tasks associated with freeing, releasing, or resetting
        //     unmanaged resources.
        public void Dispose()
        {
            this.Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }

}
