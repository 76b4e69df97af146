/*
 * Gathers pointers to a native 4x4 and 3x3 matrix, a smoothing factor, a mesh cache and native
 * data into one object. The constructor stores the pointers as given, not the data they point to.
 */
using CytaDex;

namespace SYMENIA.GFX
{
internal class ThreadHelper
{
	private unsafe CytaDex.NativeMatrix4x4* cachingTransform;

	private unsafe CytaDex.NativeMatrix3x3* normalTransform;

	private float smoothingFactor;

	private MeshIntermediateCache meshRef;

	private unsafe nativeData_t* nativeData;

	public unsafe ThreadHelper(CytaDex.NativeMatrix4x4* cachingTransform, CytaDex.NativeMatrix3x3* normalTransform, float smoothingFactor, MeshIntermediateCache meshRef, nativeData_t* nativeData)
		{
			this.cachingTransform = cachingTransform;
			this.normalTransform = normalTransform;
			this.smoothingFactor = smoothingFactor;
			this.meshRef = meshRef;
			this.nativeData = nativeData;
		}
}
}
