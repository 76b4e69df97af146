/*
 * Binds a spatial tree reference to IDisposable. Dispose() passes true, which goes to Destroy,
 * while false goes to ReleaseNative. Both clear _nativeTree and keep the object reachable to the
 * end of the call, so either branch leaves the same state.
 */
using System;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public partial class PointTree : IDisposable
    {
        private SpatialElements _nativeTree;

        private void Destroy()
        {
            // The field is cleared so repeated calls do nothing.
            _nativeTree = null;
            GC.KeepAlive(this);
        }

        private void ReleaseNative()
        {
            _nativeTree = null;
            GC.KeepAlive(this);
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
        {
            if (managed)
            {
                Destroy();
            }
            else
            {
                ReleaseNative();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Plain value record of an id, a double and a Vec3; it holds no resources, so disposal
        /// never touches it.
        /// </summary>
        public struct ManagedResult
        {
            public ulong id;
            public double t;
            public Vec3 hit;
        }
    }
}
