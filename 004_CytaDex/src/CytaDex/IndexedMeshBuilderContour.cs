/*
 * Keeps a native point tree, used as an octree, together with managed lists of indices, vertex
 * coordinates and contour values, and exposes all three lists directly. Every disposal path
 * reaches DisposeUnmanaged. It frees only the native tree, so the lists stay readable after
 * disposal.
 */
using System;
using System.Collections.Generic;

namespace CytaDex
{
    public partial class IndexedMeshBuilderContour : System.IDisposable
    {
        unsafe private Point3Tree* _octree;
        private List<int> _indices;
        private List<double> _vertices;
        private List<double> _contourValues;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        private unsafe void DisposeUnmanaged()
        {
            // Destroys the children through a node-pointer cast before freeing the root block,
            // then nulls the field so that repeated calls do nothing.
            Point3Tree* octree = _octree;
            if (octree != null)
            {
                Module1.DestroyPoint3TreeChildren((Point3TreeNode*)octree);
                Module1.delete(octree, 56uL);
                _octree = null;
            }
            // Keeps the object alive until the native frees have returned, so finalization cannot
            // overlap them.
            GC.KeepAlive(this);
        }

        public List<int> Indices
        {
            get
            {
                return _indices;
            }
        }

        public List<double> Vertices
        {
            get
            {
                return _vertices;
            }
        }

        /// <summary>
        /// Returns the same list instance every time, so callers share it with the builder.
        /// </summary>
        public List<double> ContourValues
        {
            get
            {
                return _contourValues;
            }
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

        ~IndexedMeshBuilderContour()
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
            GC.SuppressFinalize(this);
        }
    }
}
