using System;
using System.Collections.Generic;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{   
    /// <summary>
    /// Searches the subdomains of a Mesh.
    /// </summary>
    public class MeshSubdomains : IDisposable
    {
        public MeshSubdomains(Mesh mesh)
        {
        }


        /// <summary>
        /// Find the subdomain that contains the node
        /// </summary>
        /// <param name="node"></param>
        /// <returns>node indices in the mesh that belong to the subdomain containing node</returns>
        public int[] FindFromNode(int node)
        {
            // An empty array, never null, comes back, so callers can iterate without a null check.
            return new int[0];
        }


        /// <summary>
        /// Return a list of all subdomains in the mesh
        /// </summary>
        /// <returns></returns>
        public List<int[]> FindAll()
        {
            // A new list is made per call and is never null.
            return new List<int[]>();
        }


        //-------------------------------------------------------------------
        // Standard Object Dispose to clean up managed code wrapper
        //-------------------------------------------------------------------


        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
		}

		public void Dispose()
        {
	        // Cleanup runs first, then the finalizer is suppressed.
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }
    }
}
