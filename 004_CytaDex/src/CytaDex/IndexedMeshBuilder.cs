/*
 * Keeps a native point tree, used as an octree, next to managed lists of indices and vertex
 * coordinates, and exposes both lists directly. DisposeUnmanaged is reached from Dispose(), the
 * finalizer and InternalDispose. It frees only the native tree, so Indices and Vertices stay
 * readable after disposal.
 */
using System;
using System.Collections.Generic;

namespace CytaDex
{
    unsafe public partial class IndexedMeshBuilder : System.IDisposable
    {
        private Point3Tree* _octree;
        private List<int> _indices;
        private List<double> _vertices;
        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        private void DisposeUnmanaged()
        {
            // The root pointer is cast to a node pointer so that its children are destroyed before
            // the root block is freed. Nulling the field afterwards turns later calls into no-ops.
            Point3Tree* octree = _octree;
            if (octree != null)
            {
                Module1.DestroyPoint3TreeChildren((Point3TreeNode*)octree);
                Module1.delete(octree, 56uL);
                _octree = null;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the field's own list, not a copy, so changes a caller makes are seen by the
        /// builder.
        /// </summary>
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
        /// Performs application-defined tasks associated with freeing, releasing, or resetting
        /// unmanaged resources.
        /// </summary>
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

        ~IndexedMeshBuilder()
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
