// Written for the build: the cipher that mRijndaelEnhanced (and 001's cPaende) build on every call, with the
// members they call: a password and an init vector in; Encrypt/Decrypt for Base64 text, EncryptToBytes/
// DecryptToBytes for bytes. Rijndael (AES, CBC, PKCS7) with a 256-bit key derived from the password (PBKDF2,
// the init vector as salt) and the first 16 bytes of the init vector as IV. Nothing in gives nothing out.
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace FenveVia.Zendaria.RijndaelEnhanced
{
    public class cRijndaelEnhanced
    {
        private readonly byte[] _Key;
        private readonly byte[] _IV = new byte[16];

        public cRijndaelEnhanced(string passPhrase, string initVector)
        {
            byte[] iv = Encoding.UTF8.GetBytes(initVector ?? "");
            Array.Copy(iv, _IV, Math.Min(iv.Length, _IV.Length));
            using (var derive = new Rfc2898DeriveBytes(passPhrase ?? "", _IV, 1000))
            {
                _Key = derive.GetBytes(32);
            }
        }

        public string Encrypt(string plainText)
        {
            if (string.IsNullOrEmpty(plainText))
                return "";
            return Convert.ToBase64String(EncryptToBytes(Encoding.UTF8.GetBytes(plainText)));
        }

        public string Decrypt(string cipherText)
        {
            if (string.IsNullOrEmpty(cipherText))
                return "";
            return Encoding.UTF8.GetString(DecryptToBytes(Convert.FromBase64String(cipherText)));
        }

        public byte[] EncryptToBytes(byte[] plainBytes)
        {
            return Transform(plainBytes, true);
        }

        public byte[] DecryptToBytes(byte[] cipherBytes)
        {
            return Transform(cipherBytes, false);
        }

        private byte[] Transform(byte[] data, bool encrypt)
        {
            if (data == null || data.Length == 0)
                return new byte[0];
            using (var aes = new RijndaelManaged { Mode = CipherMode.CBC, Padding = PaddingMode.PKCS7, Key = _Key, IV = _IV })
            using (var transform = encrypt ? aes.CreateEncryptor() : aes.CreateDecryptor())
            using (var ms = new MemoryStream())
            {
                using (var cs = new CryptoStream(ms, transform, CryptoStreamMode.Write))
                {
                    cs.Write(data, 0, data.Length);
                }
                return ms.ToArray();
            }
        }
    }
}
