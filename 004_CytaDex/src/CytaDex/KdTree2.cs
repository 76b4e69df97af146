/*
 * Holds a Points2 collection next to a KdIndex, and sends Dispose(), Dispose(bool) and
 * InternalDispose into DisposeUnmanaged.
 */
using System;
using System.Runtime.InteropServices;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public partial class KdTree2 : IDisposable
    {
        private Points2 kdPoints;
        private KdIndex kdTree;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            // The flag does not change anything here, because either value leads to the same
            // DisposeUnmanaged call.
            if (disposing)
            {
                this.DisposeUnmanaged();
            }
            else
            {
                this.DisposeUnmanaged();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            // Removes the object from finalization once the release has run.
            GC.SuppressFinalize(this);
        }
    }
}
