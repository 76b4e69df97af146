// Stand-in for the lz4net package's LZ4.LZ4Codec (not served by NuGet). Only the members this
// program calls; the block work is handed on to K4os.Compression.LZ4.
using System;

namespace LZ4
{
	public static class LZ4Codec
	{
		public static int MaximumOutputLength(int inputLength)
		{
			return K4os.Compression.LZ4.LZ4Codec.MaximumOutputSize(inputLength);
		}

		/// <summary>
		/// Compresses a block; returns the compressed length, or 0 or less when output is too small.
		/// </summary>
		public static int Encode(byte[] input, int inputOffset, int inputLength, byte[] output, int outputOffset, int outputLength)
		{
			return K4os.Compression.LZ4.LZ4Codec.Encode(input, inputOffset, inputLength, output, outputOffset, outputLength);
		}

		/// <summary>
		/// Decompresses a block; returns the decompressed length. With knownOutputLength the result
		/// must fill outputLength exactly.
		/// </summary>
		public static int Decode(byte[] input, int inputOffset, int inputLength, byte[] output, int outputOffset, int outputLength, bool knownOutputLength = false)
		{
			int length = K4os.Compression.LZ4.LZ4Codec.Decode(input, inputOffset, inputLength, output, outputOffset, outputLength);
			if (length < 0 || (knownOutputLength && length != outputLength))
			{
				throw new ArgumentException("LZ4 block is corrupted, or the output length is wrong");
			}
			return length;
		}

		/// <summary>
		/// Compresses into a self-describing block: the original length, the stored length
		/// (equal to it when the data did not shrink and is kept raw), then the bytes.
		/// </summary>
		public static byte[] Wrap(byte[] input, int inputOffset, int inputLength)
		{
			byte[] buffer = new byte[MaximumOutputLength(inputLength)];
			int length = Encode(input, inputOffset, inputLength, buffer, 0, buffer.Length);
			bool compressed = length > 0 && length < inputLength;
			int stored = compressed ? length : inputLength;
			byte[] result = new byte[8 + stored];
			BitConverter.GetBytes(inputLength).CopyTo(result, 0);
			BitConverter.GetBytes(stored).CopyTo(result, 4);
			Buffer.BlockCopy(compressed ? buffer : input, compressed ? 0 : inputOffset, result, 8, stored);
			return result;
		}

		public static byte[] Wrap(byte[] input)
		{
			return Wrap(input, 0, input.Length);
		}

		/// <summary>
		/// Reverses Wrap.
		/// </summary>
		public static byte[] Unwrap(byte[] input, int inputOffset = 0)
		{
			int length = BitConverter.ToInt32(input, inputOffset);
			int stored = BitConverter.ToInt32(input, inputOffset + 4);
			byte[] result = new byte[length];
			if (stored == length)
			{
				Buffer.BlockCopy(input, inputOffset + 8, result, 0, length);
			}
			else
			{
				Decode(input, inputOffset + 8, stored, result, 0, length, true);
			}
			return result;
		}
	}
}
