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
                var gzipStream = new GZipStream(memoryStream, CompressionMode.Compress, true);
                gzipStream.Write(b, 0, b.Length);
                gzipStream.Dispose();
                memoryStream.Position = 0;
                checked
                {
                    var array = new byte[(int)(memoryStream.Length + 1L)];
                    memoryStream.Read(array, 0, array.Length);
                    memoryStream.Dispose();
                    memoryStream = null;
                    result = array;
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
                if (b == null)
                {
                    result = null;
                }
                else
                {
                    var memoryStream = new MemoryStream(b);
                    var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true);
                    var array = new byte[4];
                    checked
                    {
                        memoryStream.Position = memoryStream.Length - 5L;
                        memoryStream.Read(array, 0, 4);
                        var num = BitConverter.ToInt32(array, 0);
                        if (num <= 0)
                        {
                            result = null;
                        }
                        else
                        {
                            memoryStream.Position = 0L;
                            var array2 = new byte[num - 1 + 1];
                            var offset = 0;
                            int read;
                            while (offset < num && (read = gzipStream.Read(array2, offset, num - offset)) > 0)
                            {
                                offset += read;
                            }
                            gzipStream.Dispose();
                            memoryStream.Dispose();
                            memoryStream = null;
                            gzipStream = null;
                            result = array2;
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
            if (Operators.CompareString(str, "", false) == 0)
            {
                result = "";
            }
            else
            {
                var bytes = Encoding.UTF8.GetBytes(str);
                var array = _ZIP(bytes);
                str = Convert.ToBase64String(array);
                GC.SuppressFinalize(array);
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
                var array = Convert.FromBase64String(str);
                array = _UnZIP(array);
                str = Encoding.UTF8.GetString(array);
                GC.SuppressFinalize(array);
                array = null;
                result = str;
            }
            return result;
        }
    }
}
