using System.Collections.Generic;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    /// <summary>
    /// A static index over the points of a Points2, built once; queries give point indices.
    /// </summary>
    public partial class KdTree2
    {
        public KdTree2(Points2 points)
        {
            kdPoints = points;
            kdTree = new KdIndex(2);
            for (int i = 0; i < points.P.Length; i++)
            {
                double[] p = new[] { points.P[i].X, points.P[i].Y };
                if (kdTree.Insert(p, i) < 0)
                {
                    int first = kdTree.Item(kdTree.Nearest(p));
                    if (!repeats.TryGetValue(first, out List<int> list)) repeats[first] = list = new List<int>();
                    list.Add(i);
                }
            }
        }

        // The index keeps one node per position; the other points at that position by its index.
        private readonly Dictionary<int, List<int>> repeats = new Dictionary<int, List<int>>();

        private void AddWithRepeats(List<int> found, int first)
        {
            found.Add(first);
            if (repeats.TryGetValue(first, out List<int> list)) found.AddRange(list);
        }

        /// <summary>
        /// Indices of the points within radius of center (bound included), nearest first when
        /// sorted. Points repeated at one position are all found.
        /// </summary>
        public int[] RadiusSearch(Vec2 center, double radius, bool sorted)
        {
            return RadiusSqSearch(center, radius * radius, sorted);
        }

        public int[] RadiusSqSearch(Vec2 center, double radiusSq, bool sorted = true)
        {
            var found = new List<int>();
            foreach (int n in kdTree.InRadiusSq(new[] { center.X, center.Y }, radiusSq, sorted))
            {
                AddWithRepeats(found, kdTree.Item(n));
            }
            return found.ToArray();
        }

        /// <summary>
        /// The index of the point nearest to p, or -1 for no points.
        /// </summary>
        public int Nearest(Vec2 p)
        {
            int n = kdTree.Nearest(new[] { p.X, p.Y });
            return n < 0 ? -1 : kdTree.Item(n);
        }

        private void DisposeUnmanaged()
        {
        }
    }

    /// <summary>
    /// A static index over the points of a Points3, built once; queries give point indices.
    /// </summary>
    public partial class KdTree3
    {
        public KdTree3(Points3 points)
        {
            kdPoints = points;
            kdTree = new KdIndex(3);
            for (int i = 0; i < points.P.Length; i++)
            {
                double[] p = new[] { points.P[i].X, points.P[i].Y, points.P[i].Z };
                if (kdTree.Insert(p, i) < 0)
                {
                    int first = kdTree.Item(kdTree.Nearest(p));
                    if (!repeats.TryGetValue(first, out List<int> list)) repeats[first] = list = new List<int>();
                    list.Add(i);
                }
            }
        }

        // The index keeps one node per position; the other points at that position by its index.
        private readonly Dictionary<int, List<int>> repeats = new Dictionary<int, List<int>>();

        private void AddWithRepeats(List<int> found, int first)
        {
            found.Add(first);
            if (repeats.TryGetValue(first, out List<int> list)) found.AddRange(list);
        }

        public int[] RadiusSearch(Vec3 center, double radius, bool sorted)
        {
            return RadiusSqSearch(center, radius * radius, sorted);
        }

        public int[] RadiusSqSearch(Vec3 center, double radiusSq, bool sorted = true)
        {
            var found = new List<int>();
            foreach (int n in kdTree.InRadiusSq(new[] { center.X, center.Y, center.Z }, radiusSq, sorted))
            {
                AddWithRepeats(found, kdTree.Item(n));
            }
            return found.ToArray();
        }

        public int Nearest(Vec3 p)
        {
            int n = kdTree.Nearest(new[] { p.X, p.Y, p.Z });
            return n < 0 ? -1 : kdTree.Item(n);
        }

        private void DisposeUnmanaged()
        {
        }
    }
}
