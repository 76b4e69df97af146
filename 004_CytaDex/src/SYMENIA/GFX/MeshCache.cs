/*
 * Pairs a native data block with a managed intermediate mesh and computes per-vertex texture
 * coordinates from that mesh. The constructor stores the mesh reference and display flags and
 * allocates and constructs the native block, whose positions field PositionsNativePtr exposes.
 * GetTextureCoords walks every triangle of the referenced mesh, resolving vertices through the
 * index array when the mesh is indexed, and applies a 2D affine transform to each point's X and Y.
 * Disposal or finalization frees the native block once.
 */
using System.Runtime.InteropServices;
using CytaDex;
using static System.GC;
using static Module1;
using SYMENIA.CalroTec.Geometry;
using System.Runtime.ExceptionServices;
using System;

namespace SYMENIA.GFX
{
    public unsafe class MeshCache : IDisposable
    {
        MeshIntermediateCache _meshRef;
        /// <summary>
        /// Null if allocation returned null or after cleanup; PositionsNativePtr dereferences it,
        /// so it must not be read after Dispose.
        /// </summary>
        nativeData_t* _native;
        bool _meshOutlineOnly;
        public IntPtr PositionsNativePtr
        {
            // KeepAlive stops the finalizer from freeing _native before the read completes.
            get { var result = _native->positions; KeepAlive(this); return result; }
        }

        public bool WireframeEnabled;

        public MeshCache(MeshIntermediateCache meshRef, [MarshalAs(UnmanagedType.U1)] bool wireframeEnabled, [MarshalAs(UnmanagedType.U1)] bool outlineOnly)
        {
            _meshRef = meshRef;
            _meshOutlineOnly = outlineOnly;
            WireframeEnabled = wireframeEnabled;
            var allocated = (nativeData_t*)@new(264);
            // A null allocation leaves the pointer null instead of throwing.
            _native = allocated != null ? MeshCache_construct(allocated) : null;
            KeepAlive(this);
        }

        //https://docs.microsoft.com/en-us/dotnet/standard/garbage-collection/implementing-dispose
        ~MeshCache()
        {
            Dispose(false);
        }

        /// <summary>
        /// Returns six floats per triangle, two per corner, in triangle order; textureTransform
        /// needs at least eight elements, and elements 2 and 6 are never read.
        /// </summary>
        public float[] GetTextureCoords(double[] textureTransform)
        {
            double u1 = textureTransform[0];
            double v1 = textureTransform[1];
            double w1 = textureTransform[5];
            double u2 = textureTransform[3];
            double v2 = textureTransform[7];
            double w2 = textureTransform[4];
            // Sized from NumTriangles, e.g. an indexed mesh with 9 indices gives 3 triangles and
            // 18 floats.
            var textureSlots = new float[_meshRef.NumTriangles * 3 * 2];
            int iter = 0;
            // Counts corners across all triangles: for an indexed mesh it is the position in the
            // index array, otherwise it is the point index itself, since a non-indexed mesh stores
            // three consecutive points per triangle.
            int indexOrlinearIncrementalIndex = 0;
            for (int triangleCounter = 0; triangleCounter < _meshRef.NumTriangles; triangleCounter++)
            {
                var mesh = _meshRef.Mesh;
                var points = mesh.Points.P;

                for (int vertexcount = 0; vertexcount < 3; vertexcount++, indexOrlinearIncrementalIndex++)
                {
                    if (mesh.indexed)
                    {
                        iter = mesh.Inds.I[indexOrlinearIncrementalIndex];
                    }
                    else
                    {
                        iter = indexOrlinearIncrementalIndex;
                    }
                    var u = points[iter].X;
                    var v = points[iter].Y;
                    // The first coordinate is u*t[0] + v*t[1] + t[3] and the second u*t[4] +
                    // v*t[5] + t[7]; for point (2, 3) with t[0]=1, t[1]=0, t[3]=0.5, t[4]=0,
                    // t[5]=1, t[7]=0.25 this gives (2.5, 3.25).
                    textureSlots[(triangleCounter * 6) + (vertexcount * 2)] = (float)((v * v1) + (u * u1) + u2);
                    textureSlots[(triangleCounter * 6) + (vertexcount * 2) + 1] = (float)((v * w1) + (u * w2) + v2);
                }
            }
            return textureSlots;
        }

        void Cleanup()
        {
            CleanupUnManagedResources();
        }

        void CleanupUnManagedResources()
        {
            if (_native != null)
            {
                var localNative = _native;
                MeshCache_finalize(localNative);
                delete(localNative, 264);
                // Nulling the pointer makes a second disposal skip the release.
                _native = null;
            }
            KeepAlive(this);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Both branches free only the native block; the referenced intermediate mesh is not
            // disposed here.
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
