// Stand-in for the lz4net package's LZ4.LZ4Stream (not served by NuGet). Only the members this
// program calls; the frame work is handed on to K4os.Compression.LZ4.Streams.
using System;
using System.IO;
using K4os.Compression.LZ4;
using K4os.Compression.LZ4.Streams;

namespace LZ4
{
	public enum LZ4StreamMode
	{
		Compress,
		Decompress
	}

	[Flags]
	public enum LZ4StreamFlags
	{
		None = 0,
		InteractiveRead = 1,
		HighCompression = 2,
		IsolateInnerStream = 4,
		Default = None
	}

	/// <summary>
	/// A compressing or decompressing stream over innerStream. With IsolateInnerStream the inner
	/// stream stays open when this one is disposed.
	/// </summary>
	public class LZ4Stream : Stream
	{
		private readonly Stream _stream;
		private readonly LZ4StreamMode _mode;

		public LZ4Stream(Stream innerStream, LZ4StreamMode compressionMode, LZ4StreamFlags compressionFlags = LZ4StreamFlags.Default, int blockSize = 1024 * 1024)
		{
			_mode = compressionMode;
			bool leaveOpen = (compressionFlags & LZ4StreamFlags.IsolateInnerStream) != 0;
			if (compressionMode == LZ4StreamMode.Compress)
			{
				var settings = new LZ4EncoderSettings
				{
					BlockSize = blockSize,
					CompressionLevel = (compressionFlags & LZ4StreamFlags.HighCompression) != 0 ? LZ4Level.L09_HC : LZ4Level.L00_FAST
				};
				_stream = K4os.Compression.LZ4.Streams.LZ4Stream.Encode(innerStream, settings, leaveOpen);
			}
			else
			{
				_stream = K4os.Compression.LZ4.Streams.LZ4Stream.Decode(innerStream, new LZ4DecoderSettings(), leaveOpen);
			}
		}

		public override bool CanRead => _mode == LZ4StreamMode.Decompress;
		public override bool CanSeek => false;
		public override bool CanWrite => _mode == LZ4StreamMode.Compress;
		public override long Length => throw new NotSupportedException();

		public override long Position
		{
			get => _stream.Position;
			set => throw new NotSupportedException();
		}

		public override void Flush() => _stream.Flush();
		public override int Read(byte[] buffer, int offset, int count) => _stream.Read(buffer, offset, count);
		public override int ReadByte() => _stream.ReadByte();
		public override void Write(byte[] buffer, int offset, int count) => _stream.Write(buffer, offset, count);
		public override void WriteByte(byte value) => _stream.WriteByte(value);
		public override long Seek(long offset, SeekOrigin origin) => throw new NotSupportedException();
		public override void SetLength(long value) => throw new NotSupportedException();

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				_stream.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}
