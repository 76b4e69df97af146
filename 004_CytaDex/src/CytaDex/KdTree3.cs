/*
 * Holds a Points3 collection next to a KdIndex, and sends Dispose(), Dispose(bool) and
 * InternalDispose into DisposeUnmanaged.
 */
using System;
using System.Runtime.InteropServices;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public partial class KdTree3 : IDisposable
    {
        private Points3 kdPoints;
        private KdIndex kdTree;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            // Both branches call DisposeUnmanaged, so the result is the same whether or not
            // disposing is set.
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
            // Comes after the release, so finalization is skipped only for an object already
            // released.
            GC.SuppressFinalize(this);
        }
    }
}
