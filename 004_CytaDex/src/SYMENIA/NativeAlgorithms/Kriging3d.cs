/*
 * Wraps a native kriging object. The constructor allocates a raw block, constructs it in place
 * from point count, drift order, semivariogram and point-selection choices, and stores the
 * pointer. Cache forwards to the native cache call. DisposeUnmanaged uninitializes and frees the
 * block and is reached from Dispose() or the finalizer.
 */
namespace SYMENIA.NativeAlgorithms
{
    public partial class Kriging3d : System.IDisposable
    {
        unsafe private KrigingNative3d* _kriging;
        public unsafe Kriging3d(int numPoints, int driftOrder, Semivariogram semivariogram, PointSelection pointSelection)
        {
            // The byte count here must match the one passed to delete in the cleanup below and in
            // DisposeUnmanaged.
            KrigingNative3d* memory = (KrigingNative3d*)Module1.@new(168uL);
            bool constructed = false;
            KrigingNative3d* kriging;
            try
            {
                if (memory != null)
                {
                    // The managed enums are cast straight to the native ones, so their numeric
                    // values must line up.
                    kriging = Module1.ConstructKriging3d(memory, numPoints, driftOrder, (KrigingNative3d.Semivariogram)semivariogram, (KrigingNative3d.PointSelection)pointSelection);
                }
                else
                {
                    kriging = null;
                }
                // Set only after native construction succeeds. If it throws, the finally frees the
                // raw block.
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    Module1.delete(memory, 168uL);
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
            // Working on a local, and nulling the field after the free, makes a second call find
            // null and do nothing.
            KrigingNative3d* kriging = _kriging;
            if (kriging != null)
            {
                Module1.UninitKriging3d(kriging);
                Module1.delete(kriging, 168uL);
                _kriging = null;
            }
            System.GC.KeepAlive(this);
        }

        public unsafe void Cache()
        {
            // Passes _kriging unchanged, which is null after disposal or after a failed
            // allocation.
            Module1.CacheKriging3d(_kriging);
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
        /// Reached only if Dispose() was never called, since Dispose() suppresses finalization.
        /// </summary>
        ~Kriging3d()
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
