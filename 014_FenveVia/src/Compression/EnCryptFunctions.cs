/*
 * Scrambles a byte array by swapping positions chosen by the password's UTF-8 bytes, and restores
 * it by doing the same swaps in reverse order. Arrays shorter than 255 bytes, null arrays and
 * empty passwords pass through unchanged. The swaps change the caller's array in place, and the
 * same array is returned.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.Text;
using FenveVia.EEr;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia.Compression;

	[StandardModule]
	internal sealed class EnCryptFunctions
	{
		/// <summary>
		/// Swaps the two referenced bytes.
		/// </summary>
		private static void DoiCho(ref byte left, ref byte right)
		{
			byte temp = left;
			left = right;
			right = temp;
		}

		internal static byte[] EtaEncrypt(byte[] b, string Password = "")
		{
			return _EtaEncrypt(b, Password);
		}

		/// <summary>
		/// Each password byte p at position i swaps b[i] with b[p % b.Length]. Because b has at
		/// least 255 bytes, the target index is p itself, except that 255 maps to 0 when b.Length
		/// is 255. For example, password "A" swaps b[0] and b[65].
		/// </summary>
		private static byte[] _EtaEncrypt(byte[] b, string Password = "")
		{
			byte[] result;
			try
			{
				if (Operators.CompareString(Password, "", false) == 0)
				{
					result = b;
				}
				else if (b == null)
				{
					result = null;
				}
				else if (b.Length < 255)
				{
					result = b;
				}
				else
				{
					byte[] bytes = Encoding.UTF8.GetBytes(Password);
					for (int i = 0; i <= bytes.Length - 1; i++)
					{
						bytes[i] = checked((byte)(bytes[i] % b.Length));
						DoiCho(ref b[i], ref b[bytes[i]]);
					}
					result = b;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				mEEr.Report(ex, "EtaEncrypt", "");
				result = null;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		internal static byte[] EtaDecrypt(byte[] b, string Password = "")
		{
			return _EtaDecrypt(b, Password);
		}

		/// <summary>
		/// Applies the same swaps as _EtaEncrypt from the last password byte to the first. This
		/// undoes the encryption only when the same password is used.
		/// </summary>
		private static byte[] _EtaDecrypt(byte[] b, string Password = "")
		{
			byte[] result;
			try
			{
				if (Operators.CompareString(Password, "", false) == 0)
				{
					result = b;
				}
				else if (b == null)
				{
					result = null;
				}
				else if (b.Length < 255)
				{
					result = b;
				}
				else
				{
					byte[] bytes = Encoding.UTF8.GetBytes(Password);
					checked
					{
						for (int i = bytes.Length - 1; i >= 0; i--)
						{
							bytes[i] = (byte)(bytes[i] % b.Length);
							DoiCho(ref b[i], ref b[bytes[i]]);
						}
						result = b;
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				mEEr.Report(ex, "EtaDecrypt", "");
				result = null;
				ProjectData.ClearProjectError();
			}
			return result;
		}
	}
