using System;
using System.Collections.Generic;
using System.Linq;

namespace SYMENIA.CalroTec.Geometry {
	[Serializable]
    public class Indices : System.Xml.Serialization.IXmlSerializable, IEnumerable<int> {
		public int[] I;

		public Indices(ICollection<int> other) {
			var newInds = new int[other.Count];
			I = newInds;
			other.CopyTo(newInds, 0);
		}


		/// <summary>
		/// Deep copies the index array; the two instances never share I.
		/// </summary>
		public Indices(Indices other) {
			var newInds = new int[other.I.Length];
			I = newInds;
			other.I.CopyTo(newInds, 0);
		}

		/// <summary>
		/// Allocates exactly capacity zeroed entries, so Count equals capacity at once; it is a
		/// size, not spare room.
		/// </summary>
		public Indices(int capacity) {
			I = new int[capacity];
		}

		public Indices() {
			I = new int[0];
		}

		public int Count { get { return I.Length; } }

		public int this[int ind] {
			get { return I[ind]; }
			set { I[ind] = value; }
		}

        public virtual void WriteXml(System.Xml.XmlWriter writer) {
            CytaDex.Serialization.VersionedHeader.Serialize(writer, this);
        }

        /// <summary>
        /// Replaces I with the loaded array as a whole instead of copying into the existing
        /// one.
        /// </summary>
        public virtual void ReadXml(System.Xml.XmlReader reader) {
            var loaded = CytaDex.Serialization.VersionedHeader.Deserialize(reader);
            this.I = loaded.I;
        }

        public virtual System.Xml.Schema.XmlSchema GetSchema() { return null; }

        public IEnumerator<int> GetEnumerator() { return ((IEnumerable<int>)I).GetEnumerator(); }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return I.GetEnumerator(); }
    }

    /// <summary>
    /// Each constructor that sets indexed to false leaves Inds null, and only Points is then used.
    /// </summary>
    [Serializable]
    public class Mesh : IMesh  {
        public Points3 Points;
		public Indices Inds;
		/// <summary>
		/// Starts true, so Mesh() yields an indexed mesh whose Points and Inds stay null until set.
		/// </summary>
		public bool indexed = true;

		public Mesh(Mesh other) {
			indexed = other.indexed;
			if(other.Points != null) {
				Points = new Points3(other.Points);
			}
			if(other.Inds != null) {
				Inds = new Indices(other.Inds);
			}
		}

		/// <summary>
		/// indexed follows whether inds is non-null; with copy false the mesh keeps the caller's
		/// objects, so edits through either reference show in both.
		/// </summary>
		public Mesh(Points3 points, Indices inds, bool copy) {
			indexed = inds != null;
			if(copy) {
				if(points != null) {
					Points = new Points3(points);
				}
				if(indexed) {
					Inds = new Indices(inds);
				}
			} else {
				Points = points;
				Inds = inds;
			}
		}

		public Mesh(Points3 points, Indices inds) {
			indexed = inds != null;
			if (points != null) {
				Points = new Points3(points);
			}
			if (indexed) {
				Inds = new Indices(inds);
			}
		}

		public Mesh(int numPoints, int numInds) {
			indexed = true;
			Points = new Points3(numPoints);
			Inds = new Indices(numInds);

		}

		/// <summary>
		/// Inds stays null here, so IndexAt, RemovePoints and PointInside, which dereference it,
		/// can't be used on this mesh.
		/// </summary>
		public Mesh(int numPoints) {
			indexed = false;
			Points = new Points3(numPoints);

		}

		public Mesh(bool indexed) {
			this.indexed = indexed;
			Points = new Points3();
			if(indexed) { 
				Inds = new Indices();
			}
		}

		public Mesh() {
			
		}

		public Vec3 PointAt(int ind) {
			return Points.P[ind];
		}

		public int IndexAt(int ind) {
			return Inds.I[ind];
		}

		/// <summary>
		/// Passes other's points to Points.AddRange and, when both meshes are indexed, appends
		/// other's triangles with each index shifted by this mesh's point count taken before that
		/// call: with 4 points here, other's (0,1,2) becomes (4,5,6). Mixing indexed and
		/// non-indexed meshes throws.
		/// </summary>
		public void Concat(Mesh other) {
			if (indexed && other.indexed) {
				var inds1 = Inds.I;
				int offset = Points.P.Length;
				Points.AddRange(other.Points.P);
				// Inds.I still holds the old array until the assignment below, so
				// Inds.I.Length in the loop is the old count.
				var newInds = new int[other.Inds.I.Length + inds1.Length];
				inds1.CopyTo(newInds, 0);
				for (int i = 0; i < other.Inds.I.Length; i++) {
					newInds[Inds.I.Length + i] = other.Inds.I[i] + offset;
				}
				Inds.I = newInds;
			} else if (!indexed && !other.indexed) {
				Points.AddRange(other.Points.P);
			} else throw new Exception("Can't concatenate indexed and non-indexed meshes together");
		}

		/// <summary>
		/// Deletes the listed points, drops each triangle that uses one and renumbers the rest so
		/// they keep naming the same points. It sorts pointInds in place, which the caller sees,
		/// and needs Inds set with a length that is a multiple of three.
		/// </summary>
		public void RemovePoints(List<int> pointInds) {
			int j = 0;
			pointInds.Sort();

			var newPoints = new Points3(Points.P.Length - pointInds.Count);
			int ip2 = 0;
			// Sorted order lets cursor j advance alongside ip, skipping exactly the listed points.
			for (int ip = 0; ip < Points.P.Length; ip++) {
				if ((j < pointInds.Count) && (ip == pointInds[j])) {
					j++;
				} else {
					newPoints.P[ip2++] = Points.P[ip];
				}
			}
			var removedIndices = new HashSet<int>();
			for (int k = 0; k < pointInds.Count; k++)
				removedIndices.Add(pointInds[k]);

			var newInds = new List<int>(Inds.I.Length);
			for (int ifa = 0; ifa < Inds.I.Length; ifa += 3) {
				var ptA = Inds.I[ifa];
				var ptB = Inds.I[ifa + 1];
				var ptC = Inds.I[ifa + 2];

				var niA = ptA;
				var niB = ptB;
				var niC = ptC;

				// if A or B or C is removed, reject the triangle
				if (removedIndices.Contains(ptA) || removedIndices.Contains(ptB) || removedIndices.Contains(ptC)) {
					// don't add triangle to output
				} else {
					// renumber triangle if necessary
					for (int k = 0; k < pointInds.Count; k++) {
						// Each index drops by one per removed index below it; because pointInds is
						// sorted, once r exceeds all three corners no later r can matter. Removing
						// [1,3] turns (0,2,4) into (0,1,2): 2 loses one at r=1, and 4 loses one at
						// r=1 and one at r=3.
						int r = pointInds[k];
						if ((r > ptA) && (r > ptB) && (r > ptC)) {
							break;
						}
						if (ptA > r)
							niA = niA - 1;
						if (ptB > r)
							niB = niB - 1;
						if (ptC > r)
							niC = niC - 1;
					}
					newInds.Add(niA);
					newInds.Add(niB);
					newInds.Add(niC);
				}
			}

			// New objects replace Points and Inds; anyone holding the old ones keeps the old data.
			Points = newPoints;
			Inds = new Indices(newInds);
		}

		/// <summary>
		/// True when the point is on one side of every triangle's plane, judged by the sign of
		/// DistanceToSigned with zero counting as non-negative; which side doesn't matter, only
		/// that all agree. It stops at the first disagreement, and a mesh with no triangles gives
		/// true.
		/// </summary>
		public bool PointInside(ref Vec3 point) {
			bool? side = null;

			for (int ii = 0; ii < Inds.I.Length; ii += 3) {
				Plane p = new Plane(ref Points.P[Inds.I[ii]], ref Points.P[Inds.I[ii + 1]], ref Points.P[Inds.I[ii + 2]]);
				bool newSide = p.DistanceToSigned(ref point) >= 0;

				if (side == null) {
					side = newSide;
				} else {
					if (side != newSide) {
						// not internal
						return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// False if Points is null or any index lies outside [0, point count); a non-indexed mesh,
		/// or an indexed one with null Inds, passes on Points alone.
		/// </summary>
		public bool Validate() {
			var pts = Points;
			if (pts == null)
				return false;
			if (indexed) {
				var inds = Inds;
				if (inds != null) {
					for (int i = 0; i < inds.I.Length; i++) {
						int ptInd = inds.I[i];
						if (ptInd < 0 || ptInd >= pts.P.Length)
							return false;
					}
				}
			}
			return true;
		}

		/// <summary>
		/// With null or empty Points the box keeps AABB3d's initial inverted bounds, each min at
		/// double.MaxValue and each max at double.MinValue.
		/// </summary>
		public ManagedGeometry.AABB3d CalcBounds() {
			var bb = new ManagedGeometry.AABB3d();
			var points = Points;
			if(points != null) {
				for (int i = 0; i < points.P.Length; i++) {
					var p = points.P[i];
					bb.Combine(p.X, p.Y, p.Z);
				}
			}
			return bb;
		}

        public virtual Mesh GetMesh() { return this; }

        public virtual Points3 GetPoints() { return this.Points;  }

        public override string ToString() {
			if (indexed) {
				string sInds = Inds != null ? Inds.I.Length.ToString() : "-";
				string sPts = Points != null ? Points.P.Length.ToString() : "-";
				return String.Format("Indexed, {0} points, {1} indices", sPts, sInds);
			}
				else {
				string sPts = Points != null ? Points.P.Length.ToString() : "-";
				return String.Format("Non-indexed, {0} points", sPts);
			}
		}
    }

	/// <summary>
	/// Starts indexed with empty Points, Inds and Colors; the inherited Concat and RemovePoints
	/// leave Colors unchanged.
	/// </summary>
	[Serializable]
    public class ColoredMesh : Mesh {
        public Indices Colors;

		public ColoredMesh() : base(true) {
			Colors = new Indices();
		}

		public override string ToString() {
			string sInds = Inds != null ? Inds.I.Length.ToString() : "-";
			string sPts = Points != null ? Points.P.Length.ToString() : "-";
			return String.Format("{0} points, {1} indices", sPts, sInds);
		}

    }

    [Serializable]
    public class Mesh2 : IMesh2  {
        public Points2 Points;
		public Indices Inds;

		public Mesh2(Mesh2 other) {
			if(other.Points != null) {
				Points = new Points2(other.Points);
			}
			if(other.Inds != null) {
				Inds = new Indices(other.Inds);
			}
		}

		public Mesh2(Points2 points, Indices inds, bool copy) {
			if(copy) {
				if(points != null) {
					Points = new Points2(points);
				}
				if(inds != null) {
					Inds = new Indices(inds);
				}
			} else {
				Points = points;
				Inds = inds;
			}
		}

		public Mesh2(Points2 points, Indices inds) {
			if (points != null) {
				Points = new Points2(points);
			}
			if (inds != null) {
				Inds = new Indices(inds);
			}
		}

		public Mesh2(int numPoints, int numInds) {
			Points = new Points2(numPoints);
			Inds = new Indices(numInds);

		}

		public Mesh2() {
			
		}

		public Vec2 PointAt(int ind) {
			return Points.P[ind];
		}

		public int IndexAt(int ind) {
			return Inds.I[ind];
		}

		/// <summary>
		/// Unlike Mesh.Concat there is no flag check: both meshes need Inds and Points set, and
		/// other's indices are shifted by this mesh's point count from before AddRange.
		/// </summary>
		public void Concat(Mesh2 other) {
			int inds1Length = Inds.I.Length;
			int offset = Points.P.Length;
			Points.AddRange(other.Points.P);
			var newInds = new int[other.Inds.I.Length + inds1Length];
			Inds.I.CopyTo(newInds, 0);
			for (int i = 0; i < other.Inds.I.Length; i++) {
				newInds[Inds.I.Length + i] = other.Inds.I[i] + offset;
			}
			Inds.I = newInds;
		}

		/// <summary>
		/// Same steps as Mesh.RemovePoints on 2D points, including the in-place sort of pointInds.
		/// </summary>
		public void RemovePoints(List<int> pointInds) {
			int j = 0;
			pointInds.Sort();

			var newPoints = new Points2(Points.P.Length - pointInds.Count);
			int ip2 = 0;
			for(int ip = 0; ip < Points.P.Length; ip++) {
				if ((j < pointInds.Count) && (ip == pointInds[j])) {
					j++;
				} else {
					newPoints.P[ip2++] = Points.P[ip];
				}
			}
			var removedIndices = new HashSet<int>();
			for (int k = 0; k < pointInds.Count; k++)
				removedIndices.Add(pointInds[k]);

			var newInds = new List<int>(Inds.I.Length);
			for (int ifa = 0; ifa < Inds.I.Length; ifa += 3) {
				var ptA = Inds.I[ifa];
				var ptB = Inds.I[ifa + 1];
				var ptC = Inds.I[ifa + 2];

				var niA = ptA;
				var niB = ptB;
				var niC = ptC;

				// if A or B or C is removed, reject the triangle
				if (removedIndices.Contains(ptA) || removedIndices.Contains(ptB) || removedIndices.Contains(ptC)) { 
					// don't add triangle to output
				} else { 
					// renumber triangle if necessary
					for(int k = 0; k < pointInds.Count; k++) {
						int r = pointInds[k];
						if ((r > ptA) && (r > ptB) && (r > ptC)) {
							break;
						}
						if (ptA > r)
							niA = niA - 1;
						if (ptB > r)
							niB = niB - 1;
						if (ptC > r)
							niC = niC - 1;
					}
					newInds.Add(niA);
					newInds.Add(niB);
					newInds.Add(niC);
				}
			}	

			Points = newPoints;
			Inds = new Indices(newInds);
		}

		public bool Validate() {
			var pts = Points;
			if (pts == null)
				return false;
			var inds = Inds;
			if (inds != null) {
				for (int i = 0; i < inds.I.Length; i++) {
					int ptInd = inds.I[i];
					if (ptInd < 0 || ptInd >= pts.P.Length)
						return false;
				}
			}
			return true;
		}

		public ManagedGeometry.AABB2d CalcBounds() {
			var bb = new ManagedGeometry.AABB2d();
			var points = Points;
			if (points != null) {
				for (int i = 0; i < points.P.Length; i++) {
					var p = points.P[i];
					bb.Combine(p.X, p.Y);
				}
			}
			return bb;
		}

		public virtual Mesh2 GetMesh() { return this; }

		public virtual Points2 GetPoints() { return this.Points; }

		public override string ToString() {
			string sInds = Inds != null ? Inds.I.Length.ToString() : "-";
			string sPts = Points != null ? Points.P.Length.ToString() : "-";
			return String.Format("{0} points, {1} indices", sPts, sInds);
		}
    }

}
