using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// Holds 2D points in a plain array, the twin of Points3. Editing methods swap in a new array
	/// by ref, so an array obtained earlier from P can go stale.
	/// </summary>
	[Serializable]
	public class Points2 : IXmlSerializable, IGeometry2
	{
		public Vec2[] P;
		public bool SerializeFullPrecision;

		public Points2(Vec2[] points, bool copy)
		{
			P = copy ? (Vec2[])points.Clone() : points;
		}

		public Points2(IEnumerable<Vec2> other)
		{
			P = other.ToArray();
		}

		/// <summary>
		/// Copies the points and keeps the source's precision flag.
		/// </summary>
		public Points2(Points2 other)
		{
			P = (Vec2[])other.P.Clone();
			SerializeFullPrecision = other.SerializeFullPrecision;
		}

		/// <summary>
		/// Count equals capacity at once, every point at the origin.
		/// </summary>
		public Points2(int capacity)
		{
			P = new Vec2[capacity];
		}

		public Points2()
		{
			P = new Vec2[0];
		}

		public int Count
		{
			get { return P.Length; }
		}

		public Vec2 this[int ind]
		{
			get { return P[ind]; }
			set { P[ind] = value; }
		}

		public void AddRange(IEnumerable<Vec2> other)
		{
			Module1.AppendVec2Items(ref P, other);
		}

		public void RemoveRange(int startIndex, int count)
		{
			Module1.RemoveVec2Range(ref P, startIndex, count);
		}

		public void InsertRange(int startIndex, IEnumerable<Vec2> other)
		{
			Module1.InsertVec2Items(ref P, startIndex, other);
		}

		public void Offset(Vec2 offset)
		{
			for (int i = 0; i < P.Length; i++)
			{
				P[i].X += offset.X;
				P[i].Y += offset.Y;
			}
		}

		public void Round(int decimalDigits)
		{
			for (int i = 0; i < P.Length; i++)
			{
				P[i].Round(decimalDigits);
			}
		}

		/// <summary>
		/// Adds Z = 0 to each point; count and order are kept.
		/// </summary>
		public Points3 ToPoints3()
		{
			Points3 out3 = new Points3(P.Length);
			for (int i = 0; i < P.Length; i++)
			{
				out3.P[i].X = P[i].X;
				out3.P[i].Y = P[i].Y;
			}
			return out3;
		}

		/// <summary>
		/// Returns this instance and not a copy.
		/// </summary>
		public virtual Points2 GetPoints()
		{
			return this;
		}

		#region XmlSerialization
		public virtual void WriteXml(XmlWriter writer)
		{
			CytaDex.Serialization.VersionedRecord.Serialize(writer, this);
		}

		public virtual void ReadXml(XmlReader reader)
		{
			var pts = CytaDex.Serialization.VersionedRecord.DeserializePoints2(reader);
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
