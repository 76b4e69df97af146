/*
 * Encrypt and Decrypt share Run_, which derives the key and runs the cipher once over the whole
 * input. The hex code is the only link between the two calls: the IV that Encrypt draws must come
 * back unchanged to Decrypt.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using Org.BouncyCastle.Crypto.Engines;
using Org.BouncyCastle.Crypto.Modes;
using Org.BouncyCastle.Crypto.Paddings;
using Org.BouncyCastle.Crypto.Parameters;

namespace Prinotec
{
    /// <summary>
    /// Blowfish (CBC, PKCS7) over UTF-8 text. The key is the SHA-256 of the password; the code is
    /// the random 8-byte IV in hex; the cipher text is base64.
    /// </summary>
    internal static class BlowFish
    {
        internal static string Encrypt(string plain, string password, out string code)
        {
            var iv = new byte[8];
            using (var rng = RandomNumberGenerator.Create())
                rng.GetBytes(iv);
            // BitConverter writes bytes as "0A-1B-…". Dropping the dashes leaves 16 uppercase hex
            // digits, two per byte.
            code = BitConverter.ToString(iv).Replace("-", "");
            return Convert.ToBase64String(Run_(true, Encoding.UTF8.GetBytes(plain), password, iv));
        }

        internal static string Decrypt(string cipher, string code, string password)
        {
            var iv = new byte[8];
            // Only the first 16 hex digits are read. A shorter code makes Substring throw, and
            // anything past 16 digits is ignored.
            for (int i = 0; i < 8; i++)
                iv[i] = Convert.ToByte(code.Substring(2 * i, 2), 16);
            return Encoding.UTF8.GetString(Run_(false, Convert.FromBase64String(cipher), password, iv));
        }

        private static byte[] Run_(bool encrypt, byte[] input, string password, byte[] iv)
        {
            byte[] key;
            using (var sha = SHA256.Create())
                key = sha.ComputeHash(Encoding.UTF8.GetBytes(password));
            // Padding fills out the 8-byte block, so 5 plain bytes become 8 and 8 become 16.
            var cipher = new PaddedBufferedBlockCipher(new CbcBlockCipher(new BlowfishEngine()), new Pkcs7Padding());
            cipher.Init(encrypt, new ParametersWithIV(new KeyParameter(key), iv));
            return cipher.DoFinal(input);
        }
    }
}
