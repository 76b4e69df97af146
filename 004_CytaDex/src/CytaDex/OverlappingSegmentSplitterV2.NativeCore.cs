/*
 * Merges each input point lying within _tolerance of an already kept point into that point, then
 * cuts each added segment at every kept point on it strictly between its ends, and collects the
 * pieces as unordered pairs of kept indices. AddOriginalPoint fills _points, _pointsLookup and
 * both index maps, and AddSegment only reads them, so every point must be added before any
 * segment. Input indices reach kept indices through _inputToNonDuplicate, and _resultSegments
 * holds each piece once under a packed key.
 */
using System;
using System.Collections.Generic;

namespace CytaDex
{
    /// <summary>
    /// Turns segments between points into pieces that overlap nowhere: points closer than the
    /// tolerance are one point, and a segment passing through other points (within the
    /// tolerance) is cut there, so collinear overlapping segments share their pieces. Add all
    /// points before the segments.
    /// </summary>
    public unsafe partial class OverlappingSegmentSplitterV2
    {
        public OverlappingSegmentSplitterV2(int numPoints, int numSegments)
        {
            _points = new List<double>(numPoints * 3);
            _inputToNonDuplicate = new List<int>(numPoints);
            _nonDuplicateToInput = new List<int>(numPoints);
            _resultSegments = new Dictionary<ulong, object>(numSegments);
            _pointsLookup = new KdIndex(3);
            // Points and distances within 1e-8 count as equal; every comparison uses its square
            // against a squared distance.
            _tolerance = 1e-8;
        }

        public void AddOriginalPoint(double x, double y, double z)
        {
            var p = new[] { x, y, z };
            int nearest = _pointsLookup.Nearest(p);
            if (nearest >= 0)
            {
                double dx = _pointsLookup.Coord(nearest, 0) - x, dy = _pointsLookup.Coord(nearest, 1) - y, dz = _pointsLookup.Coord(nearest, 2) - z;
                // Only the single point returned by Nearest is checked; when it is close enough,
                // the input index maps to that point's kept index and nothing new is stored.
                if (dx * dx + dy * dy + dz * dz <= _tolerance * _tolerance)
                {
                    _inputToNonDuplicate.Add(_pointsLookup.Item(nearest));
                    return;
                }
            }
            // A new kept point gets the next kept index, and _nonDuplicateToInput records the
            // input index that first produced it.
            int index = _nonDuplicateToInput.Count;
            _pointsLookup.Insert(p, index);
            _points.AddRange(p);
            _nonDuplicateToInput.Add(_inputToNonDuplicate.Count);
            _inputToNonDuplicate.Add(index);
        }

        /// <summary>
        /// Adds the segment between input points i0 and i1, cut at every point lying on it.
        /// </summary>
        public void AddSegment(int i0, int i1)
        {
            // Ends that merged into one kept point give no segment at all.
            int a = _inputToNonDuplicate[i0];
            int b = _inputToNonDuplicate[i1];
            if (a == b)
            {
                return;
            }
            var pa = new[] { _points[a * 3], _points[a * 3 + 1], _points[a * 3 + 2] };
            var pb = new[] { _points[b * 3], _points[b * 3 + 1], _points[b * 3 + 2] };
            var min = new double[3];
            var max = new double[3];
            double lengthSq = 0.0;
            for (int d = 0; d < 3; d++)
            {
                min[d] = Math.Min(pa[d], pb[d]) - _tolerance;
                max[d] = Math.Max(pa[d], pb[d]) + _tolerance;
                lengthSq += (pb[d] - pa[d]) * (pb[d] - pa[d]);
            }
            var cuts = new List<KeyValuePair<double, int>>();
            // A point on the segment must lie inside the segment's box grown by the tolerance, so
            // only points the index finds there are tested.
            foreach (int node in _pointsLookup.InBox(min, max))
            {
                int c = _pointsLookup.Item(node);
                if (c == a || c == b)
                {
                    continue;
                }
                double t = 0.0;
                for (int d = 0; d < 3; d++) t += (_points[c * 3 + d] - pa[d]) * (pb[d] - pa[d]);
                // t is the projection of the point onto pa→pb; for example, pa=(0,0,0), pb=(2,0,0)
                // and point (1,0,0) give t=2/4=0.5 at distance 0, so that point cuts.
                t /= lengthSq;
                // Points projecting onto or beyond an end are not cuts.
                if (t <= 0.0 || t >= 1.0)
                {
                    continue;
                }
                double distSq = 0.0;
                for (int d = 0; d < 3; d++)
                {
                    double q = pa[d] + t * (pb[d] - pa[d]) - _points[c * 3 + d];
                    distSq += q * q;
                }
                if (distSq <= _tolerance * _tolerance)
                {
                    cuts.Add(new KeyValuePair<double, int>(t, c));
                }
            }
            // Sorting by t chains the cuts from a to b, so each piece joins neighbours along the
            // segment.
            cuts.Sort((x, y) => x.Key.CompareTo(y.Key));
            int from = a;
            foreach (var cut in cuts)
            {
                AddPiece(from, cut.Value);
                from = cut.Value;
            }
            AddPiece(from, b);
        }

        private void AddPiece(int p0, int p1)
        {
            // The smaller index goes in the high 32 bits, so (5,2) and (2,5) share one key, and a
            // piece shared by overlapping segments is kept once.
            ulong key = ((ulong)(uint)Math.Min(p0, p1) << 32) | (uint)Math.Max(p0, p1);
            if (!_resultSegments.ContainsKey(key))
            {
                _resultSegments.Add(key, null);
            }
        }

        private void DisposeUnmanaged()
        {
            _pointsLookup = null;
        }
    }
}
