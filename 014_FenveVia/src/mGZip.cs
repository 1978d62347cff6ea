/*
 * Compresses and decompresses byte arrays in gzip format in memory, and pairs these routines with
 * UTF-8 and Base64 for strings. ZIPStrToBase64 turns text into UTF-8 bytes, runs them through _ZIP
 * and then encodes them as Base64. UnZIPStrFromBase64 reverses those steps through _UnZIP. Both
 * byte routines catch every exception and return null instead.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace FenveVia
{
    [StandardModule]
    public sealed class mGZip
    {
        public static byte[] ZIP(byte[] b)
        {
            return _ZIP(b);
        }

        private static byte[] _ZIP(byte[] b)
        {
            byte[] result;
            try
            {
                var memoryStream = new MemoryStream();
                // Passing true keeps memoryStream open after the gzip stream is disposed, so it
                // can still be read back.
                var gzipStream = new GZipStream(memoryStream, CompressionMode.Compress, true);
                gzipStream.Write(b, 0, b.Length);
                // Disposing writes the remaining compressed data and the gzip trailer, so
                // memoryStream holds the complete gzip stream only after this point.
                gzipStream.Dispose();
                memoryStream.Position = 0;
                checked
                {
                    // The array is one byte longer than the stream: a 20-byte gzip stream gives a
                    // 21-byte array whose last byte stays zero, because Read fills only 20 bytes.
                    var zipped = new byte[(int)(memoryStream.Length + 1L)];
                    memoryStream.Read(zipped, 0, zipped.Length);
                    memoryStream.Dispose();
                    memoryStream = null;
                    result = zipped;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                result = null;
            }
            return result;
        }

        public static byte[] UnZIP(byte[] b)
        {
            return _UnZIP(b);
        }

        private static byte[] _UnZIP(byte[] b)
        {
            byte[] result;
            try
            {
                // A null input returns null directly instead of reaching the MemoryStream
                // constructor.
                if (b == null)
                {
                    result = null;
                }
                else
                {
                    var memoryStream = new MemoryStream(b);
                    var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true);
                    checked
                    {
                        // Reads run to the end of the gzip data, so both a standard gzip file and
                        // ZIP's, with its extra trailing byte, come back whole.
                        var unzipped = new MemoryStream();
                        gzipStream.CopyTo(unzipped);
                        // Empty decompressed output is reported as null, the same value a failure
                        // gives, so an empty original cannot be told apart from an error.
                        if (unzipped.Length <= 0)
                        {
                            result = null;
                        }
                        else
                        {
                            gzipStream.Dispose();
                            memoryStream.Dispose();
                            memoryStream = null;
                            gzipStream = null;
                            result = unzipped.ToArray();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
                result = null;
            }
            return result;
        }

        public static string ZIPStrToBase64(string str)
        {
            string result;
            // CompareString treats null like an empty string, so null input also returns an empty
            // string without compressing.
            if (Operators.CompareString(str, "", false) == 0)
            {
                result = "";
            }
            else
            {
                var bytes = Encoding.UTF8.GetBytes(str);
                var zipped = _ZIP(bytes);
                str = Convert.ToBase64String(zipped);
                GC.SuppressFinalize(zipped);
                result = str;
            }
            return result;
        }

        public static string UnZIPStrFromBase64(string str)
        {
            string result;
            if (Operators.CompareString(str, "", false) == 0)
            {
                result = "";
            }
            else
            {
                // This call sits outside any try block, so text that is not valid Base64 raises a
                // FormatException to the caller.
                var bytes = Convert.FromBase64String(str);
                bytes = _UnZIP(bytes);
                str = Encoding.UTF8.GetString(bytes);
                GC.SuppressFinalize(bytes);
                bytes = null;
                result = str;
            }
            return result;
        }
    }
}
