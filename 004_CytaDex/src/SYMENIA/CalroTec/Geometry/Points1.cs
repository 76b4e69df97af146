using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// Holds 1D values in a plain array. Like Points3, the editing methods replace V by ref,
	/// so references held from before go stale.
	/// </summary>
	[Serializable]
	public class Points1 : IXmlSerializable
	{
		public double[] V;
		public bool SerializeFullPrecision;

		/// <summary>
		/// With copy false the caller's array is shared until a resizing call replaces it.
		/// </summary>
		public Points1(double[] points, bool copy)
		{
			SerializeFullPrecision = false;
			if (copy)
			{
				this.V = new double[points.Length];
				points.CopyTo(this.V, 0);
			}
			else
			{
				this.V = points;
			}
		}

		public Points1(ICollection<double> other)
		{
			SerializeFullPrecision = false;
			this.V = new double[other.Count];
			other.CopyTo(this.V, 0);
		}

		/// <summary>
		/// Copies the values and keeps the source's precision flag. The other constructors set it
		/// to false.
		/// </summary>
		public Points1(Points1 other)
		{
			SerializeFullPrecision = false;
			this.V = new double[other.V.Length];
			other.V.CopyTo(this.V, 0);
			this.SerializeFullPrecision = other.SerializeFullPrecision;
		}

		/// <summary>
		/// Count is capacity straight away, with every value starting at zero.
		/// </summary>
		public Points1(int capacity)
		{
			SerializeFullPrecision = false;
			this.V = new double[capacity];
		}

		public Points1()
		{
			SerializeFullPrecision = false;
			this.V = new double[0];
		}

		public void AddRange(IEnumerable<double> other)
		{
			Module1.AppendDoubleItems(ref this.V, other);
		}

		public void RemoveRange(int startIndex, int count)
		{
			Module1.RemoveDoubleRange(ref this.V, startIndex, count);
		}

		public void InsertRange(int startIndex, IEnumerable<double> other)
		{
			Module1.InsertDoubleItems(ref this.V, startIndex, other);
		}

		public int Count
		{
			get { return this.V.Length; }
		}

		public double this[int ind]
		{
			get { return this.V[ind]; }
			set { this.V[ind] = value; }
		}

		#region XmlSerialization
		public virtual void WriteXml(XmlWriter writer)
		{
			CytaDex.Serialization.VersionedPayload.Serialize(writer, this);
		}

		/// <summary>
		/// Replaces V and the flag from the deserialized object, so old references to V
		/// are left detached.
		/// </summary>
		public virtual void ReadXml(XmlReader reader)
		{
			var pts = CytaDex.Serialization.VersionedPayload.Deserialize(reader);
            V = pts.V;
			SerializeFullPrecision = pts.SerializeFullPrecision;
		}

		public virtual XmlSchema GetSchema()
		{
			return null;
		}
        #endregion
    }
}
