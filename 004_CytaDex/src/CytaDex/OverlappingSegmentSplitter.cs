/*
 * Collects 3D segments in one flat list, six doubles each: start x, y, z, then end x, y, z.
 */
using System.Collections.Generic;

using SYMENIA.ManagedGeometry;

namespace CytaDex {
	public class OverlappingSegmentSplitter {
		private List<double> _segments;

		private double _tolerance;

		public OverlappingSegmentSplitter(int segmentCapacity) {
			// Presized to six doubles per expected segment; the list still grows past that size.
			_segments = new List<double>(segmentCapacity * 6);
			_tolerance = 0.0009;
		}

		public void AddSegment(double x0, double y0, double z0, double x1, double y1, double z1) {
			_segments.Add(x0);
			_segments.Add(y0);
			_segments.Add(z0);
			_segments.Add(x1);
			_segments.Add(y1);
			_segments.Add(z1);
		}
	}
}
