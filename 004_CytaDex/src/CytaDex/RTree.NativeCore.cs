/*
 * Stores boxes with integer values and answers box, segment and nearest queries through a bounding
 * hierarchy built on the first query after _nodes is null. _nodes is a flat list with the root at
 * index 0, and _order is a permutation of box indices in which every node covers a contiguous
 * range. Build reorders _order in place, so Query and Nearest read boxes through it, then map box
 * indices back to values.
 */
using System;
using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// The boxes of an RTree and the bounding-box hierarchy over them, rebuilt on the first query
    /// after boxes are added. Query results list box values in the order the boxes were added.
    /// </summary>
    public partial class RTree
    {
        private readonly List<Box> _boxes = new List<Box>();
        private List<Node> _nodes;
        private int[] _order;

        private struct Box
        {
            public Vec3 Min, Max;
            public int Value;

            public Box(Vec3 min, Vec3 max, int value)
            {
                Min = min;
                Max = max;
                Value = value;
            }

            /// <summary>
            /// Touching counts as meeting.
            /// </summary>
            public bool MeetsBox(Vec3 min, Vec3 max)
            {
                // Both min and max are inclusive on each axis, so boxes sharing a face or corner
                // meet.
                return Min.X <= max.X && Max.X >= min.X && Min.Y <= max.Y && Max.Y >= min.Y && Min.Z <= max.Z && Max.Z >= min.Z;
            }

            public bool MeetsSegment(Vec3 p0, Vec3 p1)
            {
                // slab test on the segment's parameter range 0..1
                double t0 = 0.0, t1 = 1.0;
                // The segment is p0 + s(p1 - p0), and each axis narrows the range of s that lies
                // inside the box, starting from 0..1.
                double[] o = { p0.X, p0.Y, p0.Z }, d = { p1.X - p0.X, p1.Y - p0.Y, p1.Z - p0.Z };
                double[] lo = { Min.X, Min.Y, Min.Z }, hi = { Max.X, Max.Y, Max.Z };
                for (int a = 0; a < 3; a++)
                {
                    // A segment parallel to an axis meets the box only if its fixed coordinate is
                    // within that slab, e.g. o=0.5 in 0..1.
                    if (d[a] == 0.0)
                    {
                        if (o[a] < lo[a] || o[a] > hi[a]) return false;
                        continue;
                    }
                    // For example, p0.X=-1, p1.X=1 and slab 0..1 give ta=0.5 and tb=1, so s
                    // narrows to 0.5..1.
                    double ta = (lo[a] - o[a]) / d[a], tb = (hi[a] - o[a]) / d[a];
                    t0 = Math.Max(t0, Math.Min(ta, tb));
                    t1 = Math.Min(t1, Math.Max(ta, tb));
                    if (t0 > t1) return false;
                }
                return true;
            }

            public double DistanceSqTo(Vec3 p)
            {
                // Each axis contributes its gap outside the box, or 0 inside it; for example,
                // p=(3,0.5,0.5) and the unit box give dx=2, so the result is 4.
                double dx = Math.Max(0.0, Math.Max(Min.X - p.X, p.X - Max.X));
                double dy = Math.Max(0.0, Math.Max(Min.Y - p.Y, p.Y - Max.Y));
                double dz = Math.Max(0.0, Math.Max(Min.Z - p.Z, p.Z - Max.Z));
                return dx * dx + dy * dy + dz * dz;
            }
        }

        private struct Node
        {
            public Box Bounds;
            /// <summary>
            /// Start and Count give the node's range in _order; Left and Right are node indices, -1
            /// for a leaf.
            /// </summary>
            public int Start, Count, Left, Right;
        }

        private void Build()
        {
            _order = new int[_boxes.Count];
            for (int i = 0; i < _order.Length; i++) _order[i] = i;
            _nodes = new List<Node>();
            if (_order.Length > 0) Build(0, _order.Length);
        }

        private int Build(int start, int count)
        {
            var min = new Vec3(double.MaxValue, double.MaxValue, double.MaxValue);
            // Starting from the extreme values lets the first box set the bounds.
            var max = new Vec3(double.MinValue, double.MinValue, double.MinValue);
            for (int i = start; i < start + count; i++)
            {
                Box b = _boxes[_order[i]];
                min = new Vec3(Math.Min(min.X, b.Min.X), Math.Min(min.Y, b.Min.Y), Math.Min(min.Z, b.Min.Z));
                max = new Vec3(Math.Max(max.X, b.Max.X), Math.Max(max.Y, b.Max.Y), Math.Max(max.Z, b.Max.Z));
            }
            // The parent is added before its children, so its index is reserved, and its Left and
            // Right fields are set afterwards.
            int index = _nodes.Count;
            _nodes.Add(new Node { Bounds = new Box(min, max, -1), Start = start, Count = count, Left = -1, Right = -1 });
            // Nodes of up to 8 boxes stay leaves.
            if (count > 8)
            {
                // split at the median centre along the longest side
                Vec3 size = max - min;
                // Min + Max is twice the centre, which orders the boxes as the centre would, with
                // no division.
                Func<Box, double> key = size.X >= size.Y && size.X >= size.Z ? (Func<Box, double>)(b => b.Min.X + b.Max.X)
                    : size.Y >= size.Z ? (Func<Box, double>)(b => b.Min.Y + b.Max.Y) : b => b.Min.Z + b.Max.Z;
                Array.Sort(_order, start, count, Comparer<int>.Create((a, b) => key(_boxes[a]).CompareTo(key(_boxes[b]))));
                // The lower half goes left; for example, 9 boxes split into 4 and 5.
                int half = count / 2;
                int left = Build(start, half);
                int right = Build(start + half, count - half);
                // Node is a struct held in a List, so it is copied out, changed and written back.
                Node node = _nodes[index];
                node.Left = left;
                node.Right = right;
                _nodes[index] = node;
            }
            return index;
        }

        private List<int> Query(Func<Box, bool> meets)
        {
            // The lock keeps two first queries from building at once.
            lock (_boxes) if (_nodes == null) Build();
            var hits = new List<int>();
            if (_nodes.Count == 0) return hits;
            var stack = new Stack<int>();
            stack.Push(0);
            while (stack.Count > 0)
            {
                Node node = _nodes[stack.Pop()];
                // A subtree whose bounds miss cannot hold a hit, so it is skipped.
                if (!meets(node.Bounds)) continue;
                if (node.Left < 0)
                {
                    for (int i = node.Start; i < node.Start + node.Count; i++)
                    {
                        if (meets(_boxes[_order[i]])) hits.Add(_order[i]);
                    }
                }
                else
                {
                    stack.Push(node.Left);
                    stack.Push(node.Right);
                }
            }
            // Each box sits in exactly one leaf, so hits have no duplicates, and sorting the box
            // indices returns values in the order the boxes were added.
            hits.Sort();
            return hits.ConvertAll(i => _boxes[i].Value);
        }

        /// <summary>
        /// The values of the numNearest boxes nearest to point (0 inside), nearest first.
        /// </summary>
        private int[] Nearest(Vec3 point, int numNearest)
        {
            lock (_boxes) if (_nodes == null) Build();
            var best = new List<KeyValuePair<double, int>>();
            // An empty tree or numNearest of 0 or less gives an empty array.
            if (_nodes.Count > 0 && numNearest > 0) Nearest(0, point, numNearest, best);
            return best.ConvertAll(p => _boxes[p.Value].Value).ToArray();
        }

        private void Nearest(int n, Vec3 point, int k, List<KeyValuePair<double, int>> best)
        {
            Node node = _nodes[n];
            // Best is full, and this node lies farther than the k-th candidate, so nothing inside
            // it can enter; equal distances are still visited.
            if (best.Count == k && node.Bounds.DistanceSqTo(point) > best[k - 1].Key) return;
            if (node.Left < 0)
            {
                for (int i = node.Start; i < node.Start + node.Count; i++)
                {
                    double d = _boxes[_order[i]].DistanceSqTo(point);
                    if (best.Count == k && d >= best[k - 1].Key) continue;
                    // Best stays sorted by distance, ties by box index; for example, inserting
                    // (2.0, 7) into [(1.0,3), (2.0,9)] puts it before (2.0,9).
                    int at = best.FindIndex(p => p.Key > d || (p.Key == d && p.Value > _order[i]));
                    best.Insert(at < 0 ? best.Count : at, new KeyValuePair<double, int>(d, _order[i]));
                    // The list grows to k+1 at most before the farthest entry is dropped.
                    if (best.Count > k) best.RemoveAt(k);
                }
                return;
            }
            // Searching the nearer child first fills best sooner, so the far child is pruned more
            // often.
            bool leftFirst = _nodes[node.Left].Bounds.DistanceSqTo(point) <= _nodes[node.Right].Bounds.DistanceSqTo(point);
            Nearest(leftFirst ? node.Left : node.Right, point, k, best);
            Nearest(leftFirst ? node.Right : node.Left, point, k, best);
        }
    }
}
