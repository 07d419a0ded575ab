/*
 * Encrypts strings with AES-128 in CBC mode, using a key and IV that are fixed for each instance,
 * and returns the result as Base64 text or writes it as raw bytes to a file. EncryptString and
 * DecryptBytes are the only places the cipher is configured, so both must keep the same key, IV,
 * sizes, mode and padding. Both public decrypt paths pass their output through SanitizeXmlString,
 * which removes the zero characters that zero padding leaves behind.
 */
using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
using System.IO;

namespace IXRARIX.BaseDesigner
{
    public class BaseEncrytion
    {
        // key expansion IMPORTANT these values can not be changed
        private byte[] mIV;
        private byte[] mKey;

        #region Constructors
        /// <summary>
        /// Every instance loads the same key and IV, so text encrypted by one instance can be
        /// decrypted by another.
        /// </summary>
        public BaseEncrytion()
        {
            InitCrypto();
        }
        #endregion


        /// <summary>
        /// Null input returns an empty string; otherwise the ciphertext is Base64-encoded so it can
        /// be stored as text and reversed by FromEncryptedString.
        /// </summary>
        public string ToEncryptedString(string content)
        {
            string returnValue = "";
            if ((content) != null)
            {
                returnValue = Convert.ToBase64String(EncryptString(content));
            }
            return returnValue;

        }

        /// <summary>
        /// An empty input returns an empty string without using the cipher; text that is not valid
        /// Base64 makes Convert.FromBase64String throw.
        /// </summary>
        public string FromEncryptedString(string content)
        {
            if ((content.Length > 0))
            {
                byte[] bytes = Convert.FromBase64String(content);
                string returnValue = DecryptBytes(bytes);
                returnValue = SanitizeXmlString(returnValue);
                return returnValue;
            }
            return "";
        }

        /// <summary>
        /// Writes raw ciphertext, not Base64, so only FromEncryptedFile can read the file back. A
        /// failure while creating the parent directory is rethrown as a plain Exception with a
        /// fixed message prefix; otherwise the method returns true or the write throws.
        /// </summary>
        public bool ToEncryptedFile(string content, string fileName)
        {
            byte[] bytes = null;
            try
            {
                string DirName = Path.GetDirectoryName(fileName);
                if (!(Directory.Exists(DirName)))
                    Directory.CreateDirectory(DirName);
            }
            catch (Exception ex)
            {
                throw new Exception("Cannot encryt file. " + ex.Message);
            }

            bytes = EncryptString(content);
            using (BinaryWriter bw = new BinaryWriter(File.Open(fileName, FileMode.Create)))
            {
                bw.Write(bytes);
                bw.Close();
            }
            return true;
        }

        public string FromEncryptedFile(string fileName)
        {
            byte[] utf8Bytes = Encoding.Default.GetBytes(fileName);
            fileName = Encoding.UTF8.GetString(utf8Bytes);
            byte[] bytes = File.ReadAllBytes(fileName);
            string returnValue = DecryptBytes(bytes);
            return SanitizeXmlString(returnValue);
        }

        /// <summary>
        /// Keeps only the characters IsLegalXmlChar accepts, so "ab" followed by two zero
        /// characters comes back as "ab". Null input throws ArgumentNullException.
        /// </summary>
        public string SanitizeXmlString(string xml)
        {
            if (xml == null)
            {
                throw new ArgumentNullException("xml data is null");
            }

            StringBuilder buffer = new StringBuilder(xml.Length);
            string strLocalString = xml;
            for (int i = 0; (i < strLocalString.Length); i++)
            {
                char ch = strLocalString[i];
                if (IsLegalXmlChar(ch))
                {
                    buffer.Append(ch);
                }
            }
            return buffer.ToString();
        }

        /// <summary>
        /// Accepts 9, 10, 13, 32 to 55295, 57344 to 65533 and 65536 to 1114111. Callers pass a
        /// char, so the last range is never reached: surrogate halves, 65534 and 65535 are all
        /// dropped, which also removes any character stored as a surrogate pair.
        /// </summary>
        private bool IsLegalXmlChar(int character)
        {
            return !(((character != 9)
                && ((character != 10)
                && ((character != 13)
                && (((character < 32)
                || ((character > 55295)
                && ((character < 57344)
                || ((character > 65533)
                && ((character < 65536)
                || (character > 1114111)))))))))));
        }

        // IV and key are placeholders; supply the real values.
        private void InitCrypto()
        {
            // Both arrays are 16 bytes to match the 128-bit key and block sizes set in
            // EncryptString and DecryptBytes.
            mIV = new byte[16];
            mIV[0] = (byte)0; mIV[1] = (byte)0; mIV[2] = (byte)0; mIV[3] = (byte)0;
            mIV[4] = (byte)0; mIV[5] = (byte)0; mIV[6] = (byte)0; mIV[7] = (byte)0;
            mIV[8] = (byte)0; mIV[9] = (byte)0; mIV[10] = (byte)0; mIV[11] = (byte)0;
            mIV[12] = (byte)0; mIV[13] = (byte)0; mIV[14] = (byte)0; mIV[15] = (byte)0;


            mKey = new byte[16];
            mKey[0] = (byte)0; mKey[1] = (byte)0; mKey[2] = (byte)0; mKey[3] = (byte)0;
            mKey[4] = (byte)0; mKey[5] = (byte)0; mKey[6] = (byte)0; mKey[7] = (byte)0;
            mKey[8] = (byte)0; mKey[9] = (byte)0; mKey[10] = (byte)0; mKey[11] = (byte)0;
            mKey[12] = (byte)0; mKey[13] = (byte)0; mKey[14] = (byte)0; mKey[15] = (byte)0;

        }

        /// <summary>
        /// Because the key and IV are fixed, the same plaintext always produces the same
        /// ciphertext. The StreamWriter encodes the text as UTF-8, and zero padding fills the last
        /// block: 20 bytes become 32, while exactly 16 stay 16.
        /// </summary>
        private byte[] EncryptString(string plainText)
        {
            byte[] returnValue;
            using (RijndaelManaged aesAlgorithm = new RijndaelManaged())
            {
                aesAlgorithm.Padding = PaddingMode.Zeros;
                aesAlgorithm.BlockSize = 128;
                aesAlgorithm.KeySize = 128;
                aesAlgorithm.Mode = CipherMode.CBC;
                // Key and IV are set after BlockSize and KeySize, because changing either size
                // discards any key or IV already assigned.
                aesAlgorithm.Key = mKey;
                aesAlgorithm.IV = mIV;

                // Create an encryptor to perform the stream transform.
                ICryptoTransform encryptor = aesAlgorithm.CreateEncryptor(aesAlgorithm.Key, aesAlgorithm.IV);
                using (MemoryStream ms = new MemoryStream())
                {
                    using (CryptoStream cs = new CryptoStream(ms, encryptor, CryptoStreamMode.Write))
                    {
                        using (StreamWriter s = new StreamWriter(cs))
                        {
                            s.Write(plainText);
                        }

                        // The array is read only after the StreamWriter is disposed, since
                        // disposing it closes the CryptoStream and flushes the final block;
                        // ToArray still works on a closed MemoryStream.
                        returnValue = ms.ToArray();
                    }
                }
            }
            return returnValue;
        }

        /// <summary>
        /// PaddingMode.Zeros does not strip padding on decrypt, so the string can end with zero
        /// characters; the public callers remove them.
        /// </summary>
        private string DecryptBytes(byte[] cipherBytes)
        {
            string returnValue = null;

            // Create an RijndaelManaged object
            // with the specified key and IV.
            using (RijndaelManaged aesAlgorithm = new RijndaelManaged())
            {
                aesAlgorithm.Padding = PaddingMode.Zeros;
                aesAlgorithm.BlockSize = 128;
                aesAlgorithm.KeySize = 128;
                aesAlgorithm.Mode = CipherMode.CBC;
                aesAlgorithm.Key = mKey;
                aesAlgorithm.IV = mIV;
                // Create a decrytor to perform the stream transform.
                ICryptoTransform decryptor = aesAlgorithm.CreateDecryptor(aesAlgorithm.Key, aesAlgorithm.IV);

                // Create the streams used for decryption.
                using (MemoryStream msDecrypt = new System.IO.MemoryStream(cipherBytes))
                {
                    using (CryptoStream csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
                    {
                        using (StreamReader srDecrypt = new StreamReader(csDecrypt))
                        {
                            // Read the decrytoed bytes from the decrytoing stream
                            // and place them in a string.
                            returnValue = srDecrypt.ReadToEnd();
                        }
                    }
                }
            }

            return returnValue;
        }
    }
}
