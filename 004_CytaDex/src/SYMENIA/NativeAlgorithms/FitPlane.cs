/*
 * Builds a native least-squares object for a given number of points. From the bounding-box extents
 * it records in _functionIndex which axis has the strictly smallest extent. Native memory is
 * allocated and constructed in the constructor and released through DisposeUnmanaged, called from
 * Dispose() or the finalizer.
 */
using System.Runtime.InteropServices;
using SYMENIA.CalroTec.Geometry;

namespace SYMENIA.NativeAlgorithms
{
    unsafe public partial class FitPlane : System.IDisposable
    {
        private LeastSquaresNative* _leastSquares;
        private int _functionIndex;
        public unsafe FitPlane(int numPoints, Vec3 bbDelta)
        {
            // The same byte count goes to @new here and to delete in the cleanup below.
            LeastSquaresNative* memory = (LeastSquaresNative*)Module1.@new(56uL);
            bool constructed = false;
            LeastSquaresNative* leastSquares;
            try
            {
                if (memory != null)
                {
                    leastSquares = Module1.ConstructLeastSquares(memory, numPoints);
                }
                else
                {
                    // A failed allocation leaves _leastSquares null instead of throwing.
                    leastSquares = null;
                }
                // Set only after the native constructor has returned. If it throws, the finally
                // frees the raw block so it is not lost.
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    Module1.delete(memory, 56uL);
                }
            }
            _leastSquares = leastSquares;
            // Z gives 2 and Y gives 1 only when strictly smaller than both other extents;
            // otherwise the index is 0. For (4, 2, 9) the result is 1. For (5, 5, 5) both tests
            // fail, giving 0.
            if (bbDelta.Z < bbDelta.X && bbDelta.Z < bbDelta.Y)
            {
                _functionIndex = 2;
            }
            else if (bbDelta.Y < bbDelta.X && bbDelta.Y < bbDelta.Z)
            {
                _functionIndex = 1;
            }
            else
            {
                _functionIndex = 0;
            }
            System.GC.KeepAlive(this);
        }

        private void InternalDispose()
        {
            this.DisposeUnmanaged();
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

        ~FitPlane()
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
