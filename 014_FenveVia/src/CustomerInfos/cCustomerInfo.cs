/*
 * Holds up to six customer fields in one string joined by mFriends.sp_iDataRow. The named
 * properties read and write slots through a private indexer that splits and rejoins the whole
 * string on every access. The stored text can be exported as Base64 of its compressed UTF-8 bytes.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Text;
using FenveVia.Compression;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia.CustomerInfos;

	public class cCustomerInfo
	{
		private string _CustomerInfoStr;

		public cCustomerInfo()
		{
			CustomerInfoStr = "";
		}
		public string CustomerInfoStr
		{
			get
			{
				return this._CustomerInfoStr;
			}
			set
			{
				this._CustomerInfoStr = value;
			}
		}

		/// <summary>
		/// Null or empty text gives "". Otherwise the text is compressed with a fixed password,
		/// which changes the bytes only when the compressed data reaches 255 bytes.
		/// </summary>
		public string CustomerInfoEnStr
		{
			get
			{
				string result;
				if (this.CustomerInfoStr == null)
				{
					result = "";
				}
				else if (Operators.CompareString(this.CustomerInfoStr, "", false) == 0)
				{
					result = "";
				}
				else
				{
					result = Convert.ToBase64String(CompressFuns.CompressByte(Encoding.UTF8.GetBytes(this.CustomerInfoStr), "<customer-info-password>"));
				}
				return result;
			}
		}

		/// <summary>
		/// Reading a slot past the last separator gives "".
		/// </summary>
		[System.Runtime.CompilerServices.IndexerName("_CustomerInfos")]
		private string this[int index]
		{
			get
			{
				string result;
				string[] array = Strings.Split(this._CustomerInfoStr, mFriends.sp_iDataRow, -1, CompareMethod.Binary);
				if (array.Length > index)
				{
					result = array[index];
				}
				else
				{
					result = "";
				}
				return result;
			}
			set
			{
				string[] array = Strings.Split(this._CustomerInfoStr, mFriends.sp_iDataRow, -1, CompareMethod.Binary);
				if (index >= array.Length)
				{
					// Grows the array so that index exists. Setting slot 1 on "A" grows it to two
					// entries, and rejoining yields "A", the separator, then the new value.
					array = (string[])Utils.CopyArray((Array)array, new string[checked(index + 1)]);
				}
				array[index] = value;
				this._CustomerInfoStr = string.Join(mFriends.sp_iDataRow, array);
			}
		}

		/// <summary>
		/// Slots 0 to 5 back TenKH, DiaChi, DienThoai, Email, GhiChu and CoQuan in that order.
		/// </summary>
		public string TenKH
		{
			get
			{
				return this[0];
			}
			set
			{
				this[0] = value;
			}
		}

		public string DiaChi
		{
			get
			{
				return this[1];
			}
			set
			{
				this[1] = value;
			}
		}

		public string DienThoai
		{
			get
			{
				return this[2];
			}
			set
			{
				this[2] = value;
			}
		}

		public string Email
		{
			get
			{
				return this[3];
			}
			set
			{
				this[3] = value;
			}
		}

		public string GhiChu
		{
			get
			{
				return this[4];
			}
			set
			{
				this[4] = value;
			}
		}

		public string CoQuan
		{
			get
			{
				return this[5];
			}
			set
			{
				this[5] = value;
			}
		}

		/// <summary>
		/// Text with no separator counts as empty, so a record with only slot 0 set reports
		/// IsEmpty.
		/// </summary>
		public bool IsEmpty
		{
			get
			{
				bool result;
				if (this._CustomerInfoStr == null)
				{
					result = true;
				}
				else if (Operators.CompareString(this._CustomerInfoStr, "", false) == 0)
				{
					result = true;
				}
				else if (Operators.CompareString(this._CustomerInfoStr.Trim(), "", false) == 0)
				{
					result = true;
				}
				else if (!this._CustomerInfoStr.Contains(mFriends.sp_iDataRow))
				{
					result = true;
				}
				else
				{
					result = false;
				}
				return result;
			}
		}

		public bool IsNotEmpty
		{
			get
			{
				return !this.IsEmpty;
			}
		}
	}
