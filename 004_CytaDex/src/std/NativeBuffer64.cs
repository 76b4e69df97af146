/*
 * Opaque struct padded to 64 bytes by StructLayout; CopyBuffer calls Module1 only for a non-null
 * target, and ReleaseBuffer hands the pointer on as a NativeBufferRef.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

#pragma warning disable 1591

namespace std
{
	[StructLayout(LayoutKind.Sequential, Size = 64)]
	[NativeCppClass]
	internal struct NativeBuffer64
	{
		private long _storage;

		public static unsafe void CopyBuffer(NativeBuffer64* target, NativeBuffer64* source)
		{
			if (target != null)
			{
				Module1.CopyBuffer64(target, source);
			}
		}

		public static unsafe void ReleaseBuffer(NativeBuffer64* buffer)
		{
			Module1.ReleaseBufferRef((NativeBufferRef*)buffer);
		}
	}
}
