using System;
using System.Globalization;
using System.Xml;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex.Serialization
{
	/// <summary>
	/// Work buffers shared by every encoder: raw holds the encoded bytes, compressed the LZ4 block.
	/// Both grow as needed and are guarded by Buffers.sync while in use.
	/// </summary>
	public static class Buffers
	{
		public static byte[] raw = new byte[1024];
		public static byte[] compressed = new byte[1024];
		internal static readonly object sync = new object();

		internal static void EnsureRaw(int length)
		{
			if (raw.Length < length)
			{
				raw = new byte[Math.Max(length, raw.Length * 2)];
			}
		}
	}

	/// <summary>
	/// The XML form shared by all point and index lists: attributes v (format version), n (item
	/// count), fp (full precision), c (LZ4 compressed) and len (encoded byte count), and the
	/// encoded bytes as base64 text. Buffers of 512 bytes or more are compressed when that makes
	/// them shorter.
	/// </summary>
	internal static class Envelope
	{
		internal const int FormatVersion = 1;
		internal const int CompressThreshold = 512;

		internal static unsafe void Write(XmlWriter writer, int count, bool fullPrecision, int length)
		{
			int stored = length;
			bool compressed = length >= CompressThreshold && Module1.TryCompressBuffer(&stored);
			writer.WriteAttributeString("v", FormatVersion.ToString(CultureInfo.InvariantCulture));
			writer.WriteAttributeString("n", count.ToString(CultureInfo.InvariantCulture));
			writer.WriteAttributeString("fp", fullPrecision ? "1" : "0");
			writer.WriteAttributeString("c", compressed ? "1" : "0");
			writer.WriteAttributeString("len", length.ToString(CultureInfo.InvariantCulture));
			writer.WriteBase64(compressed ? Buffers.compressed : Buffers.raw, 0, stored);
		}

		/// <summary>
		/// Reads the element the reader stands on and moves past it; the bytes come back in
		/// Buffers.raw.
		/// </summary>
		internal static void Read(XmlReader reader, out int count, out bool fullPrecision)
		{
			reader.MoveToContent();
			Context.version = int.Parse(reader.GetAttribute("v"), CultureInfo.InvariantCulture);
			count = int.Parse(reader.GetAttribute("n"), CultureInfo.InvariantCulture);
			fullPrecision = reader.GetAttribute("fp") == "1";
			bool compressed = reader.GetAttribute("c") == "1";
			int length = int.Parse(reader.GetAttribute("len"), CultureInfo.InvariantCulture);
			byte[] data = Convert.FromBase64String(reader.ReadElementContentAsString());
			Buffers.EnsureRaw(length);
			if (compressed)
			{
				LZ4.LZ4Codec.Decode(data, 0, data.Length, Buffers.raw, 0, length, true);
			}
			else
			{
				Buffer.BlockCopy(data, 0, Buffers.raw, 0, length);
			}
		}
	}

	/// <summary>
	/// Encoder of Points3: X, Y, Z per point as doubles with full precision, else as floats.
	/// </summary>
	public static class Points3Codec
	{
		public static int MaxEncodedSize(Points3 obj)
		{
			return obj.P.Length * (obj.SerializeFullPrecision ? 24 : 12);
		}

		public static unsafe byte* Encode(Points3 obj, byte* buf)
		{
			foreach (Vec3 p in obj.P)
			{
				buf = Points2Codec.Put(buf, p.X, obj.SerializeFullPrecision);
				buf = Points2Codec.Put(buf, p.Y, obj.SerializeFullPrecision);
				buf = Points2Codec.Put(buf, p.Z, obj.SerializeFullPrecision);
			}
			return buf;
		}

		public static unsafe void Decode(Points3 obj, byte* buf, int count)
		{
			obj.P = new Vec3[count];
			for (int i = 0; i < count; i++)
			{
				obj.P[i].X = Points2Codec.Get(ref buf, obj.SerializeFullPrecision);
				obj.P[i].Y = Points2Codec.Get(ref buf, obj.SerializeFullPrecision);
				obj.P[i].Z = Points2Codec.Get(ref buf, obj.SerializeFullPrecision);
			}
		}
	}

	/// <summary>
	/// Encoder of Points2, laid out as Points3Codec without Z.
	/// </summary>
	public static class Points2Codec
	{
		internal static unsafe byte* Put(byte* buf, double value, bool fullPrecision)
		{
			if (fullPrecision)
			{
				*(double*)buf = value;
				return buf + 8;
			}
			*(float*)buf = (float)value;
			return buf + 4;
		}

		internal static unsafe double Get(ref byte* buf, bool fullPrecision)
		{
			double value;
			if (fullPrecision)
			{
				value = *(double*)buf;
				buf += 8;
			}
			else
			{
				value = *(float*)buf;
				buf += 4;
			}
			return value;
		}

		public static int MaxEncodedSize(Points2 obj)
		{
			return obj.P.Length * (obj.SerializeFullPrecision ? 16 : 8);
		}

		public static unsafe byte* Encode(Points2 obj, byte* buf)
		{
			foreach (Vec2 p in obj.P)
			{
				buf = Put(buf, p.X, obj.SerializeFullPrecision);
				buf = Put(buf, p.Y, obj.SerializeFullPrecision);
			}
			return buf;
		}

		public static unsafe void Decode(Points2 obj, byte* buf, int count)
		{
			obj.P = new Vec2[count];
			for (int i = 0; i < count; i++)
			{
				obj.P[i].X = Get(ref buf, obj.SerializeFullPrecision);
				obj.P[i].Y = Get(ref buf, obj.SerializeFullPrecision);
			}
		}
	}

	/// <summary>
	/// Encoder of Points1, one value per item.
	/// </summary>
	public static class Points1Codec
	{
		public static int MaxEncodedSize(Points1 obj)
		{
			return obj.V.Length * (obj.SerializeFullPrecision ? 8 : 4);
		}

		public static unsafe byte* Encode(Points1 obj, byte* buf)
		{
			foreach (double v in obj.V)
			{
				buf = Points2Codec.Put(buf, v, obj.SerializeFullPrecision);
			}
			return buf;
		}

		public static unsafe void Decode(Points1 obj, byte* buf, int count)
		{
			obj.V = new double[count];
			for (int i = 0; i < count; i++)
			{
				obj.V[i] = Points2Codec.Get(ref buf, obj.SerializeFullPrecision);
			}
		}
	}

	/// <summary>
	/// XML form of Points3 and Points2.
	/// </summary>
	public static class VersionedRecord
	{
		public static unsafe void Serialize(XmlWriter writer, Points3 obj)
		{
			lock (Buffers.sync)
			{
				int size = Module1.GetMaxEncodedSize(obj);
				Buffers.EnsureRaw(size);
				int length;
				fixed (byte* buf = Buffers.raw)
				{
					length = (int)(Module1.EncodePoints(obj, buf) - buf);
				}
				Envelope.Write(writer, obj.P.Length, obj.SerializeFullPrecision, length);
			}
		}

		public static unsafe Points3 Deserialize(XmlReader reader)
		{
			lock (Buffers.sync)
			{
				Envelope.Read(reader, out int count, out bool fullPrecision);
				var obj = new Points3 { SerializeFullPrecision = fullPrecision };
				fixed (byte* buf = Buffers.raw)
				{
					Module1.DecodePoints(obj, buf, count);
				}
				return obj;
			}
		}

		public static unsafe void Serialize(XmlWriter writer, Points2 obj)
		{
			lock (Buffers.sync)
			{
				int size = Module1.GetMaxEncodedSize(obj);
				Buffers.EnsureRaw(size);
				int length;
				fixed (byte* buf = Buffers.raw)
				{
					length = (int)(Module1.EncodePoints(obj, buf) - buf);
				}
				Envelope.Write(writer, obj.P.Length, obj.SerializeFullPrecision, length);
			}
		}

		public static unsafe Points2 DeserializePoints2(XmlReader reader)
		{
			lock (Buffers.sync)
			{
				Envelope.Read(reader, out int count, out bool fullPrecision);
				var obj = new Points2 { SerializeFullPrecision = fullPrecision };
				fixed (byte* buf = Buffers.raw)
				{
					Module1.DecodePoints(obj, buf, count);
				}
				return obj;
			}
		}
	}

	/// <summary>
	/// XML form of Points1.
	/// </summary>
	public static class VersionedPayload
	{
		public static unsafe void Serialize(XmlWriter writer, Points1 obj)
		{
			lock (Buffers.sync)
			{
				Buffers.EnsureRaw(Module1.GetMaxEncodedSize(obj));
				int length;
				fixed (byte* buf = Buffers.raw)
				{
					length = (int)(Module1.EncodePoints(obj, buf) - buf);
				}
				Envelope.Write(writer, obj.V.Length, obj.SerializeFullPrecision, length);
			}
		}

		public static unsafe Points1 Deserialize(XmlReader reader)
		{
			lock (Buffers.sync)
			{
				Envelope.Read(reader, out int count, out bool fullPrecision);
				var obj = new Points1 { SerializeFullPrecision = fullPrecision };
				fixed (byte* buf = Buffers.raw)
				{
					Module1.DecodePoints(obj, buf, count);
				}
				return obj;
			}
		}
	}

	/// <summary>
	/// XML form of Indices: the integers as they are, 4 bytes each.
	/// </summary>
	public static class VersionedHeader
	{
		public static void Serialize(XmlWriter writer, Indices obj)
		{
			lock (Buffers.sync)
			{
				int length = obj.I.Length * 4;
				Buffers.EnsureRaw(length);
				Buffer.BlockCopy(obj.I, 0, Buffers.raw, 0, length);
				Envelope.Write(writer, obj.I.Length, true, length);
			}
		}

		public static Indices Deserialize(XmlReader reader)
		{
			lock (Buffers.sync)
			{
				Envelope.Read(reader, out int count, out bool fullPrecision);
				var obj = new Indices(count);
				Buffer.BlockCopy(Buffers.raw, 0, obj.I, 0, count * 4);
				return obj;
			}
		}
	}
}
