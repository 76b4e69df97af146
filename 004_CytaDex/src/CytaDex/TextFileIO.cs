using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Cryptography;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
    #region TextFileReader
    /// <summary>
    /// TextFileReader implements IO for text files that are AES encrypted
    /// </summary>
    public partial class TextFileReader : IDisposable
    {
        // Instance fields
        private unsafe NativeReadStream* _fileStream;
        private ICryptoTransform _decryptor;


        /// <summary>
        /// Constructor which opens the file for reading and created the decryptor algorithm shape.
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="key"></param>
        /// <param name="iv"></param>
        public unsafe TextFileReader(string filename, byte[] key, byte[] iv)
        {
            // Create the C# decryptor
            Aes aes = Aes.Create();
            // The Aes setters reject a key that is not 16, 24 or 32 bytes and an IV that is not 16
            // bytes, throwing CryptographicException.
            aes.Key = key;
            aes.IV = iv;
            // Must match the writer's padding. With Zeros, the last block is filled out with zero
            // bytes, and decryption leaves them in place.
            aes.Padding = PaddingMode.Zeros;

            _decryptor = aes.CreateDecryptor(aes.Key, aes.IV);
            // The native constructor takes an ANSI string. The finally block frees this buffer
            // whether or not construction throws.
            IntPtr fnPtr = Marshal.StringToHGlobalAnsi(filename);

            try
            {
                NativeReadStream* memory = (NativeReadStream*)Module1.@new(272);
                NativeReadStream* stream = null;
                bool constructed = false;

                try
                {
                    if (memory != null)
                    {
                        stream = Module1.ConstructReadStream(memory, (sbyte*)fnPtr.ToPointer(), 1, 64, 1);
                    }

                    // Reached only if ConstructReadStream returned. On an exception, the finally
                    // block below deletes the 272-byte block so it is not leaked.
                    constructed = true;
                }
                finally
                {
                    if (!constructed)
                    {
                        Module1.delete(memory, 272);
                    }
                }

                _fileStream = stream;
            }
            finally
            {
                Marshal.FreeHGlobal(fnPtr);
            }

            // Keeps this object alive until the native construction above has finished.
            GC.KeepAlive(this);
        }


        //-------------------------------------------------------------------
        // Standard Object Destruct/Dispose to clean up managed code wrapper
        //-------------------------------------------------------------------

        
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
            Destruct();
		}

        ~TextFileReader()
        {
            Dispose(false);
        }

		public void Dispose()
        {
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }
    }
    #endregion



    #region TextFileWriter
    /// <summary>
    /// TextFileWriter implements IO for writing text files 
    /// </summary>
    public partial class TextFileWriter : IDisposable
    {
        // File IO instance fields
        private unsafe NativeWriteStream* _fileStream;
        /// <summary>
        /// Text buffered by Write until the next WriteLine. Null means nothing is pending.
        /// </summary>
        private string _currentLine;

        // Encryption instance fields
        private ICryptoTransform _encryptor;


        /// <summary>
        /// Constructor which opens the file for writing and created the encryptor algorithm shape.
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="key"></param>
        /// <param name="iv"></param>
        public unsafe TextFileWriter(string filename, byte[] key, byte[] iv)
        {
            // Create the C# encryptor
            Aes aes = Aes.Create();
            aes.Key = key;
            aes.IV = iv;
            // Must match the reader's padding so both sides agree on the final block.
            aes.Padding = PaddingMode.Zeros;

            _encryptor = aes.CreateEncryptor(aes.Key, aes.IV);
            _currentLine = null;
            // The ANSI copy is freed in the outer finally, even if construction throws.
            IntPtr fnPtr = Marshal.StringToHGlobalAnsi(filename);

            try
            {
                NativeWriteStream* memory = (NativeWriteStream*)Module1.@new(264);
                NativeWriteStream* stream = null;
                bool constructed = false;

                try
                {
                    if (memory != null)
                    {
                        stream = Module1.ConstructWriteStream(memory, (sbyte*)fnPtr.ToPointer(), 2, 64, 1);
                    }

                    // Reached only if ConstructWriteStream returned. Otherwise the 264-byte block
                    // is deleted in the finally.
                    constructed = true;
                }
                finally
                {
                    if (!constructed)
                    {
                        Module1.delete(memory, 264);
                    }
                }

                _fileStream = stream;
            }
            finally
            {
                Marshal.FreeHGlobal(fnPtr);
            }

            GC.KeepAlive(this);
        }


        /// <summary>
        /// Writes the current buffer with a line break (new line)
        /// </summary>
        public void WriteLine()
        {
            if (_currentLine != null)
            {
                // Each piece between Environment.NewLine markers becomes its own encrypted record.
                // For example, Write("a") then Write("b\r\nc") followed by WriteLine() on Windows
                // writes "ab" and "c".
                foreach (string block in _currentLine.Split(new string[] { Environment.NewLine }, StringSplitOptions.None))
                {
                    EncryptAndWrite(block);
                }

                _currentLine = null;
            }
            else
            {
                // With nothing buffered, an empty line is still written as one record.
                EncryptAndWrite("");
            }
        }


        /// <summary>
        /// Writes the line and sends new line character
        /// </summary>
        /// <param name="line"></param>
        public void WriteLine(string line)
        {
            string block;

            if (_currentLine != null)
            {
                // Buffered text comes first. If line is null here, concatenation treats it as
                // empty, but with no buffer a null line makes Split throw NullReferenceException.
                block = _currentLine + line;
                _currentLine = null;
            }
            else
            {
                block = line;
            }

            // StringSplitOptions.None keeps empty pieces, so "x\r\n" writes "x" and then an empty
            // record.
            foreach (string lin in block.Split(new string[] { Environment.NewLine }, StringSplitOptions.None))
            {
                EncryptAndWrite(lin);
            }
        }


        /// <summary>
        /// Write out a chunk of data without appending a new line
        /// </summary>
        /// <param name="line"></param>
        public void Write(string line)
        {
            if (_currentLine != null)
            {
                // Nothing is written until WriteLine. A null line leaves the buffer unchanged.
                _currentLine = _currentLine + line;
            }
            else
            {
                _currentLine = line;
            }
        }


        //-------------------------------------------------------------------
        // Standard Object Destruct/Dispose to clean up managed code wrapper
        //-------------------------------------------------------------------

        
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
            Destruct();
		}

        ~TextFileWriter()
        {
            // the encryptor may be finalized already: text still buffered by Write is dropped
            _currentLine = null;
            Dispose(false);
        }

		public void Dispose()
        {
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }
    }
    #endregion


    #region EncryptedFilesManager
    /// <summary>
    /// EncryptedFilesManager manages access to common items like Initialization Vectors and Encryption keys
    /// </summary>
    public class EncryptedFilesManager : IDisposable
    {
        // Instance fields
        private string _filename;
        private string _path;

        private byte[] _publicKey;
        private byte[] _privateKey;
        private byte[] _symmetricKey;

        /// <summary>
        /// Maps a file name to its IV. The entries are kept sorted by name, so GetFileNames lists
        /// them in that order.
        /// </summary>
        private SortedDictionary<string, byte[]> _files;



        public EncryptedFilesManager(string filename, string publicKey, string privateKey, string path)
        {
            _filename = filename;
            _path = path;

            if (publicKey != null)
            {
                // Throws FormatException if the text is not valid Base64. A null argument leaves
                // the field null.
                _publicKey = Convert.FromBase64String(publicKey);
            }

            if (privateKey != null)
            {
                _privateKey = Convert.FromBase64String(privateKey);
            }

            _files = new SortedDictionary<string, byte[]>();

            Aes aes = Aes.Create();
            // A new random AES key is drawn per instance. Every reader and writer from this
            // manager uses it, so files read back only with the key of the manager that wrote
            // them.
            _symmetricKey = aes.Key;
        }


        /// <summary>
        /// Return a text file writer with the file encrypted
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public TextFileWriter GetTextFileWriter(string filename)
        {
            // The first request for a name draws a random IV and keeps it. Later writers for that
            // name reuse it, so a reader gets the same key and IV.
            if (!_files.ContainsKey(filename))
            {
                Aes aes = Aes.Create();
                _files.Add(filename, aes.IV);
            }

            // The name is joined with a backslash, so _path "out" and "a.txt" give "out\a.txt".
            return new TextFileWriter(_path + "\\" + filename, _symmetricKey, _files[filename]);
        }



        /// <summary>
        /// Return a text file reader with the file encrypted/decrypted
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public TextFileReader GetTextFileReader(string filename)
        {
            // Only names already passed to GetTextFileWriter on this instance are known. Any other
            // name returns null, which callers must check.
            if (!_files.ContainsKey(filename))
            { 
                // File does not exist in our collection

                return null;
            }

            return new TextFileReader(_path + "\\" + filename, _symmetricKey, _files[filename]);
        }


        /// <summary>
        /// Return a list of the files in this project
        /// </summary>
        /// <returns></returns>
        public List<string> GetFileNames()
        {
            return new List<string>(_files.Keys);
        }


        public static void GenerateKeyPair(int keyLength, ref string privateKey, ref string publicKey)
        {
            // keyLength is in bits. An unsupported size makes the provider throw
            // CryptographicException.
            RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(keyLength);

            // true exports the private parameters as well. The public blob below carries only the
            // public ones. Both are Base64 text, the form the constructor decodes.
            privateKey = Convert.ToBase64String(rsa.ExportCspBlob(true));
            publicKey = Convert.ToBase64String(rsa.ExportCspBlob(false));
        }


        //-------------------------------------------------------------------
        // Standard Object Dispose to clean up managed code wrapper
        //-------------------------------------------------------------------

        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) {
		}

		public void Dispose()
        {
	        Dispose(true);
	        GC.SuppressFinalize(this);
        }
    }
    #endregion
}
