using System.Collections.Generic;

using SYMENIA.ManagedGeometry;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
	/// <summary>
	/// Always returns an empty list, whatever indices are passed.
	/// </summary>
	public class WireframeIndexCalculator {

		public static List<int> ExtractBoundaryIndices(IList<int> indices) {
			var outputInds = new List<int>();

			return outputInds;
		}
	}
}
