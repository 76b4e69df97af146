/*
 * Keeps points as a flat list of x, y, z triples, index maps between input points and another
 * point numbering, and result segments stored as dictionary keys that each pack two point indices
 * into one ulong. The two extract methods walk those keys. One returns the endpoint coordinates;
 * the other returns the endpoints mapped through _nonDuplicateToInput. Disposal reaches
 * DisposeUnmanaged.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace CytaDex
{
    unsafe public partial class OverlappingSegmentSplitterV2 : System.IDisposable
    {
        private readonly List<double> _points;
        private readonly List<int> _inputToNonDuplicate;
        private readonly List<int> _nonDuplicateToInput;
        private readonly Dictionary<ulong, object> _resultSegments;
        private KdIndex _pointsLookup;
        private double _tolerance;
        /// <summary>
        /// The first index sits in the high 32 bits. For example, key 0x0000000500000009 gives 5
        /// here and 9 from DecodeI1.
        /// </summary>
        private static int DecodeI0(ulong encodedValue)
        {
            return (int)(encodedValue >> 32);
        }

        private static int DecodeI1(ulong encodedValue)
        {
            // The cast to int keeps only the low 32 bits, which hold the second index.
            return (int)encodedValue;
        }

        private void InternalDispose()
        {
            this.DisposeUnmanaged();
        }

        public List<double> ExtractOverlappingSegments()
        {
            // Reserves six doubles per segment: two endpoints with three coordinates each. With no
            // segments the result is an empty list.
            List<double> coordinates = new List<double>(_resultSegments.Count * 2 * 3);
            foreach (ulong segment in _resultSegments.Keys)
            {
                // Scaling by three reaches each point's x in the flat list. For example, point 4
                // starts at element 12, with y at 13 and z at 14.
                int start = DecodeI0(segment) * 3;
                int end = DecodeI1(segment) * 3;
                coordinates.Add(_points[start]);
                coordinates.Add(_points[start + 1]);
                coordinates.Add(_points[start + 2]);
                coordinates.Add(_points[end]);
                coordinates.Add(_points[end + 1]);
                coordinates.Add(_points[end + 2]);
            }
            return coordinates;
        }

        public List<int> ExtractOverlappingSegmentIndices()
        {
            // Reserves two ints per segment, one for each endpoint.
            List<int> indices = new List<int>(_resultSegments.Count * 2);
            foreach (ulong segment in _resultSegments.Keys)
            {
                // Decoded indices number points in _points. The lookup turns them back into input
                // positions.
                indices.Add(_nonDuplicateToInput[DecodeI0(segment)]);
                indices.Add(_nonDuplicateToInput[DecodeI1(segment)]);
            }
            return indices;
        }

        [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([param: MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.DisposeUnmanaged();
            }
            else
            {
                this.DisposeUnmanaged();
            }
        }

        //
        // Summary:
        //     Performs application-defined tasks associated with freeing, releasing, or resetting
        //     unmanaged resources.
        public void Dispose()
        {
            this.Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
