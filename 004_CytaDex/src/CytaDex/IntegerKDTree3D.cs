/*
 * Releases a wrapper around a KdIndex tree by sending every disposal path to DisposeUnmanaged. The
 * public Dispose also removes the object from finalization.
 */
using System.Runtime.InteropServices;

namespace CytaDex
{
    unsafe public partial class IntegerKDTree3D : System.IDisposable
    {
        private KdIndex _tree;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
        {
            // Both branches are the same call, so explicit disposal and the Dispose(false) path
            // release identically.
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
            // Runs only after Dispose(true) returns, so suppression never comes before the
            // release.
            System.GC.SuppressFinalize(this);
        }
    }
}
