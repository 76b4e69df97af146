using System;
using System.Collections.Generic;

namespace CytaDex
{
    /// <summary>
    /// Builds an indexed mesh from triangle corners given in order: a corner within tolerance of
    /// a vertex already added reuses that vertex.
    /// </summary>
    public unsafe partial class IndexedMeshBuilder
    {
        /// <summary>
        /// The bounds are those of the corners to come; the point index does not need them.
        /// </summary>
        public IndexedMeshBuilder(int numTriangles, double minX, double maxX, double minY, double maxY, double minZ, double maxZ)
        {
            _indices = new List<int>(numTriangles * 3);
            _vertices = new List<double>(numTriangles * 3);
            _octree = Module1.Attach((Point3Tree*)Module1.@new(56uL), new KdIndex(3));
        }

        /// <summary>
        /// Adds a corner and returns the index of its vertex.
        /// </summary>
        public int AddVertex(double x, double y, double z, double tolerance)
        {
            int index = Point3Tree.Weld(_octree, _vertices, x, y, z, tolerance, out bool added);
            _indices.Add(index);
            return index;
        }
    }

    /// <summary>
    /// IndexedMeshBuilder with a contour value per vertex, the value of the first corner that made
    /// it.
    /// </summary>
    public partial class IndexedMeshBuilderContour
    {
        public unsafe IndexedMeshBuilderContour(int numTriangles, double minX, double maxX, double minY, double maxY, double minZ, double maxZ)
        {
            _indices = new List<int>(numTriangles * 3);
            _vertices = new List<double>(numTriangles * 3);
            _contourValues = new List<double>(numTriangles);
            _octree = Module1.Attach((Point3Tree*)Module1.@new(56uL), new KdIndex(3));
        }

        public unsafe int AddVertex(double x, double y, double z, double value, double tolerance)
        {
            int index = Point3Tree.Weld(_octree, _vertices, x, y, z, tolerance, out bool added);
            if (added)
            {
                _contourValues.Add(value);
            }
            _indices.Add(index);
            return index;
        }
    }

    /// <summary>
    /// Native block of the mesh builders and PointTree: a handle to its point index.
    /// </summary>
    public struct Point3Tree
    {
        public IntPtr index;

        /// <summary>
        /// The index of the vertex within tolerance of (x, y, z), or of a new vertex appended to
        /// the flat x, y, z list.
        /// </summary>
        internal static unsafe int Weld(Point3Tree* tree, List<double> vertices, double x, double y, double z, double tolerance, out bool added)
        {
            var index = (KdIndex)Module1.Attached(tree);
            var p = new[] { x, y, z };
            int nearest = index.Nearest(p);
            if (nearest >= 0)
            {
                double dx = index.Coord(nearest, 0) - x, dy = index.Coord(nearest, 1) - y, dz = index.Coord(nearest, 2) - z;
                if (dx * dx + dy * dy + dz * dz <= tolerance * tolerance)
                {
                    added = false;
                    return index.Item(nearest);
                }
            }
            int newIndex = vertices.Count / 3;
            index.Insert(p, newIndex);
            vertices.Add(x);
            vertices.Add(y);
            vertices.Add(z);
            added = true;
            return newIndex;
        }
    }

    public struct Point3TreeNode
    {
        public IntPtr index;
    }
}

internal partial class Module1
{
    static internal unsafe void DestroyPoint3TreeChildren(CytaDex.Point3TreeNode* node) => Detach(node);
}
