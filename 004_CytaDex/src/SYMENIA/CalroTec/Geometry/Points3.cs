using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// Holds 3D points in a plain array. Editing methods swap in a new array by ref, so any array
	/// obtained earlier from P can go stale after AddRange, RemoveRange or InsertRange.
	/// </summary>
	[Serializable]
	public class Points3 : IXmlSerializable, IGeometry3
	{
		public Vec3[] P;
		public bool SerializeFullPrecision;

		/// <summary>
		/// With copy false the caller's array is used as is, so later edits through either
		/// reference show up in both until a resizing call replaces P.
		/// </summary>
		public Points3(Vec3[] points, bool copy)
		{
			SerializeFullPrecision = false;
			if (copy)
			{
				this.P = new Vec3[points.Length];
				points.CopyTo(this.P, 0);
			}
			else
			{
				this.P = points;
			}
		}

		public Points3(ICollection<Vec3> other)
		{
			SerializeFullPrecision = false;
			this.P = new Vec3[other.Count];
			other.CopyTo(this.P, 0);
		}

		/// <summary>
		/// Makes a copy of the array that keeps the source's precision flag. The other constructors
		/// always start with the flag false.
		/// </summary>
		public Points3(Points3 other)
		{
			SerializeFullPrecision = false;
			this.P = new Vec3[other.P.Length];
			other.P.CopyTo(this.P, 0);
			this.SerializeFullPrecision = other.SerializeFullPrecision;
		}

		/// <summary>
		/// Makes capacity points, each with default coordinates, and Count equals capacity at once.
		/// </summary>
		public Points3(int capacity)
		{
			SerializeFullPrecision = false;
			this.P = new Vec3[capacity];
		}

		public Points3()
		{
			SerializeFullPrecision = false;
			this.P = new Vec3[0];
		}

		public int Count
		{
			get { return this.P.Length; }
		}

		public Vec3 this[int ind]
		{
			get { return this.P[ind]; }
			set { this.P[ind] = value; }
		}

		public void AddRange(IEnumerable<Vec3> other)
		{
			Module1.AppendVec3Items(ref this.P, other);
		}

		public void RemoveRange(int startIndex, int count)
		{
			Module1.RemoveVec3Range(ref this.P, startIndex, count);
		}

		public void InsertRange(int startIndex, IEnumerable<Vec3> other)
		{
			Module1.InsertVec3Items(ref this.P, startIndex, other);
		}

		/// <summary>
		/// Adds offset to every point where it stands. The offset is passed by ref only to skip
		/// copying the struct and is never written.
		/// </summary>
		public void Offset(ref Vec3 offset)
		{
			var ps = this.P;
			for (int i = 0; i < ps.Length; i++)
			{
				Vec3 newVec = new Vec3();
				newVec.X = offset.X + ps[i].X;
				newVec.Y = offset.Y + ps[i].Y;
				newVec.Z = offset.Z + ps[i].Z;
				ps[i] = newVec;
			}
		}

        /// <summary>
        /// Rounds every coordinate in place using Math.Round's default midpoint rule (to even), so
        /// 2.5 becomes 2 at zero digits.
        /// </summary>
        public void Round(int decimalDigits)
        {
            for(var i = 0; i < P.Length; i++) 
			{
				var v = P[i];
				P[i] = new Vec3 {
					X = Math.Round(v.X, decimalDigits),
					Y = Math.Round(v.Y, decimalDigits),
					Z = Math.Round(v.Z, decimalDigits)
				};
			}
        }

        /// <summary>
        /// Applies mat to every point in place. What happens with W comes from Mat4's operator, not
        /// from this method.
        /// </summary>
        public void Transform(ref Mat4 mat)
		{
			for (int i = 0; i < this.P.Length; i++)
			{
				this.P[i] = mat * this.P[i];
			}
		}

		/// <summary>
		/// Drops Z. The result has the same count and order, so indices still match.
		/// </summary>
		public Points2 ToPoints2()
		{
			Points2 out2 = new Points2(this.P.Length);
			for (int i = 0; i < this.P.Length; i++)
			{
				out2.P[i].X = this.P[i].X;
				out2.P[i].Y = this.P[i].Y;
			}
			return out2;
		}


		/// <summary>
		/// Returns this instance and not a copy, so changes to the result change this object.
		/// </summary>
		public virtual Points3 GetPoints()
		{
			return this;
		}

        #region XmlSerialization
        public virtual void WriteXml(XmlWriter writer)
		{
			CytaDex.Serialization.VersionedRecord.Serialize(writer, this);
		}

		/// <summary>
		/// Takes the array from the deserialized object rather than copying into the current one,
		/// so any earlier P reference is no longer this object's data.
		/// </summary>
		public virtual void ReadXml(XmlReader reader)
		{
			var pts = CytaDex.Serialization.VersionedRecord.Deserialize(reader);
            P = pts.P;
			SerializeFullPrecision = pts.SerializeFullPrecision;
		}

		public virtual XmlSchema GetSchema()
		{
			return null;
		}
        #endregion

    }
}
