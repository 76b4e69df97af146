/*
 * Owns native index data behind a pointer that GetInternalData hands out, and frees it on Dispose;
 * no finalizer is declared, so the data is released only when Dispose is called.
 */
using System;

namespace SYMENIA.ManagedGeometry
{
    public sealed class MeshIndices : IDisposable
    {
        private unsafe IndexData* _data;

        private void Destroy()
        {
            ReleaseNative();
        }

        private unsafe void ReleaseNative()
        {
            IndexData* data = _data;
            if (data != null)
            {
                Module1.DestroyIndexData(data);
                Module1.delete(data, 24);
                _data = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// The caller does not own the returned pointer: after Dispose a copy it kept points to
        /// freed memory, and later calls return null.
        /// </summary>
        public unsafe IndexData* GetInternalData()
        {
            return _data;
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        private void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
        {
            // Both branches reach ReleaseNative, since Destroy only forwards to it.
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
    }
}
