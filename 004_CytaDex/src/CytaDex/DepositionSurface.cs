/*
 * Wraps a native deposition surface builder. SetConstantSlope allocates a constant-slope falloff
 * in native memory and hands it to the builder. AddDepositionPoint feeds x,y points into the
 * builder, and ExtractFalloffGrid copies the builder's grid into a managed 2D array. This wrapper
 * owns both native objects, and Destruct releases them through Dispose, builder first.
 */
using System;
using System.Runtime.InteropServices;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;
// using nlog = NLog; (unused; NLog is not referenced by this library)

namespace CytaDex
{
    public class DepositionSurface : IDisposable
    {
        //----------------------------------------------------------------
        // Native instance fields and destructor
        //----------------------------------------------------------------

        private unsafe DepositionSurfaceBuilder* _dsbInternal;

        /// <summary>
        /// Native falloff set by SetConstantSlope and owned here; Destruct deletes it and resets it
        /// to null.
        /// </summary>
        private unsafe DepositionFalloff* _falloffCallback;


        private void Destruct()
        {
            unsafe
            {
                DepositionSurfaceBuilder* dsb = _dsbInternal;

                // The null checks, together with resetting each pointer, make repeated Dispose
                // calls harmless.
                if (dsb != null)
                {
                    Module1.DestroyDepositionSurfaceBuilder(dsb);
                    Module1.delete(dsb, 88);
                    _dsbInternal = null;
                }

                DepositionFalloff* falloff = _falloffCallback;

                // Deleted only after the builder it was handed to through SetFalloff has been
                // destroyed.
                if (falloff != null)
                {
                    Module1.delete(falloff, 8);
                    _falloffCallback = null;
                }
            }

            // Keeps the wrapper reachable until the native calls above have returned.
            GC.KeepAlive(this);
        }

        
        //-----------------------------------------------------------------
        // External callable methods
        //-----------------------------------------------------------------


        public unsafe void SetConstantSlope(double slope)
        {
            DepositionConstantSlope* memory = (DepositionConstantSlope*)Module1.@new(24);
            DepositionConstantSlope* falloff = null;
            bool constructed = false;

            try
            {
                if (memory != null)
                {
                    falloff = Module1.ConstructDepositionConstantSlope(memory, slope);
                }

                // Set only once the in-place constructor returns; if it throws, the flag stays
                // false and the finally frees the raw 24-byte block so it does not leak.
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    Module1.delete(memory, 24);
                }
            }

            // Recorded so Destruct deletes it later; the builder receives the same pointer.
            _falloffCallback = (DepositionFalloff*)falloff;
            Module1.SetFalloff(_dsbInternal, (DepositionFalloff*)falloff);
            GC.KeepAlive(this);
        }


        public unsafe void AddDepositionPoint(double x, double y)
        {
            Module1.AddDepositionPoint(_dsbInternal, x, y);
            GC.KeepAlive(this);
        }


        public unsafe double[,] ExtractFalloffGrid()
        {
            // The dimensions come from the builder, and rows and columns are queried again on each
            // loop pass. For example, 2 rows by 3 columns gives six GetFalloffGridValue calls,
            // filling grid row by row.
            double[,] grid = new double[Module1.GetFalloffGridRows(_dsbInternal), Module1.GetFalloffGridColumns(_dsbInternal)];

            for (int row = 0; row < Module1.GetFalloffGridRows(_dsbInternal); row++)
            {
                for (int column = 0; column < Module1.GetFalloffGridColumns(_dsbInternal); column++)
                {
                    grid[row, column] = Module1.GetFalloffGridValue(_dsbInternal, row, column);
                }
            }

            GC.KeepAlive(this);
            return grid;
        }


		//-------------------------------------------------------------------
		// Standard Object Destruct/Dispose to clean up managed code wrapper
		//-------------------------------------------------------------------

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
            // Destruct runs whether or not disposing is true.
            Destruct();
		}

		public void Dispose()
        {
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }
    }
}
