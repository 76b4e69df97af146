using System;
using System.Threading;
using SYMENIA.CalroTec.Geometry;

namespace SYMENIA.GFX
{
    /// <summary>
    /// What the renderer reads from a mesh: bounds, smoothed vertex normals, tangents and the
    /// texture transform. The arrays are held by the IntermediateNativeData block.
    /// </summary>
    public unsafe partial class MeshIntermediateCache
    {
        public MeshIntermediateCache(Mesh mesh)
        {
            Mesh = mesh;
            _rwLock = new ReaderWriterLockSlim(LockRecursionPolicy.SupportsRecursion);
            _native = Module1.Attach((IntermediateNativeData*)Module1.@new(96), new IntermediateData());
        }

        /// <summary>
        /// With cache true the bounds, normals and tangents are worked out at once.
        /// </summary>
        public MeshIntermediateCache(Mesh mesh, bool cache)
            : this(mesh)
        {
            if (cache)
            {
                Cache();
            }
        }

        private IntermediateData Data => (IntermediateData)Module1.Attached(_native);

        /// <summary>
        /// One unit normal per vertex of an indexed mesh (the area-weighted mean of its
        /// triangles' normals), or per corner of a non-indexed one.
        /// </summary>
        public Vec3[] Normals => Data.normals;

        public Vec3[] Tangents => Data.tangents;

        private int Corner(int i) => Mesh.indexed ? Mesh.Inds.I[i] : i;

        public void CalculateNormals()
        {
            var normals = new Vec3[Mesh.Points.P.Length];
            for (int t = 0; t < NumTriangles; t++)
            {
                int a = Corner(t * 3), b = Corner(t * 3 + 1), c = Corner(t * 3 + 2);
                Vec3 pa = Mesh.Points.P[a];
                Vec3 n = (Mesh.Points.P[b] - pa).Cross(Mesh.Points.P[c] - pa);
                normals[a] = normals[a] + n;
                normals[b] = normals[b] + n;
                normals[c] = normals[c] + n;
            }
            for (int i = 0; i < normals.Length; i++)
            {
                double length = normals[i].Length();
                normals[i] = length > 0.0 ? normals[i] / length : new Vec3(0, 0, 1);
            }
            Data.normals = normals;
        }

        /// <summary>
        /// The direction of growing texture u along each vertex's surface, from the texture
        /// transform (plan X with no transform), made normal to the vertex normal.
        /// </summary>
        public void CalculateTangents()
        {
            if (Data.normals == null)
            {
                CalculateNormals();
            }
            double[] t = TextureTransform;
            var u = new Vec3(t[0], t[1], t[2]);
            if (u.Length() == 0.0)
            {
                u = new Vec3(1, 0, 0);
            }
            var tangents = new Vec3[Data.normals.Length];
            for (int i = 0; i < tangents.Length; i++)
            {
                Vec3 n = Data.normals[i];
                Vec3 tangent = u - n * n.Dot(u);
                double length = tangent.Length();
                tangents[i] = length > 0.0 ? tangent / length : n.Cross(new Vec3(0, 1, 0)).Unit();
            }
            Data.tangents = tangents;
        }

        /// <summary>
        /// A row-major 4x4 transform (16 values, fewer are padded with identity) from world
        /// coordinates to texture coordinates u, v (rows 0 and 1).
        /// </summary>
        public void SetTextureTransform(double[] textureTransform)
        {
            if (_textureTransform == null)
            {
                _textureTransform = (NativeTextureTransform*)Module1.@new(128);
            }
            for (int i = 0; i < 16; i++)
            {
                _textureTransform->m[i] = i < textureTransform.Length ? textureTransform[i] : (i % 5 == 0 ? 1.0 : 0.0);
            }
        }

        public double[] TextureTransform
        {
            get
            {
                var result = new double[16];
                for (int i = 0; i < 16; i++)
                {
                    result[i] = _textureTransform != null ? _textureTransform->m[i] : (i % 5 == 0 ? 1.0 : 0.0);
                }
                return result;
            }
        }
    }

    internal sealed class IntermediateData
    {
        internal Vec3[] normals;
        internal Vec3[] tangents;
    }

    /// <summary>
    /// Native block of MeshIntermediateCache: a handle to its IntermediateData.
    /// </summary>
    public struct IntermediateNativeData
    {
        public IntPtr data;
    }

    public unsafe struct NativeTextureTransform
    {
        public fixed double m[16];
    }

    /// <summary>
    /// Native block of MeshCache: the first word points at the vertex positions a renderer
    /// would upload (none are uploaded here: the renderer is not part of this program).
    /// </summary>
    public struct nativeData_t
    {
        public IntPtr positions;
    }
}

internal partial class Module1
{
    static internal unsafe SYMENIA.GFX.nativeData_t* MeshCache_construct(SYMENIA.GFX.nativeData_t* p)
    {
        p->positions = IntPtr.Zero;
        return p;
    }

    static internal unsafe void MeshCache_finalize(SYMENIA.GFX.nativeData_t* p)
    {
        p->positions = IntPtr.Zero;
    }

    static internal unsafe void MeshIntermediateCache_finalize(SYMENIA.GFX.IntermediateNativeData* p) => Detach(p);
}
