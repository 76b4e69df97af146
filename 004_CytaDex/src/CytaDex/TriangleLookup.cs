/*
 * Buckets items, each a flat list of corner coordinates with a value array and an id, on a uniform
 * grid whose axis count is set by the constructor. Add only stores the item and marks the grid
 * stale. The first Near after that rebuilds the grid from the items' bounding boxes, then returns
 * the indexes held in the cells its query box meets. Barycentric2 and SegmentDistance2 are static
 * plan-geometry helpers that need no grid.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// Triangles (or tetrahedra) bucketed on a uniform grid over their boxes in plan (or space),
    /// built on the first query after additions. Each carries a value per corner and an id.
    /// </summary>
    internal sealed class CellLookup
    {
        private readonly int _dims;
        /// <summary>
        /// The corner count is the array length divided by _dims: six numbers for a triangle and
        /// twelve for a tetrahedron.
        /// </summary>
        private readonly List<double[]> _corners = new List<double[]>(); // corners * dims coordinates
        /// <summary>
        /// Entries may be null; they are returned as they were stored.
        /// </summary>
        private readonly List<double[]> _values = new List<double[]>();
        private readonly List<int> _ids = new List<int>();
        /// <summary>
        /// Null marks the grid as stale.
        /// </summary>
        private Dictionary<long, List<int>> _grid;
        private double[] _min, _cell;
        private int _cellsPerAxis;

        public CellLookup(int dims)
        {
            _dims = dims;
        }

        public int Count => _ids.Count;

        /// <summary>
        /// item is the position in insertion order, not the id passed to Add.
        /// </summary>
        public double[] Corners(int item) => _corners[item];

        public double[] Values(int item) => _values[item];

        public int Id(int item) => _ids[item];

        public void Add(double[] corners, double[] values, int id)
        {
            _corners.Add(corners);
            _values.Add(values);
            _ids.Add(id);
            _grid = null;
        }

        private void Build()
        {
            _min = new double[_dims];
            var max = new double[_dims];
            for (int d = 0; d < _dims; d++)
            {
                _min[d] = double.MaxValue;
                max[d] = double.MinValue;
            }
            foreach (double[] c in _corners)
            {
                for (int k = 0; k < c.Length; k++)
                {
                    _min[k % _dims] = Math.Min(_min[k % _dims], c[k]);
                    max[k % _dims] = Math.Max(max[k % _dims], c[k]);
                }
            }
            // The number of cells per axis is about count^(1/dims), clamped to between 1 and 512.
            // For example, 100 triangles in plan give 10 by 10 cells.
            _cellsPerAxis = Math.Max(1, Math.Min(512, (int)Math.Pow(Math.Max(1, _corners.Count), 1.0 / _dims)));
            _cell = new double[_dims];
            for (int d = 0; d < _dims; d++)
            {
                // The floor of 1e-12 keeps the later division defined when every corner shares a
                // coordinate on an axis.
                _cell[d] = Math.Max((max[d] - _min[d]) / _cellsPerAxis, 1e-12);
            }
            _grid = new Dictionary<long, List<int>>();
            for (int item = 0; item < _corners.Count; item++)
            {
                double[] c = _corners[item];
                var lo = new double[_dims];
                var hi = new double[_dims];
                for (int d = 0; d < _dims; d++)
                {
                    lo[d] = double.MaxValue;
                    hi[d] = double.MinValue;
                }
                for (int k = 0; k < c.Length; k++)
                {
                    lo[k % _dims] = Math.Min(lo[k % _dims], c[k]);
                    hi[k % _dims] = Math.Max(hi[k % _dims], c[k]);
                }
                // An item goes into every cell its box overlaps, so the same item can appear in
                // several lists.
                foreach (long key in Keys(lo, hi))
                {
                    if (!_grid.TryGetValue(key, out List<int> list)) _grid[key] = list = new List<int>();
                    list.Add(item);
                }
            }
        }

        private int Cell(double v, int d)
        {
            // Values outside the grid clamp to the border cells.
            return Math.Max(0, Math.Min(_cellsPerAxis - 1, (int)Math.Floor((v - _min[d]) / _cell[d])));
        }

        private IEnumerable<long> Keys(double[] lo, double[] hi)
        {
            int x0 = Cell(lo[0], 0), x1 = Cell(hi[0], 0);
            int y0 = Cell(lo[1], 1), y1 = Cell(hi[1], 1);
            int z0 = _dims > 2 ? Cell(lo[2], 2) : 0, z1 = _dims > 2 ? Cell(hi[2], 2) : 0;
            for (int x = x0; x <= x1; x++)
                for (int y = y0; y <= y1; y++)
                    for (int z = z0; z <= z1; z++)
                        yield return ((long)z * 1024 + y) * 1024 + x;
        }

        /// <summary>
        /// The items whose grid cells meet the box p +- reach.
        /// </summary>
        public HashSet<int> Near(double[] p, double reach)
        {
            var found = new HashSet<int>();
            if (_corners.Count == 0) return found;
            // The lock makes the lazy build run once under concurrent queries; Add does not take
            // this lock.
            lock (_corners) if (_grid == null) Build();
            var lo = new double[_dims];
            var hi = new double[_dims];
            for (int d = 0; d < _dims; d++)
            {
                lo[d] = p[d] - reach;
                hi[d] = p[d] + reach;
                // a box wholly outside the grid meets no cell
                if (hi[d] < _min[d] || lo[d] > _min[d] + _cell[d] * _cellsPerAxis) return found;
            }
            // With a reach of 0, only the cell holding p is read.
            foreach (long key in Keys(lo, hi))
            {
                if (_grid.TryGetValue(key, out List<int> list)) found.UnionWith(list);
            }
            return found;
        }

        /// <summary>
        /// Barycentric weights of (x, y) in triangle a, b, c (plan coordinates).
        /// </summary>
        public static bool Barycentric2(double[] t, double x, double y, out double w0, out double w1, out double w2)
        {
            // t holds x0, y0, x1, y1, x2, y2. det is twice the signed area, and when it is zero
            // the corners are collinear, so the method returns false with all weights at zero.
            double det = (t[2] - t[0]) * (t[5] - t[1]) - (t[4] - t[0]) * (t[3] - t[1]);
            w0 = w1 = w2 = 0.0;
            if (det == 0.0) return false;
            // For corners (0,0), (1,0), (0,1) and the point (0.25, 0.5): det = 1, w1 = 0.25, w2 =
            // 0.5, and w0 = 0.25.
            w1 = ((x - t[0]) * (t[5] - t[1]) - (t[4] - t[0]) * (y - t[1])) / det;
            w2 = ((t[2] - t[0]) * (y - t[1]) - (x - t[0]) * (t[3] - t[1])) / det;
            w0 = 1.0 - w1 - w2;
            return true;
        }

        /// <summary>
        /// The point of segment a-b nearest to p, in plan.
        /// </summary>
        public static double SegmentDistance2(double ax, double ay, double bx, double by, double px, double py, out double f)
        {
            double dx = bx - ax, dy = by - ay;
            double len = dx * dx + dy * dy;
            // f is the projection parameter clamped to [0, 1]. A zero-length segment gives f = 0,
            // so the distance is measured to a.
            f = len == 0.0 ? 0.0 : Math.Max(0.0, Math.Min(1.0, ((px - ax) * dx + (py - ay) * dy) / len));
            double qx = ax + f * dx - px, qy = ay + f * dy - py;
            return Math.Sqrt(qx * qx + qy * qy);
        }
    }
}
