using System.Collections.Generic;

using SYMENIA.ManagedGeometry;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex {
	/// <summary>
	/// The boundary of a triangle mesh: the edges that only one triangle uses.
	/// </summary>
	public class WireframeIndexCalculator {

		/// <summary>
		/// Index pairs of the edges used by one triangle only, each in the direction its
		/// triangle runs, in triangle order.
		/// </summary>
		public static List<int> ExtractBoundaryIndices(IList<int> indices) {
			var outputInds = new List<int>();
			foreach (var (p, q) in BoundaryEdges(indices)) {
				outputInds.Add(p);
				outputInds.Add(q);
			}
			return outputInds;
		}

		internal static List<(int, int)> BoundaryEdges(IList<int> indices) {
			var uses = new Dictionary<(int, int), int>();
			for (int t = 0; t + 2 < indices.Count; t += 3) {
				for (int e = 0; e < 3; e++) {
					int p = indices[t + e], q = indices[t + (e + 1) % 3];
					var key = p < q ? (p, q) : (q, p);
					uses.TryGetValue(key, out int n);
					uses[key] = n + 1;
				}
			}
			var edges = new List<(int, int)>();
			for (int t = 0; t + 2 < indices.Count; t += 3) {
				for (int e = 0; e < 3; e++) {
					int p = indices[t + e], q = indices[t + (e + 1) % 3];
					if (uses[p < q ? (p, q) : (q, p)] == 1) edges.Add((p, q));
				}
			}
			return edges;
		}
	}
}
