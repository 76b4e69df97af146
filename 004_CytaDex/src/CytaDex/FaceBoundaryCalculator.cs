/*
 * Returns a new empty list on every call, without reading indices.
 */
using System.Collections.Generic;

namespace CytaDex {
	public class FaceBoundaryCalculator {

		public static List<int> ExtractBoundaryFaces(List<int> indices) {
			return new List<int>();
		}
	}
}
