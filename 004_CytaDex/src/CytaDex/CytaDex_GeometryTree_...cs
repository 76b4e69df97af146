using System;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public partial class GeometryTree : IDisposable
    {
        private unsafe LookupTreeBase* _nativeTree;
        private unsafe GTreeGroup* _nativeGroup;

        private void Destroy()
        {
            Dispose();
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
        {
            // The managed path frees native state directly. The other path goes through Destroy,
            // which calls the public Dispose.
            if (managed)
            {
                ReleaseNative();
            }
            else
            {
                Destroy();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Owns one native intersection result container and frees it on dispose.
        /// </summary>
        public class SegmentIntersections : IDisposable
        {
            /// <summary>
            /// Set to null after release, so readers must check for null before use.
            /// </summary>
            public unsafe IntersectionResults* resultContainer;

            private unsafe void ReleaseNative()
            {
                IntersectionResults* ptr = resultContainer;
                if (ptr != null)
                {
                    IntersectionResults* o = ptr;
                    // Torn down through its base type before the storage is freed.
                    Module1.DestroyIntersectionResultsBase((IntersectionResultsBase*)o);
                    Module1.delete(o, 16);
                    resultContainer = null;
                }
                GC.KeepAlive(this);
            }

            private void Destroy()
            {
                Dispose();
            }

            [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
            protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
            {
                if (managed)
                {
                    ReleaseNative();
                }
                else
                {
                    // Destroy calls the public Dispose, which takes the managed branch, so both
                    // paths end in ReleaseNative.
                    Destroy();
                }
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }
        }

        public struct ManagedResult
        {
            public ulong id;
            public double RayParameter;
            public Vec3 hit;
        }
    }
}
