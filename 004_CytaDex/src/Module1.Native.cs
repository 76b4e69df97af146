using System;
using System.Runtime.InteropServices;
using SYMENIA.ManagedGeometry;

// The native core that the wrapper classes were built on is absent. What the shells still hold
// as raw blocks (render-side data with no caller in this program) lives in unmanaged memory
// allocated here; the algorithms themselves are managed classes.
internal partial class Module1
{
    static internal unsafe void* @new(ulong size)
    {
        IntPtr p = Marshal.AllocHGlobal((IntPtr)(long)size);
        byte* b = (byte*)p;
        for (ulong i = 0; i < size; i++) b[i] = 0;
        return (void*)p;
    }

    static internal unsafe void* @new(int size)
    {
        return @new((ulong)size);
    }

    static internal unsafe void delete(void* p, ulong size)
    {
        delete(p);
    }

    static internal unsafe void delete(void* p, int size)
    {
        delete(p);
    }

    static internal unsafe void delete(void* p)
    {
        if (p != null)
        {
            Marshal.FreeHGlobal((IntPtr)p);
        }
    }

    /// <summary>
    /// A native block whose first word holds a handle to the managed object doing its work.
    /// </summary>
    static internal unsafe T* Attach<T>(T* p, object managed) where T : unmanaged
    {
        if (p != null)
        {
            *(IntPtr*)p = GCHandle.ToIntPtr(GCHandle.Alloc(managed));
        }
        return p;
    }

    static internal unsafe object Attached(void* p)
    {
        if (p == null || *(IntPtr*)p == IntPtr.Zero)
        {
            return null;
        }
        return GCHandle.FromIntPtr(*(IntPtr*)p).Target;
    }

    /// <summary>
    /// Attached(p), keeping owner (whose finalizer frees p) alive until the object is in hand.
    /// </summary>
    static internal unsafe object Attached(void* p, object owner)
    {
        object managed = Attached(p);
        GC.KeepAlive(owner);
        return managed;
    }

    static internal unsafe void Detach(void* p)
    {
        if (p != null && *(IntPtr*)p != IntPtr.Zero)
        {
            GCHandle.FromIntPtr(*(IntPtr*)p).Free();
            *(IntPtr*)p = IntPtr.Zero;
        }
    }

    static internal unsafe void SetValues(CytaDex.NativeVec4d* v, double x, double y, double z, double w)
    {
        v->x = x;
        v->y = y;
        v->z = z;
        v->w = w;
    }

    static internal unsafe void SetMinMax(CytaDex.NativeBox2d* b, double minX, double maxX, double minY, double maxY)
    {
        b->minX = minX;
        b->maxX = maxX;
        b->minY = minY;
        b->maxY = maxY;
    }

    static internal unsafe void SetMinMax(CytaDex.NativeBox4d* b, double minX, double maxX, double minY, double maxY, double minZ, double maxZ, double minW, double maxW)
    {
        b->minX = minX;
        b->maxX = maxX;
        b->minY = minY;
        b->maxY = maxY;
        b->minZ = minZ;
        b->maxZ = maxZ;
        b->minW = minW;
        b->maxW = maxW;
    }

    static internal unsafe void DestroyIndexData(IndexData* d)
    {
        delete(d->data);
        d->data = null;
        d->count = 0;
    }

    /// <summary>
    /// Sets the component count to count, keeping the storage.
    /// </summary>
    static internal unsafe void NativePolyData_clear(CytaDex.NativePolyData* d, int count)
    {
        d->count = count;
    }

    static internal unsafe void NativePolyData_finalize(CytaDex.NativePolyData* d)
    {
        delete(d->data);
        d->data = null;
        d->count = 0;
        d->capacity = 0;
    }

    /// <summary>
    /// Appends the values at component index at, growing the storage by doubling.
    /// </summary>
    static internal unsafe void NativePolyData_insert(CytaDex.NativePolyData* d, int at, params double[] values)
    {
        if (d->count + values.Length > d->capacity)
        {
            int capacity = Math.Max(16, Math.Max(d->capacity * 2, d->count + values.Length));
            double* data = (double*)@new((ulong)capacity * 8);
            for (int i = 0; i < d->count; i++) data[i] = d->data[i];
            delete(d->data);
            d->data = data;
            d->capacity = capacity;
        }
        for (int i = d->count - 1; i >= at; i--) d->data[i + values.Length] = d->data[i];
        for (int i = 0; i < values.Length; i++) d->data[at + i] = values[i];
        d->count += values.Length;
    }

    static internal unsafe void CopyBlock64(std.NativeBlock64* target, std.NativeBlock64* source)
    {
        *target = *source;
    }

    static internal unsafe void ReleaseBlockRef(std.NativeBlockRef* block)
    {
    }

    static internal unsafe void CopyBuffer64(std.NativeBuffer64* target, std.NativeBuffer64* source)
    {
        *target = *source;
    }

    static internal unsafe void ReleaseBufferRef(std.NativeBufferRef* buffer)
    {
    }
}

namespace CytaDex
{
    public struct NativeVec4d
    {
        public double x, y, z, w;
    }

    public struct NativeBox2d
    {
        public double minX, maxX, minY, maxY;
    }

    public struct NativeBox4d
    {
        public double minX, maxX, minY, maxY, minZ, maxZ, minW, maxW;
    }

    /// <summary>
    /// A flat list of doubles: count components, several per point.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    public unsafe struct NativePolyData
    {
        public int count;
        public int capacity;
        public double* data;
    }

    /// <summary>
    /// A caching transform: a row-major 4x4 matrix.
    /// </summary>
    public unsafe struct NativeMatrix4x4
    {
        public fixed double m[16];
    }

    /// <summary>
    /// A normal transform: a row-major 3x3 matrix.
    /// </summary>
    public unsafe struct NativeMatrix3x3
    {
        public fixed double m[9];
    }
}

namespace SYMENIA.ManagedGeometry
{
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    public unsafe struct IndexData
    {
        public int* data;
        public int count;
    }
}

namespace std
{
    public struct NativeBlockRef
    {
    }

    public struct NativeBufferRef
    {
    }
}
