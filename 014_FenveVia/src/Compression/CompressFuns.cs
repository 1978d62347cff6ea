/*
 * Packs byte arrays, strings and files into GZip form and restores them. An optional password is
 * applied with EnCryptFunctions after compressing, and removed before decompressing. Strings
 * travel as Base64 of their encoded bytes, and files are read and written whole. Compressed arrays
 * carry one extra trailing byte, and _DecompressByte depends on it to find the stored length.
 * Failures are caught and turned into null, "" or false, so callers must check the result rather
 * than expect exceptions.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Text;
using BrameNix;
using FenveVia.EEr;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace FenveVia.Compression
{
	[StandardModule]
	public sealed class CompressFuns
	{
		public static byte[] CompressByte(byte[] byteSource, string Password = "")
		{
			return _CompressByte(byteSource, Password);
		}

		/// <summary>
		/// Returns the GZip bytes of byteSource, encrypted when Password is not empty, or null on
		/// any exception, including a null byteSource.
		/// </summary>
		private static byte[] _CompressByte(byte[] byteSource, string Password = "")
		{
			byte[] result;
			try
			{
				MemoryStream memoryStream = new MemoryStream();
				// leaveOpen is true so memoryStream can still be read after gzipStream is
				// disposed; disposing it first writes the GZip trailer.
				GZipStream gzipStream = new GZipStream(memoryStream, CompressionMode.Compress, true);
				gzipStream.Write(byteSource, 0, byteSource.Length);
				gzipStream.Dispose();
				memoryStream.Position = 0L;
				// The array is one byte longer than the stream, and the last byte stays 0. For a
				// 100-byte stream the result has 101 bytes, and the 4-byte length field sits at
				// indices 96 to 99, which is where _DecompressByte looks.
				byte[] compressed = new byte[checked((int)(memoryStream.Length + 1L))];
				memoryStream.Read(compressed, 0, compressed.Length);
				memoryStream.Dispose();
				// With fewer than 255 compressed bytes, EtaEncrypt returns the array unchanged
				// even when a password is given.
				if (Operators.CompareString(Password, "", false) != 0)
				{
					compressed = EnCryptFunctions.EtaEncrypt(compressed, Password);
				}
				result = compressed;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = null;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		public static byte[] DecompressByte(byte[] byteCompressed, string Password = "")
		{
			return _DecompressByte(byteCompressed, Password);
		}

		/// <summary>
		/// Reverses _CompressByte. It returns null for null input or when any step throws, for
		/// example on data that is not GZip.
		/// </summary>
		private static byte[] _DecompressByte(byte[] byteCompressed, string Password = "")
		{
			byte[] result;
			try
			{
				if (byteCompressed == null)
				{
					result = null;
				}
				else
				{
					byte[] bytes = byteCompressed;
					// Decryption must come before GZip decoding, mirroring the compress order.
					if (Operators.CompareString(Password, "", false) != 0)
					{
						bytes = EnCryptFunctions.EtaDecrypt(bytes, Password);
					}
					MemoryStream memoryStream = new MemoryStream(bytes);
					checked
					{
						GZipStream gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true);
						byte[] lengthBytes = new byte[4];
						// Reads the GZip trailer's uncompressed size from Length-5 rather than
						// Length-4, skipping the extra byte appended by _CompressByte. This sets
						// the output size exactly.
						memoryStream.Position = memoryStream.Length - 5L;
						memoryStream.Read(lengthBytes, 0, 4);
						int length = BitConverter.ToInt32(lengthBytes, 0);
						memoryStream.Position = 0L;
						bytes = new byte[length];
						int offset = 0;
						// Stops early if the stream ends, so a short stream leaves the rest of the
						// array zero-filled.
						while (offset < length)
						{
							int read = gzipStream.Read(bytes, offset, length - offset);
							if (read == 0)
							{
								break;
							}
							offset += read;
						}
						gzipStream.Dispose();
						memoryStream.Dispose();
						result = bytes;
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = null;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Returns null for an empty str or on failure. The failure is passed to mEEr.Report with a
		/// label.
		/// </summary>
		private static byte[] _CompressString2Bytes(string str, string Password, Encoding TextEncoding)
		{
			byte[] result;
			if (Operators.CompareString(str, "", false) == 0)
			{
				result = null;
			}
			else
			{
				try
				{
					byte[] bytes = TextEncoding.GetBytes(str);
					if (bytes == null)
					{
						result = null;
					}
					else
					{
						// Compressing without a password and then calling EtaEncrypt gives the
						// same bytes as passing Password to CompressByte.
						bytes = CompressByte(bytes, "");
						if (Operators.CompareString(Password, "", false) != 0)
						{
							bytes = EnCryptFunctions.EtaEncrypt(bytes, Password);
						}
						result = bytes;
					}
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					mEEr.Report(ex, "CompressString2Bytes", "");
					result = null;
					ProjectData.ClearProjectError();
				}
			}
			return result;
		}

		/// <summary>
		/// Null input yields "". Any failure yields null, for example when DecompressByte returns
		/// null and GetString then throws.
		/// </summary>
		private static string _DeCompressString2Bytes(byte[] compBytes, string Password, Encoding TextEncoding)
		{
			string result;
			if (compBytes == null)
			{
				result = "";
			}
			else
			{
				try
				{
					byte[] bytes = compBytes;
					if (Operators.CompareString(Password, "", false) != 0)
					{
						bytes = EnCryptFunctions.EtaDecrypt(bytes, Password);
					}
					bytes = DecompressByte(bytes, "");
					result = TextEncoding.GetString(bytes);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					result = null;
					ProjectData.ClearProjectError();
				}
			}
			return result;
		}

		public static string CompressString(string str, string Password, Encoding TextEncoding)
		{
			return _CompressString(str, Password, TextEncoding);
		}

		/// <summary>
		/// If the inner call returns null, ToBase64String throws, and the catch turns that into "".
		/// </summary>
		private static string _CompressString(string str, string Password, Encoding TextEncoding)
		{
			string result;
			if (Operators.CompareString(str, "", false) == 0)
			{
				result = "";
			}
			else
			{
				try
				{
					result = Convert.ToBase64String(_CompressString2Bytes(str, Password, TextEncoding));
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					mEEr.Report(ex, "CompressString", "");
					result = "";
					ProjectData.ClearProjectError();
				}
			}
			return result;
		}

		public static string DeCompressString(string str, string Password, Encoding TextEncoding)
		{
			return _DeCompressString(str, Password, TextEncoding);
		}

		/// <summary>
		/// Invalid Base64 gives "", while a failure inside _DeCompressString2Bytes can give null.
		/// </summary>
		private static string _DeCompressString(string str, string Password, Encoding TextEncoding)
		{
			string result;
			if (Operators.CompareString(str, "", false) == 0)
			{
				result = "";
			}
			else
			{
				try
				{
					result = _DeCompressString2Bytes(Convert.FromBase64String(str), Password, TextEncoding);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					result = "";
					ProjectData.ClearProjectError();
				}
			}
			return result;
		}

		/// <summary>
		/// UTF-8 overloads. Strings must be compressed and decompressed with the same encoding and
		/// password.
		/// </summary>
		public static string CompressString(string str, string Password = "")
		{
			return _CompressString(str, Password, Encoding.UTF8);
		}

		public static string DeCompressString(string str, string Password = "")
		{
			return _DeCompressString(str, Password, Encoding.UTF8);
		}

		public static bool CompressFile(string Source, string Destination, string Password = "")
		{
			return _CompressFile(Source, Destination, Password);
		}

		/// <summary>
		/// Returns false when Source is missing or any step throws. A null result from CompressByte
		/// makes WriteAllBytes throw, so that case also ends as false.
		/// </summary>
		private static bool _CompressFile(string Source, string Destination, string Password = "")
		{
			bool result;
			try
			{
				if (!File.Exists(Source))
				{
					result = false;
				}
				else
				{
					byte[] bytes = File.ReadAllBytes(Source);
					bytes = CompressByte(bytes, Password);
					// Called on Destination before the file is written.
					ZentaLio.CreateFolderIfNotExists(Destination, true);
					File.WriteAllBytes(Destination, bytes);
					result = true;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				mEEr.Report(ex, "_CompressFile", "");
				result = false;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		public static bool DeCompressFile(string Source, string Destination, string Password = "")
		{
			return _DeCompressFile(Source, Destination, Password);
		}

		/// <summary>
		/// Unlike _CompressFile, this does not call the folder helper before writing Destination.
		/// </summary>
		private static bool _DeCompressFile(string Source, string Destination, string Password = "")
		{
			bool result;
			try
			{
				if (!File.Exists(Source))
				{
					result = false;
				}
				else
				{
					byte[] bytes = File.ReadAllBytes(Source);
					bytes = DecompressByte(bytes, Password);
					File.WriteAllBytes(Destination, bytes);
					result = true;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				mEEr.Report(ex, "_DeCompressFile", "");
				result = false;
				ProjectData.ClearProjectError();
			}
			return result;
		}
	}
}
