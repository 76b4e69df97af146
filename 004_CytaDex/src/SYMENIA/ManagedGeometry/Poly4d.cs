/*
 * Wraps a native polygon buffer that stores 4D points as a flat run of coordinates, four per
 * point. Add and Insert take a Vec4d and pass its X, Y, Z and W to coordinate overloads, and Count
 * divides the native component count by four. Dispose or the finalizer frees the native buffer
 * once.
 */
using System;
using System.Runtime.InteropServices;
using static Module1;
using static System.GC;
using CytaDex;
using System.Runtime.ExceptionServices;

namespace SYMENIA.ManagedGeometry
{
    public sealed unsafe partial class Poly4d : IDisposable
    {
        NativePolyData* _data;

        //https://docs.microsoft.com/en-us/dotnet/standard/garbage-collection/implementing-dispose
        ~Poly4d(){Dispose(false);}

        /// <summary>
        /// Gets the number of elements contained in the 
        /// <see cref="Poly4d"/>
        /// </summary>
        public int Count
        {
            // The native data counts components, four per point, so 12 gives 3 points.
            get { var result = _data->count / 4; KeepAlive(this); return result; }
        }

        public void Add(Vec4d value) => Add(value.X, value.Y, value.Z, value.W);

        public void Insert(int index, Vec4d value) => Insert(index, value.X, value.Y, value.Z, value.W);

        /// <summary>
        /// _data itself is kept, so the polygon remains usable after clearing.
        /// </summary>
        public void Clear()
        {
            NativePolyData_clear(_data, 0);
            KeepAlive(this);
        }

        /// <summary>
        /// This call does not keep the object alive: the caller must keep the Poly4d reachable
        /// while using the pointer and must not use it after Dispose frees the memory.
        /// </summary>
        public NativePolyData* GetInternalData()=>_data;

        void CleanupUnManagedResources()
        {
            if (_data != null)
            {
                // The native finalizer runs before delete so the buffer's contents are released
                // before its memory is returned.
                NativePolyData_finalize(_data);
                delete(_data);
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
