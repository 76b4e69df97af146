/*
 * Offsets a Polyline2 path by left and right widths into Poly2 results; the constructor keeps
 * nothing from the path, and disposal has nothing to release.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public class PathOffset : IDisposable
    {
        public PathOffset(Polyline2 path)
        {
            
        }


        public List<Poly2> Calculate(double leftWidth, double rightWidth, bool extendEnds, bool roundCorners, bool asPolygon)
        {            
            // A new empty list is returned on every call, whatever widths or flags are passed.
            return new List<Poly2>();
        }


        //-------------------------------------------------------------------
        // Standard Object Dispose to clean up managed code wrapper
        //-------------------------------------------------------------------

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
		}


		public void Dispose()
        {
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }
	}
}
