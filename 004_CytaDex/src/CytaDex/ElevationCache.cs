using SYMENIA.ManagedGeometry;
using System;
using System.Runtime.InteropServices;

namespace CytaDex
{
    unsafe public partial class ElevationCache : System.IDisposable
    {
        public delegate void SegmentIntersectionCallback(double x, double y, object data);
        /// <summary>
        /// Owned native quadtree. It is set to null once released, so a repeated Dispose skips the
        /// native teardown.
        /// </summary>
        private ElevationQuadtree* _quadtree;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        private void DisposeUnmanaged()
        {
            ElevationQuadtree* quadtree = _quadtree;
            if (quadtree != null)
            {
                // The quadtree's internals are destroyed before its memory is freed; the reverse
                // order would work on freed memory.
                Module1.DestroyElevationQuadtree(quadtree);
                Module1.delete(quadtree, 176uL);
                _quadtree = null;
            }
            // Keeps this object reachable until the native calls above have returned.
            GC.KeepAlive(this);
        }

        public void AddTriangle(Vec3d p0, Vec3d p1, Vec3d p2, int id)
        {
            double item = p2.Z;
            double item2 = p2.Y;
            double item3 = p2.X;
            double item4 = p1.Z;
            double item5 = p1.Y;
            double item6 = p1.X;
            double item7 = p0.Z;
            double item8 = p0.Y;
            double item9 = p0.X;
            // The argument order is x, y, z for p0, then for p1, then for p2, and id last.
            AddTriangle(item9, item8, item7, item6, item5, item4, item3, item2, item, id);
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
