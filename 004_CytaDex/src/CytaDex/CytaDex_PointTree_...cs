using System;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    public class PointTree : IDisposable
    {
        private unsafe Point3Tree* _nativeTree;

        /// <summary>
        /// Destroy and ReleaseNative do the same work, so either Dispose branch frees the tree once
        /// and leaves the field null.
        /// </summary>
        private unsafe void Destroy()
        {
            Point3Tree* ptr = _nativeTree;
            if (ptr != null)
            {
                Point3Tree* o = ptr;
                // The tree is torn down as its node type, then its storage is freed. The field is
                // cleared so repeated calls do nothing.
                Module1.DestroyPoint3TreeNode((Point3TreeNode*)o);
                Module1.delete(o, 56);
                _nativeTree = null;
            }
            GC.KeepAlive(this);
        }

        private unsafe void ReleaseNative()
        {
            Point3Tree* ptr = _nativeTree;
            if (ptr != null)
            {
                Point3Tree* o = ptr;
                Module1.DestroyPoint3TreeNode((Point3TreeNode*)o);
                Module1.delete(o, 56);
                _nativeTree = null;
            }
            GC.KeepAlive(this);
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
        {
            if (managed)
            {
                Destroy();
            }
            else
            {
                ReleaseNative();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public struct ManagedResult
        {
            public ulong id;
            public double RayParameter;
            public Vec3 hit;
        }
    }
}
