/*
 * Opaque struct padded to 64 bytes by StructLayout; CopyFrom calls Module1 only for a non-null
 * target, and Release hands the pointer on as a NativeBlockRef.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

#pragma warning disable 1591

namespace std
{
	[StructLayout(LayoutKind.Sequential, Size = 64)]
	[NativeCppClass]
	internal struct NativeBlock64
	{
		private long _storage;

		public static unsafe void CopyFrom(NativeBlock64* target, NativeBlock64* source)
		{
			if (target != null)
			{
				Module1.CopyBlock64(target, source);
			}
		}

		public static unsafe void Release(NativeBlock64* block)
		{
			Module1.ReleaseBlockRef((NativeBlockRef*)block);
		}
	}
}
