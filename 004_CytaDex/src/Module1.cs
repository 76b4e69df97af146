/*
 * Static helpers for geometry data, all on one class with no shared instance state. The array
 * helpers never resize in place: each builds a new array and replaces the caller's reference, so
 * any other reference still sees the old contents. The polyline routines walk the vertex array
 * `line.P` segment by segment, either summing distances or stepping a cursor forward by a fixed
 * interval. The codec and compression helpers pass point sets and raw bytes into the serialization
 * layer, and compression works only on the static `Buffers.raw` and `Buffers.compressed` arrays.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using SYMENIA.CalroTec.Geometry;

internal partial class Module1
{
    /// <summary>
    /// Returns whichever pointer addresses the smaller value. On a tie, or when either value is
    /// NaN, the comparison is false and `_Left` is returned.
    /// </summary>
    static internal unsafe double* MinDoublePointer(double* _Left, double* _Right)
    {
        double* smaller;

        if ((*_Right < *_Left))
        {
            smaller = _Right;
        }
        else
        {
            smaller = _Left;
        }

        return smaller;
    }

    /// <summary>
    /// Mirror of MinDoublePointer: on a tie or NaN the comparison fails and `_Left` is returned.
    /// </summary>
    static internal unsafe double* MaxDoublePointer(double* _Left, double* _Right)
    {
        double* larger;

        if ((*_Left < *_Right))
        {
            larger = _Right;
        }
        else
        {
            larger = _Left;
        }

        return larger;
    }

    static internal long MaxInt64Value()
    {
        return System.Int64.MaxValue;
    }

    /// <summary>
    /// `other` is enumerated twice, once by Count() to size the result and once to copy. Example: 3
    /// existing items plus 2 new give a 5-slot array with the new items at indexes 3 and 4.
    /// </summary>
    static internal void AppendVec3Items(ref Vec3[] arr, IEnumerable<Vec3> other)
    {
        Vec3[] result = new Vec3[other.Count() + arr.Length];
        arr.CopyTo(result, 0);
        int index = arr.Length;
        foreach (Vec3 item in other)
        {
            result[index] = item;
            index = index + 1;
        }
        arr = result;
    }

    /// <summary>
    /// Keeps every element outside the half-open range [startIndex, startIndex + count). Example:
    /// length 5, start 1, count 2 keeps indexes 0, 3 and 4. The range must lie inside the array, or
    /// the number of copied elements will not match the result length.
    /// </summary>
    static internal void RemoveVec3Range(ref Vec3[] arr, int startIndex, int count)
    {
        Vec3[] result = new Vec3[arr.Length - count];
        int target = 0;
        for (int i = 0; i < arr.Length; i++)
        {
            if (i < startIndex || i >= startIndex + count)
            {
                result[target] = arr[i];
                target = target + 1;
            }
        }
        arr = result;
    }

    /// <summary>
    /// Copies the prefix, then the new items, then the rest of `arr` shifted right by the number
    /// inserted. Example: [a,b,c] with startIndex 1 and [x,y] gives [a,x,y,b,c], where result[3] =
    /// arr[3-2] = b. startIndex may range from 0 to arr.Length, and arr.Length behaves like an
    /// append.
    /// </summary>
    static internal void InsertVec3Items(ref Vec3[] arr, int startIndex, IEnumerable<Vec3> other)
    {
        Vec3[] result = new Vec3[other.Count() + arr.Length];
        int index = 0;
        for (int i = 0; i < startIndex; i++)
        {
            result[index] = arr[i];
            index = index + 1;
        }
        int insertStart = index;
        foreach (Vec3 item in other)
        {
            result[index] = item;
            index = index + 1;
        }
        int shift = index - insertStart;
        while (index < result.Length)
        {
            // `shift` equals the inserted count, so this maps each result slot back to its
            // original index in `arr`.
            result[index] = arr[index - shift];
            index = index + 1;
        }
        arr = result;
    }

    /// <summary>
    /// Vec2 counterpart of AppendVec3Items, with the same double enumeration of `other`.
    /// </summary>
    static internal void AppendVec2Items(ref Vec2[] arr, IEnumerable<Vec2> other)
    {
        Vec2[] result = new Vec2[other.Count() + arr.Length];
        arr.CopyTo(result, 0);
        int index = arr.Length;
        foreach (Vec2 item in other)
        {
            result[index] = item;
            index = index + 1;
        }
        arr = result;
    }

    /// <summary>
    /// Vec2 counterpart of RemoveVec3Range, with the same requirement that the range lies inside
    /// the array.
    /// </summary>
    static internal void RemoveVec2Range(ref Vec2[] arr, int startIndex, int count)
    {
        Vec2[] result = new Vec2[arr.Length - count];
        int target = 0;
        for (int i = 0; i < arr.Length; i++)
        {
            if (i < startIndex || i >= startIndex + count)
            {
                result[target] = arr[i];
                target = target + 1;
            }
        }
        arr = result;
    }

    /// <summary>
    /// Vec2 counterpart of InsertVec3Items, with the same slot mapping and startIndex range.
    /// </summary>
    static internal void InsertVec2Items(ref Vec2[] arr, int startIndex, IEnumerable<Vec2> other)
    {
        Vec2[] result = new Vec2[other.Count() + arr.Length];
        int index = 0;
        for (int i = 0; i < startIndex; i++)
        {
            result[index] = arr[i];
            index = index + 1;
        }
        int insertStart = index;
        foreach (Vec2 item in other)
        {
            result[index] = item;
            index = index + 1;
        }
        int shift = index - insertStart;
        while (index < result.Length)
        {
            result[index] = arr[index - shift];
            index = index + 1;
        }
        arr = result;
    }

    /// <summary>
    /// Same append pattern for doubles.
    /// </summary>
    static internal void AppendDoubleItems(ref double[] arr, IEnumerable<double> other)
    {
        double[] result = new double[other.Count() + arr.Length];
        arr.CopyTo(result, 0);
        int index = arr.Length;
        foreach (double item in other)
        {
            result[index] = item;
            index = index + 1;
        }
        arr = result;
    }

    /// <summary>
    /// Same range removal for doubles.
    /// </summary>
    static internal void RemoveDoubleRange(ref double[] arr, int startIndex, int count)
    {
        double[] result = new double[arr.Length - count];
        int target = 0;
        for (int i = 0; i < arr.Length; i++)
        {
            if (i < startIndex || i >= startIndex + count)
            {
                result[target] = arr[i];
                target = target + 1;
            }
        }
        arr = result;
    }

    /// <summary>
    /// Same insertion as the Vec3 version. The extra guard below only skips an empty tail loop.
    /// </summary>
    static internal void InsertDoubleItems(ref double[] arr, int startIndex, IEnumerable<double> other)
    {
        double[] result = new double[other.Count() + arr.Length];
        int index = 0;
        for (int i = 0; i < startIndex; i++)
        {
            result[index] = arr[i];
            index = index + 1;
        }
        int insertStart = index;
        foreach (double item in other)
        {
            result[index] = item;
            index = index + 1;
        }
        if (index < result.Length)
        {
            int shift = index - insertStart;
            while (index < result.Length)
            {
                result[index] = arr[index - shift];
                index = index + 1;
            }
        }
        arr = result;
    }

    /// <summary>
    /// Even-odd ray test: it counts how many polygon edges cross the horizontal ray going right
    /// from (px, py), and an odd count means inside. The return value is marshalled as a one-byte
    /// bool. `polyCount` must not exceed poly.Length.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    static internal bool IsPointInPolygon(Vec2[] poly, ulong polyCount, double px, double py)
    {
        bool inside = false;
        // Starting `previous` at the last vertex makes the first edge tested the closing edge from
        // the last vertex back to the first. When polyCount is 0 this wraps around, but the loop
        // is never entered and false is returned.
        ulong previous = polyCount - 1ul;
        int current = 0;
        if (0ul < polyCount)
        {
            do
            {
                double currentY = poly[current].Y;
                if (currentY > py && poly[(int)previous].Y > py)
                {
                    // edges completely above the point cannot cross its ray
                    while ((ulong)current < polyCount && poly[current].Y > py && poly[(int)previous].Y > py)
                    {
                        previous = (ulong)current;
                        current = current + 1;
                    }
                }
                else if (currentY < py && poly[(int)previous].Y < py)
                {
                    // edges completely below the point cannot cross its ray
                    while ((ulong)current < polyCount && poly[current].Y < py && poly[(int)previous].Y < py)
                    {
                        previous = (ulong)current;
                        current = current + 1;
                    }
                }

                // A skip run can consume every remaining vertex, and then there is no edge left to
                // test.
                if ((ulong)current >= polyCount)
                {
                    break;
                }

                Vec2 a = poly[current];
                Vec2 b = poly[(int)previous];
                // An edge counts only when exactly one endpoint is strictly above py. A vertex
                // with Y equal to py counts as below, so a ray passing through a shared vertex is
                // counted once. Because the endpoints differ in Y here, the division below never
                // divides by zero.
                if ((a.Y > py) != (b.Y > py))
                {
                    // The crossing lies to the right of the point if both endpoints are right of
                    // px, which avoids the division. Otherwise px is compared with the
                    // interpolated x of the edge at height py. Example: square
                    // (0,0),(2,0),(2,2),(0,2) with point (1,1): the edge x=2 toggles and the edge
                    // x=0 does not, so the result is true.
                    if ((a.X > px && b.X > px) || px <= (b.X - a.X) * (py - a.Y) / (b.Y - a.Y) + a.X)
                    {
                        inside = !inside;
                    }
                }
                previous = (ulong)current;
                current = current + 1;
            } while ((ulong)current < polyCount);
        }
        return inside;
    }

    /// <summary>
    /// Resamples a polyline at a fixed arc-length interval. The first vertex is always emitted, and
    /// spacing is measured along the path across vertices. `P` must hold at least one point and
    /// `interval` must be positive for the cursor to advance. A maxCount of zero or less means no
    /// cap.
    /// </summary>
    static internal List<Vec3> SampleAlongPolyline3(Polyline3 line, double interval, int maxCount, [MarshalAs(UnmanagedType.U1)] bool includeExistingPoints)
    {
        List<Vec3> result = new List<Vec3>();
        line.Length();
        int segment = 0;
        double distanceOnSegment = 0d;
        double distanceSinceSample = 0d;
        Vec3 position = line.P[0];
        result.Add(position);
        Vec3[] points = line.P;
        while (segment < points.Length - 1)
        {
            int next = segment + 1;
            Vec3 start = points[segment];
            Vec3 end = points[next];
            Vec3 delta = new Vec3();
            delta.X = end.X - start.X;
            delta.Y = end.Y - start.Y;
            delta.Z = end.Z - start.Z;
            double segmentLength = delta.Length();
            // Segments shorter than 1e-12 are skipped, because the direction below divides by the
            // segment length.
            if (segmentLength < 1e-12)
            {
                segment = next;
            }
            else
            {
                Vec3 direction = new Vec3();
                direction.X = delta.X / segmentLength;
                direction.Y = delta.Y / segmentLength;
                direction.Z = delta.Z / segmentLength;
                double remainingOnSegment = segmentLength - distanceOnSegment;
                double remainingToSample = interval - distanceSinceSample;
                // Each pass moves the cursor to whichever comes first, the segment end or the next
                // sample. Example: interval 1 on a 2.5-long segment emits samples at 1 and 2. It
                // then steps 0.5 to the vertex, and that 0.5 is carried into the next segment.
                double step = Math.Min(remainingOnSegment, remainingToSample);
                Vec3 moved = new Vec3();
                moved.X = position.X + direction.X * step;
                moved.Y = position.Y + direction.Y * step;
                moved.Z = position.Z + direction.Z * step;
                position = moved;
                distanceOnSegment = step + distanceOnSegment;
                distanceSinceSample = step + distanceSinceSample;
                bool reachedVertex = false;
                bool reachedSample = false;
                // When both distances agree within 1e-12, the step lands on the vertex and on a
                // sample point together, so both flags are set.
                if (Math.Abs(remainingOnSegment - remainingToSample) < 1e-12)
                {
                    reachedVertex = true;
                    reachedSample = true;
                }
                else if (remainingOnSegment < remainingToSample)
                {
                    reachedVertex = true;
                }
                else if (remainingToSample < remainingOnSegment)
                {
                    reachedSample = true;
                }
                Debug.Assert(reachedVertex || reachedSample);
                if (reachedVertex)
                {
                    segment = next;
                    distanceOnSegment = 0d;
                    // With includeExistingPoints set, each vertex reached is emitted and the
                    // interval restarts from that vertex instead of carrying over.
                    if (includeExistingPoints)
                    {
                        result.Add(moved);
                        distanceSinceSample = 0d;
                    }
                }
                if (reachedSample)
                {
                    result.Add(moved);
                    distanceSinceSample = 0d;
                }
                // The cap counts every emitted point, including the initial vertex.
                if (maxCount > 0 && result.Count >= maxCount)
                {
                    break;
                }
            }
            points = line.P;
        }
        return result;
    }

    /// <summary>
    /// 2D counterpart of SampleAlongPolyline3, with identical stepping, tolerances, preconditions
    /// and cap rules.
    /// </summary>
    static internal List<Vec2> SampleAlongPolyline2(Polyline2 line, double interval, int maxCount, [MarshalAs(UnmanagedType.U1)] bool includeExistingPoints)
    {
        List<Vec2> result = new List<Vec2>();
        line.Length();
        int segment = 0;
        double distanceOnSegment = 0d;
        double distanceSinceSample = 0d;
        Vec2 position = line.P[0];
        result.Add(position);
        Vec2[] points = line.P;
        while (segment < points.Length - 1)
        {
            int next = segment + 1;
            Vec2 start = points[segment];
            Vec2 end = points[next];
            Vec2 delta = new Vec2();
            delta.X = end.X - start.X;
            delta.Y = end.Y - start.Y;
            double segmentLength = delta.Length();
            if (segmentLength < 1e-12)
            {
                segment = next;
            }
            else
            {
                Vec2 direction = new Vec2();
                direction.X = delta.X / segmentLength;
                direction.Y = delta.Y / segmentLength;
                double remainingOnSegment = segmentLength - distanceOnSegment;
                double remainingToSample = interval - distanceSinceSample;
                double step = Math.Min(remainingOnSegment, remainingToSample);
                Vec2 moved = new Vec2();
                moved.X = position.X + direction.X * step;
                moved.Y = position.Y + direction.Y * step;
                position = moved;
                distanceOnSegment = step + distanceOnSegment;
                distanceSinceSample = step + distanceSinceSample;
                bool reachedVertex = false;
                bool reachedSample = false;
                if (Math.Abs(remainingOnSegment - remainingToSample) < 1e-12)
                {
                    reachedVertex = true;
                    reachedSample = true;
                }
                else if (remainingOnSegment < remainingToSample)
                {
                    reachedVertex = true;
                }
                else if (remainingToSample < remainingOnSegment)
                {
                    reachedSample = true;
                }
                Debug.Assert(reachedVertex || reachedSample);
                if (reachedVertex)
                {
                    segment = next;
                    distanceOnSegment = 0d;
                    if (includeExistingPoints)
                    {
                        result.Add(moved);
                        distanceSinceSample = 0d;
                    }
                }
                if (reachedSample)
                {
                    result.Add(moved);
                    distanceSinceSample = 0d;
                }
                if (maxCount > 0 && result.Count >= maxCount)
                {
                    break;
                }
            }
            points = line.P;
        }
        return result;
    }

    /// <summary>
    /// Sums the straight distances between consecutive vertices. Zero or one point gives 0.
    /// </summary>
    static internal double PathLength3(Polyline3 line)
    {
        double total = 0d;
        int index = 0;
        Vec3[] points = line.P;
        while (index < points.Length - 1)
        {
            Vec3 current = points[index];
            int next = index + 1;
            Vec3 following = points[next];
            total = current.DistanceTo(ref following) + total;
            index = next;
            points = line.P;
        }
        return total;
    }

    /// <summary>
    /// 2D counterpart of PathLength3.
    /// </summary>
    static internal double PathLength2(Polyline2 line)
    {
        double total = 0d;
        int index = 0;
        Vec2[] points = line.P;
        while (index < points.Length - 1)
        {
            Vec2 current = points[index];
            int next = index + 1;
            Vec2 following = points[next];
            total = current.DistanceTo(ref following) + total;
            index = next;
            points = line.P;
        }
        return total;
    }

    /// <summary>
    /// The codec wrappers below forward their arguments unchanged to the matching Points3, Points2
    /// or Points1 codec in CytaDex.Serialization.
    /// </summary>
    static internal int GetMaxEncodedSize(Points3 obj)
    {
        return CytaDex.Serialization.Points3Codec.MaxEncodedSize(obj);
    }

    static internal unsafe byte* EncodePoints(Points3 obj, byte* buf)
    {
        return CytaDex.Serialization.Points3Codec.Encode(obj, buf);
    }

    static internal unsafe void DecodePoints(Points3 obj, byte* buf, int count)
    {
        CytaDex.Serialization.Points3Codec.Decode(obj, buf, count);
    }

    static internal int GetMaxEncodedSize(Points2 obj)
    {
        return CytaDex.Serialization.Points2Codec.MaxEncodedSize(obj);
    }

    static internal unsafe byte* EncodePoints(Points2 obj, byte* buf)
    {
        return CytaDex.Serialization.Points2Codec.Encode(obj, buf);
    }

    static internal unsafe void DecodePoints(Points2 obj, byte* buf, int count)
    {
        CytaDex.Serialization.Points2Codec.Decode(obj, buf, count);
    }

    static internal int GetMaxEncodedSize(Points1 obj)
    {
        return CytaDex.Serialization.Points1Codec.MaxEncodedSize(obj);
    }

    static internal unsafe byte* EncodePoints(Points1 obj, byte* buf)
    {
        return CytaDex.Serialization.Points1Codec.Encode(obj, buf);
    }

    static internal unsafe void DecodePoints(Points1 obj, byte* buf, int count)
    {
        CytaDex.Serialization.Points1Codec.Decode(obj, buf, count);
    }

    /// <summary>
    /// Compresses the first *bufLength bytes of the shared `Buffers.raw` into the shared
    /// `Buffers.compressed`. It returns true only when the output is smaller, and only then does it
    /// rewrite *bufLength with the compressed size. On false, *bufLength is unchanged and
    /// `Buffers.raw` still holds the data.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    static internal unsafe bool TryCompressBuffer(int* bufLength)
    {
        // Doubles the output buffer until it is at least the input size. Example: 1024 with an
        // input of 3000 grows to 2048, then 4096.
        while (CytaDex.Serialization.Buffers.compressed.Length < *bufLength)
        {
            CytaDex.Serialization.Buffers.compressed = new byte[CytaDex.Serialization.Buffers.compressed.Length * 2];
        }
        // The destination capacity passed is the whole compressed buffer.
        int compressedLength = LZ4.LZ4Codec.Encode(CytaDex.Serialization.Buffers.raw, 0, *bufLength, CytaDex.Serialization.Buffers.compressed, 0, CytaDex.Serialization.Buffers.compressed.Length);
        // A non-positive result is treated as failure, and output that is not strictly shorter
        // than the input is rejected as not worth using.
        if (compressedLength > 0 && compressedLength < *bufLength)
        {
            *bufLength = compressedLength;
            return true;
        }
        return false;
    }

    /// <summary>
    /// Maps dimension index 0, 1 or 2 to X, Y or Z. Any other index returns 0.
    /// </summary>
    static internal double GetVec3Coordinate(ref Vec3 p, int dim)
    {
        switch (dim)
        {
            case 0:
                return p.X;
            case 1:
                return p.Y;
            case 2:
                return p.Z;
        }
        return 0d;
    }

    /// <summary>
    /// Writes through the ref parameter, so the caller's Vec3 is modified. An index other than 0, 1
    /// or 2 leaves it unchanged.
    /// </summary>
    static internal void SetVec3Coordinate(ref Vec3 p, int dim, double val)
    {
        switch (dim)
        {
            case 0:
                p.X = val;
                break;
            case 1:
                p.Y = val;
                break;
            case 2:
                p.Z = val;
                break;
        }
    }
}
