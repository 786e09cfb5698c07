/*
 * Encrypts UTF-8 text with DES, using the key string's ASCII bytes as both key and IV, and returns
 * Base64; Decrypt reverses this with the same key.
 */
using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
using System.IO;

namespace RalleRia
{
    internal class WATCrypt
    {
        private Byte[] Skey = new Byte[8];

        public WATCrypt(string strKey)
        {
            // The ASCII bytes replace the default array, so the key length follows the string;
            // Encrypt rejects anything but eight bytes.
            Skey = System.Text.Encoding.ASCII.GetBytes(strKey);
        }

        public string Encrypt(String p_data)
        {
            if (Skey.Length != 8)
            {
                throw new Exception("Invalid key. Key length must be 8 byte.");
            }
            DESCryptoServiceProvider des = new DESCryptoServiceProvider();
            des.Key = Skey; des.IV = Skey;
            MemoryStream ms = new MemoryStream();
            CryptoStream encStream = new CryptoStream(ms, des.CreateEncryptor(), CryptoStreamMode.Write);

            byte[] inputBytes = Encoding.UTF8.GetBytes(p_data.ToCharArray());
            encStream.Write(inputBytes, 0, inputBytes.Length );
            // Pads and writes the last block into the memory stream; without it the output would
            // lack its final block.
            encStream.FlushFinalBlock();

            return (System.Convert.ToBase64String(ms.ToArray()));
        }

        public string Decrypt(String p_data)
        {

            DESCryptoServiceProvider des = new DESCryptoServiceProvider();
            des.Key = this.Skey; des.IV = this.Skey;
            MemoryStream ms = new MemoryStream();
            CryptoStream encStream = new CryptoStream(ms, des.CreateDecryptor(), CryptoStreamMode.Write);

            byte[] inputBytes = System.Convert.FromBase64String(p_data);
            encStream.Write(inputBytes, 0, inputBytes.Length);
            encStream.FlushFinalBlock();

            // GetBuffer can return unused zero bytes past the decrypted data; they decode as null
            // characters, which Trim removes.
            return (System.Text.Encoding.UTF8.GetString(ms.GetBuffer()).Trim('\0'));
        }
    }
}
