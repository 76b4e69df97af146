using System;
using System.Collections.Generic;

namespace CytaDex
{
    /// <summary>
    /// The managed point index behind the KD tree wrappers, in 2 or 3 dimensions, each point
    /// carrying an integer item. The points are held in balanced k-d trees (median splits) of
    /// 1, 2, 4, 8 ... points, like the digits of a binary counter: an insert merges the trees
    /// of equal size into one twice as large (the logarithmic method), so inserting in sorted
    /// order stays fast and no tree degenerates. Queries visit every tree.
    /// </summary>
    internal sealed class KdIndex
    {
        private readonly int _dims;
        private double[] _coords = new double[64];
        private readonly List<int> _items = new List<int>();
        private readonly Dictionary<(double, double, double), int> _positions = new Dictionary<(double, double, double), int>();
        // slot i holds 2^i node numbers in k-d order, or null, with the split axis of each
        private readonly List<int[]> _trees = new List<int[]>();
        private readonly List<byte[]> _axes = new List<byte[]>();
        private int[] _tree;
        private byte[] _axis;

        public KdIndex(int dims)
        {
            _dims = dims;
        }

        public int Count => _items.Count;

        public double Coord(int node, int dim) => _coords[node * _dims + dim];



        public int Item(int node) => _items[node];

        private (double, double, double) Position(double[] p) => (p[0], p[1], _dims > 2 ? p[2] : 0.0);

        /// <summary>
        /// Adds the point and returns its node, or -1 when a point stands at exactly this position
        /// already; then nothing is added.
        /// </summary>
        public int Insert(double[] p, int item)
        {
            var key = Position(p);
            if (_positions.ContainsKey(key))
            {
                return -1;
            }
            int node = _items.Count;
            _positions.Add(key, node);
            if (_coords.Length < (node + 1) * _dims) Array.Resize(ref _coords, _coords.Length * 2);
            for (int d = 0; d < _dims; d++) _coords[node * _dims + d] = p[d];
            _items.Add(item);
            var carry = new List<int> { node };
            int slot = 0;
            while (slot < _trees.Count && _trees[slot] != null)
            {
                carry.AddRange(_trees[slot]);
                _trees[slot] = null;
                _axes[slot] = null;
                slot++;
            }
            if (slot == _trees.Count)
            {
                _trees.Add(null);
                _axes.Add(null);
            }
            _tree = carry.ToArray();
            _axis = new byte[_tree.Length];
            Build(0, _tree.Length);
            _trees[slot] = _tree;
            _axes[slot] = _axis;
            return node;
        }

        /// <summary>
        /// Orders the range as a balanced k-d tree: the median along the axis of widest spread in
        /// the middle, the smaller half before it and the larger after, each ordered likewise.
        /// </summary>
        private void Build(int start, int end)
        {
            while (end - start > 1)
            {
                int axis = 0;
                double widest = -1.0;
                for (int d = 0; d < _dims; d++)
                {
                    double lo = double.MaxValue, hi = double.MinValue;
                    for (int i = start; i < end; i++)
                    {
                        double c = Coord(_tree[i], d);
                        if (c < lo) lo = c;
                        if (c > hi) hi = c;
                    }
                    if (hi - lo > widest)
                    {
                        widest = hi - lo;
                        axis = d;
                    }
                }
                int mid = (start + end) / 2;
                Select(start, end - 1, mid, axis);
                _axis[mid] = (byte)axis;
                Build(start, mid);
                start = mid + 1;
            }
        }

        /// <summary>
        /// Puts the node with the k-th smallest coordinate d at position k of the range, smaller
        /// ones before it and larger ones after (quickselect).
        /// </summary>
        private void Select(int left, int right, int k, int d)
        {
            while (right > left)
            {
                double pivot = Coord(_tree[(left + right) / 2], d);
                int i = left, j = right;
                while (i <= j)
                {
                    while (Coord(_tree[i], d) < pivot) i++;
                    while (Coord(_tree[j], d) > pivot) j--;
                    if (i <= j)
                    {
                        int t = _tree[i]; _tree[i] = _tree[j]; _tree[j] = t;
                        i++;
                        j--;
                    }
                }
                if (k <= j) right = j;
                else if (k >= i) left = i;
                else return;
            }
        }

        private double DistanceSq(int node, double[] p)
        {
            double sum = 0.0;
            for (int d = 0; d < _dims; d++)
            {
                double delta = Coord(node, d) - p[d];
                sum += delta * delta;
            }
            return sum;
        }

        /// <summary>
        /// The node nearest to p, or -1 when the index is empty.
        /// </summary>
        public int Nearest(double[] p)
        {
            List<int> found = KNearest(p, 1);
            return found.Count == 0 ? -1 : found[0];
        }

        /// <summary>
        /// Up to k nodes nearest to p, farthest first.
        /// </summary>
        public List<int> KNearest(double[] p, int k)
        {
            // a bounded list kept sorted farthest first
            var best = new List<KeyValuePair<double, int>>();
            if (k > 0)
            {
                for (int t = 0; t < _trees.Count; t++)
                {
                    if (_trees[t] != null) KNearest(_trees[t], _axes[t], 0, _trees[t].Length, p, k, best);
                }
            }
            var result = new List<int>(best.Count);
            foreach (var pair in best) result.Add(pair.Value);
            return result;
        }

        private static void Offer(int node, double dsq, int k, List<KeyValuePair<double, int>> best)
        {
            if (best.Count < k || dsq < best[0].Key)
            {
                int at = 0;
                while (at < best.Count && best[at].Key > dsq) at++;
                best.Insert(at, new KeyValuePair<double, int>(dsq, node));
                if (best.Count > k) best.RemoveAt(0);
            }
        }

        private void KNearest(int[] tree, byte[] axes, int start, int end, double[] p, int k, List<KeyValuePair<double, int>> best)
        {
            if (end <= start) return;
            int mid = (start + end) / 2;
            int node = tree[mid];
            Offer(node, DistanceSq(node, p), k, best);
            int d = axes[mid];
            double diff = p[d] - Coord(node, d);
            if (diff < 0)
            {
                KNearest(tree, axes, start, mid, p, k, best);
                if (best.Count < k || diff * diff < best[0].Key) KNearest(tree, axes, mid + 1, end, p, k, best);
            }
            else
            {
                KNearest(tree, axes, mid + 1, end, p, k, best);
                if (best.Count < k || diff * diff < best[0].Key) KNearest(tree, axes, start, mid, p, k, best);
            }
        }

        private bool InBox(int node, double[] min, double[] max)
        {
            for (int i = 0; i < _dims; i++)
            {
                double c = Coord(node, i);
                if (c < min[i] || c > max[i]) return false;
            }
            return true;
        }

        /// <summary>
        /// The nodes within the box min..max (bounds included), in no particular order.
        /// </summary>
        public List<int> InBox(double[] min, double[] max)
        {
            var result = new List<int>();
            for (int t = 0; t < _trees.Count; t++)
            {
                if (_trees[t] != null) InBox(_trees[t], _axes[t], 0, _trees[t].Length, min, max, result);
            }
            return result;
        }

        private void InBox(int[] tree, byte[] axes, int start, int end, double[] min, double[] max, List<int> result)
        {
            if (end <= start) return;
            int mid = (start + end) / 2;
            int node = tree[mid];
            if (InBox(node, min, max)) result.Add(node);
            int d = axes[mid];
            double split = Coord(node, d);
            if (min[d] <= split) InBox(tree, axes, start, mid, min, max, result);
            if (max[d] >= split) InBox(tree, axes, mid + 1, end, min, max, result);
        }

        /// <summary>
        /// The nodes within radiusSq (squared distance, bound included) of p; sorted nearest first
        /// when asked.
        /// </summary>
        public List<int> InRadiusSq(double[] p, double radiusSq, bool sorted)
        {
            double r = Math.Sqrt(radiusSq);
            var min = new double[_dims];
            var max = new double[_dims];
            for (int i = 0; i < _dims; i++)
            {
                min[i] = p[i] - r;
                max[i] = p[i] + r;
            }
            var result = InBox(min, max).FindAll(n => DistanceSq(n, p) <= radiusSq);
            if (sorted)
            {
                result.Sort((a, b) => DistanceSq(a, p).CompareTo(DistanceSq(b, p)));
            }
            return result;
        }
    }
}
