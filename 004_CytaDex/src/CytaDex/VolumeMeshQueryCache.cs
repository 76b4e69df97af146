/*
 * Owns a native elevation quadtree and releases it once, from Dispose() or from the finalizer,
 * whichever runs first. Both Dispose branches call ReleaseNative, whose null check and pointer
 * reset prevent a double free.
 */
using System;

namespace CytaDex
{
    public partial class VolumeMeshQueryCache : IDisposable
    {
        private unsafe ElevationQuadtree* _quadtree;

        private unsafe void ReleaseNative()
        {
            ElevationQuadtree* quadtree = _quadtree;
            if (quadtree != null)
            {
                Module1.DestroyElevationQuadtree(quadtree);
                Module1.delete(quadtree, 176);
                _quadtree = null;
            }
            // KeepAlive keeps this object reachable until the native teardown finishes, so the
            // finalizer cannot run during it.
            GC.KeepAlive(this);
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

        ~VolumeMeshQueryCache()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
