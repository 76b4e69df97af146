/*
 * Wraps a native polygon buffer that stores 2D points as a flat run of coordinates, two per point.
 * Add and Insert take a Vec2d and pass its X and Y to coordinate overloads, and Count and
 * GetBoundingBox derive the point count by halving the native component count. Dispose or the
 * finalizer frees the native buffer once.
 */
using System;
using System.Runtime.InteropServices;
using CytaDex;
using static Module1;
using static System.GC;
using System.Runtime.ExceptionServices;

namespace SYMENIA.ManagedGeometry
{
    public sealed unsafe partial class Poly2d : IDisposable
    {
        NativePolyData* _data;

        ~Poly2d() { Dispose(false); }

        /// <summary>
        /// Gets the number of elements contained in the 
        /// <see cref="Poly2d"/>
        /// </summary>
        public int Count
        {
            // The native data counts components, two per point, so 10 gives 5 points.
            get { var result = _data->count / 2; KeepAlive(this); return result; }
        }

        public void Add(Vec2d value) => Add(value.X, value.Y);

        public void Insert(int index, Vec2d value) => Insert(index, value.X, value.Y);

        /// <summary>
        /// _data itself is kept, so the polygon remains usable after clearing.
        /// </summary>
        public void Clear()
        {
            NativePolyData_clear(_data, 0);
            KeepAlive(this);
        }

        /// <summary>
        /// Widens the box by each point in order, e.g. 8 native components give 4 points; with no
        /// points the default-constructed box is returned unchanged.
        /// </summary>
        public AABB2d GetBoundingBox()
        {
           var box = new AABB2d();
            for (int i = 0; i < _data->count / 2; i++) 
            {
                box.Combine(get_X(i), get_Y(i));
            }
            KeepAlive(this);
            return box;    
        }

        /// <summary>
        /// This call does not keep the object alive: the caller must keep the Poly2d reachable
        /// while using the pointer and must not use it after Dispose frees the memory.
        /// </summary>
        public NativePolyData* GetInternalData() => _data;

        void CleanupUnManagedResources()
        {
            if (_data != null)
            {
                NativePolyData_finalize(_data);
                delete(_data, 24);
                // Nulling the pointer makes a repeated disposal a no-op.
                _data = null;
            }
            KeepAlive(this);
        }

        [HandleProcessCorruptedStateExceptions]
        protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Both branches run the same cleanup, since the only resource is native memory.
            if (disposing)
            {
                //dispose managed state (managed objects).
                CleanupUnManagedResources();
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
