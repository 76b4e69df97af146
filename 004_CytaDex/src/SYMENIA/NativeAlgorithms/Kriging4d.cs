/*
 * Wraps a native 4D kriging object. The constructor allocates a raw block, constructs the solver
 * in place with point count, drift order, semivariogram and point-selection choices, and keeps the
 * pointer. Cache forwards to the native cache routine. DisposeUnmanaged uninitializes and frees
 * the block and is reached from Dispose() or the finalizer.
 */
using System.Runtime.InteropServices;

namespace SYMENIA.NativeAlgorithms
{
    public partial class Kriging4d : System.IDisposable
    {
        unsafe private KrigingNative4d* _kriging;
        public unsafe Kriging4d(int numPoints, int driftOrder, Semivariogram semivariogram, PointSelection pointSelection)
        {
            // Allocation and both later frees use the same byte count. Changing one without the
            // others would free the wrong size.
            KrigingNative4d* memory = (KrigingNative4d*)Module1.@new(184uL);
            bool constructed = false;
            KrigingNative4d* kriging;
            try
            {
                if (memory != null)
                {
                    // The managed enum values are cast directly to the native enum types, so both
                    // must number their members the same way.
                    kriging = Module1.ConstructKriging4d(memory, numPoints, driftOrder, (KrigingNative4d.Semivariogram)semivariogram, (KrigingNative4d.PointSelection)pointSelection);
                }
                else
                {
                    kriging = null;
                }
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    // Runs only when the native constructor threw, returning the raw block so it
                    // does not leak.
                    Module1.delete(memory, 184uL);
                }
            }
            _kriging = kriging;
            System.GC.KeepAlive(this);
        }

        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        private unsafe void DisposeUnmanaged()
        {
            // The null check plus nulling the field afterwards mean the block is freed at most
            // once across repeated calls.
            KrigingNative4d* kriging = _kriging;
            if (kriging != null)
            {
                Module1.UninitKriging4d(kriging);
                Module1.delete(kriging, 184uL);
                _kriging = null;
            }
            System.GC.KeepAlive(this);
        }

        public unsafe void Cache()
        {
            // Uses the current pointer as is. After disposal or a failed allocation it is null.
            Module1.CacheKriging4d(_kriging);
            System.GC.KeepAlive(this);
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

        /// <summary>
        /// Runs only when Dispose() was never called, because Dispose() suppresses finalization.
        /// </summary>
        ~Kriging4d()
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
