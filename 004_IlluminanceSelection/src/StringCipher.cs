/*
 * Turns a plain string into Base64 ciphertext: the text is taken as UTF-8 bytes, a key is derived
 * from the passphrase with no salt, and the bytes are encrypted with Rijndael in CBC mode under
 * the class's initialization vector.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;
using System.Linq;

namespace IlluminanceSelection
{
    public static class StringCipher
    {
        private static readonly byte[] initVectorBytes = Encoding.ASCII.GetBytes("aienvlfoi93ufh71");
        private const int keysize = 256;

        public static string Encrypt(string plainText, string passPhrase)
        {
            byte[] plainTextBytes = Encoding.UTF8.GetBytes(plainText);
            PasswordDeriveBytes password = new PasswordDeriveBytes(passPhrase, null);

            // keysize is in bits, so 256 / 8 asks for a 32-byte key.
            byte[] keyBytes = password.GetBytes(keysize / 8);
            using (RijndaelManaged symmetricKey = new RijndaelManaged())
            {
                symmetricKey.Mode = CipherMode.CBC;
                using (ICryptoTransform encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes))
                {
                    using (MemoryStream memoryStream = new MemoryStream())
                    {
                        using (CryptoStream cryptoStream = new CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write))
                        {
                            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
                            // Writes the last padded block into memoryStream; reading the array
                            // before this would drop it.
                            cryptoStream.FlushFinalBlock();

                            return Convert.ToBase64String(memoryStream.ToArray());
                        }
                    }
                }
            }
        }
    }
}
