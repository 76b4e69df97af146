using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;

namespace CytaDex
{
    // The file layout: one record per line, each the UTF-8 byte count of the line (Int32), the
    // count of encrypted bytes (Int32), then the line encrypted on its own with the file's key
    // and IV (AES, zero padding).

    public partial class TextFileReader
    {
        private unsafe BinaryReader Reader => (BinaryReader)Module1.Attached(_fileStream);

        /// <summary>
        /// The next line, or null at the end of the file.
        /// </summary>
        public unsafe string ReadLine()
        {
            BinaryReader reader = Reader;
            if (reader == null || reader.BaseStream.Position >= reader.BaseStream.Length)
            {
                return null;
            }
            int length = reader.ReadInt32();
            byte[] cipher = reader.ReadBytes(reader.ReadInt32());
            byte[] plain = _decryptor.TransformFinalBlock(cipher, 0, cipher.Length);
            return Encoding.UTF8.GetString(plain, 0, length);
        }

        /// <summary>
        /// Every line left in the file.
        /// </summary>
        public List<string> ReadAllLines()
        {
            var lines = new List<string>();
            string line;
            while ((line = ReadLine()) != null)
            {
                lines.Add(line);
            }
            return lines;
        }

        /// <summary>
        /// Closes the file; later reads give null.
        /// </summary>
        public unsafe void Destruct()
        {
            if (_fileStream != null)
            {
                Reader?.Dispose();
                Module1.Detach(_fileStream);
                Module1.delete(_fileStream, 272);
                _fileStream = null;
            }
        }
    }

    public partial class TextFileWriter
    {
        /// <summary>
        /// Encrypts line and writes it as one record.
        /// </summary>
        public unsafe void EncryptAndWrite(string line)
        {
            var writer = (BinaryWriter)Module1.Attached(_fileStream);
            byte[] plain = Encoding.UTF8.GetBytes(line ?? "");
            byte[] cipher = _encryptor.TransformFinalBlock(plain, 0, plain.Length);
            writer.Write(plain.Length);
            writer.Write(cipher.Length);
            writer.Write(cipher);
        }

        /// <summary>
        /// Writes any text still buffered by Write as a last line, then closes the file.
        /// </summary>
        public unsafe void Destruct()
        {
            if (_fileStream != null)
            {
                if (_currentLine != null)
                {
                    WriteLine();
                }
                ((BinaryWriter)Module1.Attached(_fileStream))?.Dispose();
                Module1.Detach(_fileStream);
                Module1.delete(_fileStream, 264);
                _fileStream = null;
            }
        }
    }

    /// <summary>
    /// Native block of TextFileReader: a handle to the open file.
    /// </summary>
    public struct NativeReadStream
    {
        public IntPtr file;
    }

    /// <summary>
    /// Native block of TextFileWriter: a handle to the open file.
    /// </summary>
    public struct NativeWriteStream
    {
        public IntPtr file;
    }
}

internal partial class Module1
{
    /// <summary>
    /// Opens the file named by the ANSI string for reading. bufferKb is the buffer size in KB.
    /// </summary>
    static internal unsafe CytaDex.NativeReadStream* ConstructReadStream(CytaDex.NativeReadStream* p, sbyte* filename, int mode, int bufferKb, int binary)
    {
        var stream = new FileStream(new string(filename), FileMode.Open, FileAccess.Read, FileShare.Read, bufferKb * 1024);
        return Attach(p, new BinaryReader(stream));
    }

    /// <summary>
    /// Creates (or empties) the file named by the ANSI string for writing.
    /// </summary>
    static internal unsafe CytaDex.NativeWriteStream* ConstructWriteStream(CytaDex.NativeWriteStream* p, sbyte* filename, int mode, int bufferKb, int binary)
    {
        var stream = new FileStream(new string(filename), FileMode.Create, FileAccess.Write, FileShare.None, bufferKb * 1024);
        return Attach(p, new BinaryWriter(stream));
    }
}
