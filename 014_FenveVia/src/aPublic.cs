/*
 * Provides shared helpers: a mode enum, a hardware ID rendered as text, and a check that file data
 * is not all zero bytes.
 */
using System;
using System.Data.SQLite;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia;

	[StandardModule]
	public sealed partial class aPublic
	{
		/// <summary>
		/// The values run from 0 to 3, then ProOnline is 5, so 4 is not used.
		/// </summary>
		public enum IOModeEnum
		{
			Local,
			LAN,
			Internet,
			Free,
			ProOnline = 5
		}

		/// <summary>
		/// When KyHieu is "PO" this returns SoftKey. Otherwise it returns HID in uppercase hex, so
		/// 255 gives "FF", and 0 gives "0".
		/// </summary>
		public static string HexHID
		{
			get
			{
				if (Operators.CompareString(mThongTinPB.KyHieu, "PO", false) == 0)
				{
					return mThongTinPB.SoftKey;
				}
				if (mThongTinPB.HID == 0L)
				{
					return "0";
				}
				return Conversion.Hex(mThongTinPB.HID);
			}
		}

		/// <summary>
		/// Read errors, such as a missing file, give false.
		/// </summary>
		public static bool CheckFileOK(string FileName, int checkLen = 10)
		{
			bool result;
			try
			{
				result = CheckFileBytesOK(File.ReadAllBytes(FileName), checkLen);
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = false;
				ProjectData.ClearProjectError();
				return result;
			}
		}

		/// <summary>
		/// Returns true as soon as a nonzero byte is found. Arrays shorter than checkLen give
		/// false.
		/// </summary>
		public static bool CheckFileBytesOK(byte[] b, int checkLen = 10)
		{
			bool result;
			try
			{
				if (b == null)
				{
					result = false;
				}
				else if (b.Length < checkLen)
				{
					result = false;
				}
				else
				{
					// Indices 0 through checkLen are tested inclusive, which is 11 bytes with the
					// default checkLen of 10.
					for (int i = 0; i <= checkLen; i++)
					{
						if (b[i] > 0)
						{
							result = true;
							return result;
						}
					}
					result = false;
				}
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = false;
				ProjectData.ClearProjectError();
				return result;
			}
		}
	}
