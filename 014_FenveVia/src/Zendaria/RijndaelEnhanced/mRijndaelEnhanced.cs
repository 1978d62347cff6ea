/*
 * Static wrappers that encrypt or decrypt either byte arrays or strings with a password string and
 * an initialization vector string. Each entry point forwards to a private twin. That twin builds a
 * fresh cRijndaelEnhanced from the two strings and calls its matching byte or string method, so no
 * cipher state is kept between calls.
 */
using FenveVia.Zendaria.RijndaelEnhanced;
using Microsoft.VisualBasic.CompilerServices;

namespace FenveVia.Zendaria.RijndaelEnhanced
{
    [StandardModule]
    public sealed class mRijndaelEnhanced
    {
        internal static byte[] EnCrypt(byte[] b, string Password, string InitVector)
        {
            return _EnCrypt(b, Password, InitVector);
        }

        private static byte[] _EnCrypt(byte[] b, string Password, string InitVector)
        {
            // A new cipher object is built on each call, so only the two strings passed here set
            // it up.
            var cRijndaelEnhanced = new cRijndaelEnhanced(Password, InitVector);
            return cRijndaelEnhanced.EncryptToBytes(b);
        }

        public static string EnCrypt(string str, string Password, string InitVector)
        {
            return _EnCrypt(str, Password, InitVector);
        }

        private static string _EnCrypt(string str, string Password, string InitVector)
        {
            var text = str;
            var cRijndaelEnhanced = new cRijndaelEnhanced(Password, InitVector);
            return cRijndaelEnhanced.Encrypt(text);
        }

        /// <summary>
        /// The byte overloads are internal and the string overloads are public, so other assemblies
        /// reach this module only through the string forms.
        /// </summary>
        internal static byte[] DeCrypt(byte[] b, string Password, string InitVector)
        {
            return _DeCrypt(b, Password, InitVector);
        }

        private static byte[] _DeCrypt(byte[] b, string Password, string InitVector)
        {
            var cRijndaelEnhanced = new cRijndaelEnhanced(Password, InitVector);
            return cRijndaelEnhanced.DecryptToBytes(b);
        }

        public static string DeCrypt(string str, string Password, string InitVector)
        {
            return _DeCrypt(str, Password, InitVector);
        }

        private static string _DeCrypt(string str, string Password, string InitVector)
        {
            var text = str;
            var cRijndaelEnhanced = new cRijndaelEnhanced(Password, InitVector);
            return cRijndaelEnhanced.Decrypt(text);
        }
    }
}
