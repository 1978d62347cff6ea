/*
 * Builds the SQLite connection string and exposes fixed password values used elsewhere in the
 * program.
 */
using System;
using System.Data.SQLite;
using FenveVia.EEr;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia;

	public class DbContextObject
	{
		public static string DbInfopass = "<db-password>";

		public DbContextObject()
		{
		}

		public static string ConnectionString(string dbName)
		{
			// Trims dbName before inserting it as the data source. DbInfopass is read at call
			// time, so changing the static field affects later connections.
			return string.Format("Data Source={0};Version=3;Password={1}", dbName.Trim(), DbInfopass);
		}

		public static string filePass
		{
			get
			{
				return "<file-password>";
			}
		}
	}
