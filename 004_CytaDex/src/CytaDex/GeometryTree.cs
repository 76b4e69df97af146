/*
 * Binds the lifetime of a spatial tree and of a list of segment-intersection results to
 * IDisposable, and defines a result record holding an id, a double and a Vec3. Public Dispose()
 * runs Dispose(true) and then suppresses finalization. The true branch goes to ReleaseNative. The
 * false branch goes through Destroy back into Dispose(), so both branches end in the same release
 * path.
 */
using System;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public partial class GeometryTree : IDisposable
    {
        private SpatialElements _nativeTree;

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
                // This re-enters Dispose(), which passes true and also suppresses finalization.
                Destroy();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public partial class SegmentIntersections : IDisposable
        {
            /// <summary>
            /// ReleaseNative sets this to null, so any read after Dispose gets null rather than an
            /// empty list.
            /// </summary>
            public System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<double, Vec2>> resultContainer = new System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<double, Vec2>>();

            private void ReleaseNative()
            {
                resultContainer = null;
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
            public double t;
            public Vec3 hit;
        }
    }
}
