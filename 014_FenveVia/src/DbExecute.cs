/*
 * Wraps one SQLite connection per instance. Every query method opens the connection, runs, and
 * closes it in finally, so no connection stays open between calls. Errors are swallowed, and the
 * methods return 0, null or a null table instead of throwing. Only Select, selectParameterized and
 * the helpers built on them pass errors to mEEr.Report.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Security.Cryptography;
using FenveVia.EEr;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace FenveVia;

	public class DbExecute
	{

		public SQLiteConnection conn;
		public DbExecute(string dbName)
		{
			conn = new SQLiteConnection(DbContextObject.ConnectionString(dbName));
		}
		/// <summary>
		/// A connection in any non-Open state, such as Broken, is closed first so Open can succeed.
		/// Failures are rethrown with the data source prepended, and the calling method catches
		/// them.
		/// </summary>
		private void open()
		{
			try
			{
				if (conn.State != ConnectionState.Open)
				{
					conn.Close();
					conn.Open();
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new Exception(conn.DataSource + ",  " + ex.Message);
			}
		}

		private void close()
		{
			if (conn != null)
			{
				conn.Close();
			}
		}

		/// <summary>
		/// Returns 0 on failure, which looks the same as zero affected rows.
		/// </summary>
		public int executeNonQuery(string query)
		{
			int result = 0;
			try
			{
				open();
				result = new SQLiteCommand(query, conn).ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
			finally
			{
				close();
			}
			return result;
		}

		private int executeParameterizedNonQuery(string query, SQLiteParameter parameter)
		{
			int result = 0;
			try
			{
				open();
				using (SQLiteCommand command = new SQLiteCommand(query, conn))
				{
					command.Parameters.Add(parameter);
					result = command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
			finally
			{
				close();
			}
			return result;
		}

		public object executeScalar(string query)
		{
			object result;
			try
			{
				open();
				result = new SQLiteCommand(query, conn).ExecuteScalar();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = null;
				ProjectData.ClearProjectError();
			}
			finally
			{
				close();
			}
			return result;
		}

		/// <summary>
		/// Returns only the first table of the result set, or null on any failure.
		/// </summary>
		public DataTable Select(string query)
		{
			DataTable result;
			try
			{
				open();
				DataSet dataSet = new DataSet();
				using (SQLiteDataAdapter adapter = new SQLiteDataAdapter(query, conn))
				{
					adapter.Fill(dataSet);
				}
				result = dataSet.Tables[0];
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				mEEr.Report(ex, "DbExecute.[Select]", "");
				result = null;
				ProjectData.ClearProjectError();
			}
			finally
			{
				close();
			}
			return result;
		}

		private DataTable selectParameterized(string query, SQLiteParameter parameter)
		{
			DataTable result;
			try
			{
				open();
				DataSet dataSet = new DataSet();
				using (SQLiteCommand command = new SQLiteCommand(query, conn))
				{
					command.Parameters.Add(parameter);
					using (SQLiteDataAdapter adapter = new SQLiteDataAdapter(command))
					{
						adapter.Fill(dataSet);
					}
				}
				result = dataSet.Tables[0];
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				mEEr.Report(ex, "DbExecute.[Select]", "");
				result = null;
				ProjectData.ClearProjectError();
			}
			finally
			{
				close();
			}
			return result;
		}

		/// <summary>
		/// Table name and orderbyQuery are placed into the SQL as given. For ("Items", 10, "ORDER
		/// BY Id") the query becomes "Select * From Items ORDER BY Id LIMIT 10".
		/// </summary>
		public DataTable GetDataTables(string tableName, int selectTop = 0, string orderbyQuery = null)
		{
			string query = string.Format("Select * From {0}", tableName);
			if (!string.IsNullOrEmpty(orderbyQuery))
			{
				query += " " + orderbyQuery;
			}
			if (selectTop > 0)
			{
				query += " " + string.Format("LIMIT {0}", selectTop);
			}
			return Select(query);
		}

		public DataTable GetItem(string tableName, string fieldName, string value)
		{
			string query = string.Format("Select * From {0} Where {1}=@value LIMIT 1", tableName, fieldName);
			return selectParameterized(query, new SQLiteParameter("@value", value ?? ""));
		}

		public int del(string tableName, string fieldName, string value)
		{
			string query = string.Format("DELETE FROM {0} WHERE {1}=@value", tableName, fieldName);
			return executeParameterizedNonQuery(query, new SQLiteParameter("@value", value ?? ""));
		}

		/// <summary>
		/// whereCondition is inserted into the text unchanged, without parameters.
		/// </summary>
		public int del(string tableName, string whereCondition)
		{
			string query = string.Format("DELETE FROM {0} WHERE {1}", tableName, whereCondition);
			return executeNonQuery(query);
		}

		/// <summary>
		/// Returns null when conn is null. Errors are swallowed without being reported.
		/// </summary>
		public DataTable GetObjectQuery(string tableName, string customQuery = null, int selectTop = 0)
		{
			DataTable result;
			try
			{
				if (conn == null)
				{
					result = null;
				}
				else
				{
					open();
					string query = string.Format("Select * From {0}", tableName);
					if (selectTop > 0)
					{
						query = string.Format("Select * From {0} LIMIT {1}", tableName, selectTop);
					}
					// A non-empty customQuery replaces the built query entirely, so selectTop is
					// then ignored.
					if (!string.IsNullOrEmpty(customQuery))
					{
						query = customQuery;
					}
					DataSet dataSet = new DataSet();
					using (SQLiteDataAdapter adapter = new SQLiteDataAdapter(query, conn))
					{
						adapter.Fill(dataSet);
					}
					result = dataSet.Tables[0];
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = null;
				ProjectData.ClearProjectError();
			}
			finally
			{
				close();
			}
			return result;
		}
	}
