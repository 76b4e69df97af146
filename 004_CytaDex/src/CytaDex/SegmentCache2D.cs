/*
 * Owns a native segment quadtree through a raw pointer. DisposeUnmanaged deinitializes it, frees
 * the block and nulls the pointer, and is reached from Dispose(), Dispose(bool) and
 * InternalDispose.
 */
using System.Runtime.InteropServices;

namespace CytaDex
{
    unsafe public class SegmentCache2D : System.IDisposable
    {
        public delegate void SegmentIntersectionCallback(double x, double y, object data);
        private SegmentQuadtree* _quadtree;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        private void DisposeUnmanaged()
        {
            // Working on a local copy, and nulling the field only after both native calls, means a
            // second Dispose finds null and does nothing.
            SegmentQuadtree* quadtree = _quadtree;
            if (quadtree != null)
            {
                Module1.DeinitializeSegmentQuadtree(quadtree);
                Module1.delete(quadtree, 176uL);
                _quadtree = null;
            }
            // Keeps this object reachable until the native calls finish, so it cannot be collected
            // while the pointer is still in use.
            System.GC.KeepAlive(this);
        }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([param: MarshalAs(UnmanagedType.U1)] bool disposing)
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
