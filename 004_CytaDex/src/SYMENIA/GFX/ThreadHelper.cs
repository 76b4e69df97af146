using CytaDex;

namespace SYMENIA.GFX
{
internal class ThreadHelper
{
	private unsafe CytaDex.ba* cachingTransform;

	private unsafe CytaDex.br* normalTransform;

	/// <summary>
	/// Passed through unchanged to the mesh job.
	/// </summary>
	private float smoothingFactor;

	private MeshIntermediateCache meshRef;

	private unsafe nativeData_t* nativeData;

	/// <summary>
	/// Stores raw native pointers unowned; the caller must keep them valid while the job runs.
	/// </summary>
	public unsafe ThreadHelper(CytaDex.ba* cachingTransform, CytaDex.br* normalTransform, float smoothingFactor, MeshIntermediateCache meshRef, nativeData_t* nativeData)
		{
			this.cachingTransform = cachingTransform;
			this.normalTransform = normalTransform;
			this.smoothingFactor = smoothingFactor;
			this.meshRef = meshRef;
			this.nativeData = nativeData;
		}
}
}
