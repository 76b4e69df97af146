/*
 * Owns a native grid node through a raw pointer and frees it on Dispose; RecalculateValid only
 * reports a stored flag.
 */
using System;

namespace CytaDex
{
    public class GridNode : IDisposable
    {
        private unsafe GridNodeInternal* _gridNodeInternal;
        private bool _recalculateValid;

        private unsafe void ReleaseNative()
        {
            GridNodeInternal* gridNode = _gridNodeInternal;
            // The null check and the reset below make a second release do nothing instead of
            // destroying the same node twice.
            if (gridNode != null)
            {
                Module1.DestroyGridNodeInternal(gridNode);
                Module1.delete(gridNode, 264);
                _gridNodeInternal = null;
            }
            GC.KeepAlive(this);
        }

        public bool RecalculateValid
            => _recalculateValid;

        /// <summary>
        /// Only the managed branch releases anything; with false the native node is left in place.
        /// </summary>
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool managed)
        {
            if (managed)
            {
                ReleaseNative();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
