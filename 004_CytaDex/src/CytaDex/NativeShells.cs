/*
 * Backs the native-style structs with managed objects. Each construct function in Module1 creates
 * the object that holds the data (a MeshNodeData, or a Vec3 array for FitPlane), passes it to
 * Attach with the struct pointer, and returns Attach's result. Later calls get the object back
 * with Attached and cast it to the expected type, so a pointer must be used with the kind of
 * object it was built with. Finalize and destroy calls end the link with Detach, while
 * DepositionConstantSlope keeps its value in the struct itself.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

// Native blocks of the render-side and unused wrappers (MeshNode, GridNode, DepositionSurface),
// each a handle to the managed object that keeps its data.

namespace CytaDex
{
    /// <summary>
    /// Per-corner contour values and per-triangle fill colours of a mesh node.
    /// </summary>
    internal sealed class MeshNodeData
    {
        /// <summary>
        /// One value per triangle corner, indexed as triangle * 3 + corner, so triangle 2, corner 1
        /// is entry 7.
        /// </summary>
        internal readonly double[] contourValues;
        /// <summary>
        /// Three bytes per triangle, red, green and blue in that order, starting at triangle * 3.
        /// </summary>
        internal readonly byte[] fillColors;
        internal readonly bool outlineSegments;

        internal MeshNodeData(int numTriangles, bool outlineSegments)
        {
            contourValues = new double[numTriangles * 3];
            fillColors = new byte[numTriangles * 3];
            this.outlineSegments = outlineSegments;
        }
    }

    public struct MeshNodeInternalBase
    {
        public IntPtr data;
    }

    public struct IndexedMeshNodeInternal
    {
        public IntPtr data;
    }

    public struct NonIndexedMeshNodeInternal
    {
        public IntPtr data;
    }

    public struct GridNodeInternal
    {
        public IntPtr data;
    }

    /// <summary>
    /// Deposition points and the falloff that shapes the surface around them.
    /// </summary>
    internal sealed class DepositionData
    {
        internal readonly List<Vec2> points = new List<Vec2>();
        internal double slope;
        /// <summary>
        /// Starts as a 0 by 0 array, so the falloff grid reports 0 rows and 0 columns until another
        /// array is assigned.
        /// </summary>
        internal double[,] grid = new double[0, 0];
    }

    public struct DepositionSurfaceBuilder
    {
        public IntPtr data;
    }

    public struct DepositionFalloff
    {
        public double slope;
    }

    public struct DepositionConstantSlope
    {
        public double slope;
    }
}

namespace SYMENIA.NativeAlgorithms
{
    /// <summary>
    /// Native block of FitPlane: a handle to the list of points to fit.
    /// </summary>
    public struct LeastSquaresNative
    {
        public IntPtr points;
    }

    public unsafe partial class FitPlane
    {
        /// <summary>
        /// Looks the array up on each access, so SetPoint indices must lie below the point count
        /// given to ConstructLeastSquares.
        /// </summary>
        private Vec3[] Points => (Vec3[])Module1.Attached(_leastSquares, this);

        public void SetPoint(int index, double x, double y, double z)
        {
            Points[index] = new Vec3(x, y, z);
        }

        /// <summary>
        /// The least-squares plane through the points, fitted as the coordinate of the smallest
        /// extent (chosen in the constructor) against the other two.
        /// </summary>
        public Plane GetPlane()
        {
            int k = _functionIndex;
            int u = (k + 1) % 3, v = (k + 2) % 3;
            // Normal equations for the fit c[k] = b0 c[u] + b1 c[v] + b2: over all points, m sums
            // row times row transposed and b sums row times c[k]. With k = 2, u is 0 and v is 1,
            // so z is fitted against x and y.
            var m = new double[3, 3];
            var b = new double[3];
            foreach (Vec3 p in Points)
            {
                double[] c = { p.X, p.Y, p.Z };
                double[] row = { c[u], c[v], 1.0 };
                for (int i = 0; i < 3; i++)
                {
                    for (int j = 0; j < 3; j++) m[i, j] += row[i] * row[j];
                    b[i] += row[i] * c[k];
                }
            }
            // The lines below read the fitted b0, b1 and b2 from b after this call.
            KrigingEngine.Solve(m, b);
            // c[k] = b0 c[u] + b1 c[v] + b2, so the normal has -b0 at u, -b1 at v and 1 at k.
            var n = new double[3];
            n[u] = -b[0];
            n[v] = -b[1];
            n[k] = 1.0;
            var normal = new Vec3(n[0], n[1], n[2]).Unit();
            // Setting only coordinate k to b2 gives the plane's point where c[u] and c[v] are 0.
            // For z = 2x + 3 that point is (0, 0, 3), with normal (-2, 0, 1) scaled to unit
            // length.
            var point = new Vec3();
            Module1.SetVec3Coordinate(ref point, k, b[2]);
            return new Plane(ref point, ref normal);
        }

        private void DisposeUnmanaged()
        {
            // Detach runs before delete, and clearing the field afterwards makes a second call do
            // nothing.
            if (_leastSquares != null)
            {
                Module1.Detach(_leastSquares);
                Module1.delete(_leastSquares, 56uL);
                _leastSquares = null;
            }
        }
    }
}

internal partial class Module1
{
    static internal unsafe SYMENIA.NativeAlgorithms.LeastSquaresNative* ConstructLeastSquares(SYMENIA.NativeAlgorithms.LeastSquaresNative* p, int numPoints)
    {
        return Attach(p, new Vec3[numPoints]);
    }

    static internal unsafe CytaDex.IndexedMeshNodeInternal* IndexedMeshNodeInternal_construct(CytaDex.IndexedMeshNodeInternal* p, int numTriangles, int numVertices, bool outlineSegments)
    {
        return Attach(p, new CytaDex.MeshNodeData(numTriangles, outlineSegments));
    }

    static internal unsafe CytaDex.NonIndexedMeshNodeInternal* NonIndexedMeshNodeInternal_construct(CytaDex.NonIndexedMeshNodeInternal* p, int numTriangles)
    {
        return Attach(p, new CytaDex.MeshNodeData(numTriangles, false));
    }

    /// <summary>
    /// The ulong triangle index is cast to int before the multiply, and vertexIndex picks the
    /// corner, 0 to 2, within that triangle.
    /// </summary>
    static internal unsafe void MeshNodeInternalBase_SetContourValue(CytaDex.MeshNodeInternalBase* p, ulong triangleIndex, int vertexIndex, double value)
    {
        ((CytaDex.MeshNodeData)Attached(p)).contourValues[(int)triangleIndex * 3 + vertexIndex] = value;
    }

    static internal unsafe void MeshNodeInternalBase_SetStandardFillColor(CytaDex.MeshNodeInternalBase* p, ulong triangleIndex, byte r, byte g, byte b)
    {
        byte[] colors = ((CytaDex.MeshNodeData)Attached(p)).fillColors;
        colors[(int)triangleIndex * 3] = r;
        colors[(int)triangleIndex * 3 + 1] = g;
        colors[(int)triangleIndex * 3 + 2] = b;
    }

    static internal unsafe void MeshNodeInternalBase_finalize(CytaDex.MeshNodeInternalBase* p) => Detach(p);

    static internal unsafe void DestroyGridNodeInternal(CytaDex.GridNodeInternal* p) => Detach(p);

    static internal unsafe void DestroyDepositionSurfaceBuilder(CytaDex.DepositionSurfaceBuilder* p) => Detach(p);

    static internal unsafe CytaDex.DepositionConstantSlope* ConstructDepositionConstantSlope(CytaDex.DepositionConstantSlope* p, double slope)
    {
        // No managed object is attached here; the slope is written straight into the struct and
        // the same pointer is returned.
        p->slope = slope;
        return p;
    }

    /// <summary>
    /// Only the slope field of the falloff is copied into the builder's data.
    /// </summary>
    static internal unsafe void SetFalloff(CytaDex.DepositionSurfaceBuilder* p, CytaDex.DepositionFalloff* falloff)
    {
        ((CytaDex.DepositionData)Attached(p)).slope = falloff->slope;
    }

    static internal unsafe void AddDepositionPoint(CytaDex.DepositionSurfaceBuilder* p, double x, double y)
    {
        ((CytaDex.DepositionData)Attached(p)).points.Add(new Vec2(x, y));
    }

    static internal unsafe int GetFalloffGridRows(CytaDex.DepositionSurfaceBuilder* p) => ((CytaDex.DepositionData)Attached(p)).grid.GetLength(0);

    static internal unsafe int GetFalloffGridColumns(CytaDex.DepositionSurfaceBuilder* p) => ((CytaDex.DepositionData)Attached(p)).grid.GetLength(1);

    static internal unsafe double GetFalloffGridValue(CytaDex.DepositionSurfaceBuilder* p, int row, int column) => ((CytaDex.DepositionData)Attached(p)).grid[row, column];
}
