/*
 * Groups surface intersection operations, such as finding boundaries, resolving overlaps, merging
 * and clipping, with getters for their results. The operation methods shown have empty bodies. The
 * getters therefore return a copy of _meshes, null boundaries, and zero for the bad triangle count
 * and the warning code, regardless of which operations were called.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{   
    /// <summary>
    /// SurfaceIntersector handles surface intersections
    /// </summary>
    public partial class SurfaceIntersector : IDisposable
    {
        /// <summary>
        /// This and the following operation methods have empty bodies, so their flags are not read.
        /// </summary>
        public void FindIntersectionBoundaries(bool includeBoundaries)
        {
            
        }


        public void ResolveOverlaps(bool dominantIsHigher, bool deleteAffected)
        {
            
        }


        public void MergeIntoSurface(bool keepHigher, bool includeOwnTris, bool deleteNonOverlapping)
        {
            
        }

        public void ManyWithOne(bool onTop, bool deleteAffected, bool deleteNonOverlapping, int clipSurfInd)
        {
            
        }

        public void ClipOneWithMany(bool keepAbove)
        {
            
        }

        public void RestoreCoplanarTriangles()
        {
            
        }

        /// <summary>
        /// Return the meshes calculated via one of the SurfaceIntersector functions
        /// </summary>
        /// <returns></returns>
        public List<Mesh> GetMeshes()
        {
            // Shallow copy: adding or removing entries in the returned list leaves _meshes
            // untouched, though the Mesh objects themselves are shared.
            return new List<Mesh>(_meshes);
        }


        public List<PolyWithHoles2> GetIntersectionBoundaries()
        {
            // Returns null rather than an empty list, so callers must check before iterating.
            return null;
        }


        public int GetNumBadOutputTriangles()
        {
            return 0;
        }


        public int GetWarningCode()
        {
            return 0;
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
