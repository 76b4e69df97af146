/*
 * Owns one natively allocated mesh node, built either in an indexed form (triangle count, vertex
 * count and outline flag) or a non-indexed form (triangle count only), and held through a pointer
 * to their shared base type. Per-triangle contour values and fill colors are written straight into
 * that native object. The allocation size is recorded at construction so that cleanup frees the
 * block with the size that matches whichever form was built. Dispose or the finalizer frees the
 * native object once, after which the pointer is null.
 */
using System.Runtime.InteropServices;
using CytaDex;
using static Module1;
using static System.GC;
using System;
using System.Runtime.ExceptionServices;

namespace CytaDex
{
    public unsafe class MeshNode : IDisposable
    {
        /// <summary>
        /// Set to null after cleanup, which is what turns a repeated cleanup into a no-op.
        /// </summary>
        MeshNodeInternalBase* _meshNodeInternal;
        int _allocatedSize;

        public MeshNode(int numTriangles, int numVertices, [MarshalAs(UnmanagedType.U1)] bool outlineSegments)
        {
            var allocated = (IndexedMeshNodeInternal*)@new(264);
            // Stays false if the native constructor throws, so the finally block frees the raw
            // block before the exception propagates instead of leaking it.
            bool constructed = false;
            IndexedMeshNodeInternal* created;
            try
            {
                // A null allocation yields a null node pointer rather than an exception.
                created = allocated != null ? IndexedMeshNodeInternal_construct(allocated, numTriangles, numVertices, outlineSegments) : null;
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete(allocated, 264);
                }
            }
            _meshNodeInternal = (MeshNodeInternalBase*)created;
            _allocatedSize = 264;
            // Keeps this instance reachable until construction ends, so its finalizer cannot run
            // before the pointer is stored.
            KeepAlive(this);
        }
        public MeshNode(int numTriangles)
        {
            var allocated = (NonIndexedMeshNodeInternal*)@new(216);
            bool constructed = false;
            NonIndexedMeshNodeInternal* created;
            try
            {
                created = allocated != null ? NonIndexedMeshNodeInternal_construct(allocated, numTriangles) : null;
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    delete(allocated, 216);
                }
            }
            // The non-indexed node is stored through the same base pointer, so the setters and
            // cleanup work on either form.
            _meshNodeInternal = (MeshNodeInternalBase*)created;
            _allocatedSize = 216;
            KeepAlive(this);
        }

        //https://docs.microsoft.com/en-us/dotnet/standard/garbage-collection/implementing-dispose
        ~MeshNode()
        {
            Dispose(false);
        }

        public void SetContourValue(int triangleIndex, int vertexIndex, double value)
        {
            // The index is cast to ulong without a range check here, so a negative index wraps,
            // e.g. -1 becomes 18446744073709551615.
            MeshNodeInternalBase_SetContourValue(_meshNodeInternal, (ulong)triangleIndex, vertexIndex, value);
            KeepAlive(this);
        }

        public void SetStandardFillColor(int triangleIndex, byte r, byte g, byte b)
        {
            MeshNodeInternalBase_SetStandardFillColor(_meshNodeInternal, (ulong)triangleIndex, r, g, b);
            KeepAlive(this);
        }

        void Cleanup()
        {
            CleanupUnManagedResources();
        }

        void CleanupUnManagedResources()
        {
            if (_meshNodeInternal != null)
            {
                var localInternal = _meshNodeInternal;
                // The native finalizer runs before delete so the object's own resources are
                // released before its memory is returned.
                MeshNodeInternalBase_finalize(localInternal);
                delete(localInternal, _allocatedSize);
                _meshNodeInternal = null;
            }

            KeepAlive(this);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Both branches reach CleanupUnManagedResources, so explicit disposal and finalization
            // release the same native memory.
            if (disposing)
            {
                //dispose managed state (managed objects).
                Cleanup();
            }
            else
            {
                //dispose unmanaged state (unmanaged objects)
                CleanupUnManagedResources();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Suppressing the finalizer after explicit disposal keeps the cleanup from running a
            // second time.
            GC.SuppressFinalize(this);
        }
    }
}
