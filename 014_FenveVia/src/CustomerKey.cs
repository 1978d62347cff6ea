/*
 * Holds a customer key, a computer ID and three timestamps as independent get/set properties. It
 * has no validation or behavior of its own, and the DateTime fields default to DateTime.MinValue
 * until assigned. CusKey and ComputerID start as null.
 */
using System;
using System.Data.SQLite;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia;

	public class CustomerKey
	{
		private string _CusKey;

		private string _ComputerID;

		private DateTime _StartDtime;

		private DateTime _EndDtime;

		private DateTime _CheckDtime;

		public CustomerKey()
		{
		}

		public string CusKey
		{
			get
			{
				return this._CusKey;
			}
			set
			{
				this._CusKey = value;
			}
		}

		public string ComputerID
		{
			get
			{
				return this._ComputerID;
			}
			set
			{
				this._ComputerID = value;
			}
		}

		public DateTime StartDtime
		{
			get
			{
				return this._StartDtime;
			}
			set
			{
				this._StartDtime = value;
			}
		}

		public DateTime EndDtime
		{
			get
			{
				return this._EndDtime;
			}
			set
			{
				this._EndDtime = value;
			}
		}

		public DateTime CheckDtime
		{
			get
			{
				return this._CheckDtime;
			}
			set
			{
				this._CheckDtime = value;
			}
		}
	}
