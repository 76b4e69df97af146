/*
 * Holds a managed mesh together with its cached bounding box, native helper data and a
 * reader-writer lock that callers use to coordinate access. Cache recomputes the bounds and then
 * the normals and tangents, while the two bounds-only methods refresh just the box. Callers
 * bracket access with the Acquire and Release lock methods; explicit disposal takes the write
 * lock, sets Disposed and frees the texture transform and native data, so it waits for current
 * lock holders. Finalization frees the same memory without the lock.
 */
using System.Runtime.InteropServices;
using SYMENIA.ManagedGeometry;
using static System.GC;
using static System.Threading.Thread;
using SYMENIA.CalroTec.Geometry;
using CytaDex;
using static Module1;
using System.Threading;
using System.Runtime.ExceptionServices;
using System;

namespace SYMENIA.GFX
{
    public unsafe partial class MeshIntermediateCache : IDisposable
    {
        AABB3d _bounds;
        NativeTextureTransform* _textureTransform;
        IntermediateNativeData* _native;
        ReaderWriterLockSlim _rwLock;

        public Mesh Mesh;

        /// <summary>
        /// Set while the write lock is held during explicit disposal, so a thread that takes a lock
        /// afterward can check it before touching the freed data.
        /// </summary>
        public bool Disposed;

        public bool IsIndexed => Mesh.indexed;

        public bool IsValid => Mesh.Validate();

        public int NumVertices => Mesh.Points.P.Length;

        public int NumIndices => Mesh.Inds.I.Length;

        /// <summary>
        /// Integer division drops any leftover, e.g. 10 points in a non-indexed mesh give 3
        /// triangles.
        /// </summary>
        public int NumTriangles => Mesh.indexed ? Mesh.Inds.I.Length / 3 : Mesh.Points.P.Length / 3;
        /// <summary>
        /// Built fresh from the six stored extents rather than handing out the cached field.
        /// </summary>
        public AABB3d Bounds => new AABB3d(_bounds.MinX, _bounds.MaxX, _bounds.MinY, _bounds.MaxY, _bounds.MinZ, _bounds.MaxZ);

        //https://docs.microsoft.com/en-us/dotnet/standard/garbage-collection/implementing-dispose
        ~MeshIntermediateCache()
        {
            Dispose(false);
        }

        public void Cache()
        {
            _bounds = Mesh.CalcBounds();
            CalculateNormals();
            CalculateTangents();
        }

        public void CacheBounds() => _bounds = Mesh.CalcBounds();

        public void CalculateBoundingBox() => _bounds = Mesh.CalcBounds();

        public Vec3 Position(int index) => Mesh.Points.P[index];

        /// <summary>
        /// Each Acquire must be paired with its matching Release on the same thread, as
        /// ReaderWriterLockSlim requires.
        /// </summary>
        public void AcquireReadLock() => _rwLock.EnterReadLock();

        public void ReleaseReadLock() => _rwLock.ExitReadLock();

        public void AcquireWriteLock() => _rwLock.EnterWriteLock();

        public void ReleaseWriteLock() => _rwLock.ExitWriteLock();

        void Cleanup()
        {
            // The write lock is granted only when no reader or writer holds the lock, so native
            // memory is not freed while another thread is using it under the lock.
            _rwLock.EnterWriteLock();
            try
            {
                Disposed = true;
                CleanupUnManagedResources();
            }
            finally
            {
                // Released in finally so the lock is not left held if cleanup throws.
                _rwLock.ExitWriteLock();
            }
        }

        void CleanupUnManagedResources()
        {

            if (_textureTransform != null)
            {
                // The texture transform is only deleted, with no native finalizer call, unlike
                // _native below.
                delete(_textureTransform, 128);
                _textureTransform = null;
            }

            if (_native != null)
            {
                var localNative = _native;
                MeshIntermediateCache_finalize(localNative);
                delete(localNative, 96);
                _native = null;
            }

            KeepAlive(this);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Only the explicit path goes through the lock and sets Disposed; the finalizer path
            // frees memory directly.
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
            GC.SuppressFinalize(this);
        }
    }
}
