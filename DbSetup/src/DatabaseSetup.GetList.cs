/*
 * Reads all rows, or a filtered subset, of one table from a SQL Server database into the caller's
 * ArrayList through three GetDb overloads that differ only in how the SELECT is chosen. Each
 * overload builds a connection string from the dataSource and connectionOptions fields plus the
 * given database name, runs the query and passes the reader to getArrayFromReader, whose
 * SqlInformation it returns. Failures are not rethrown: they are logged through eventLogger and
 * written into the returned SqlInformation, with SQL errors mapped by number through
 * getExceptiondetails and any other exception marked Others.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace DbSetup
{
    using JalbeLia;
    public partial class DatabaseSetup
    {
		#region pblic Methods


		/// <summary>
		/// Reads every row of the table. The ref list is replaced by a new ArrayList only after
		/// ExecuteReader succeeds, so if the open or the query fails the caller keeps the list it
		/// passed in.
		/// </summary>
		public SqlInformation GetDb(ref System.Collections.ArrayList al, string databaseName, string table)
		{
			SqlInformation sqlInfo = new SqlInformation();
			SqlConnection sqlCon = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);

			string sqlquery;
			try
			{
				SqlCommand sqlCmd = sqlCon.CreateCommand();
				// The timeout is in seconds, so a query may run for up to 1000 seconds before it
				// fails.
				sqlCmd.CommandTimeout = 1000;
				sqlCon.Open();


				// The table name goes into the query text as given, so it must name an existing
				// table or view in the chosen database.
				sqlquery = "SELECT * FROM " + table;
				sqlCmd.CommandText = sqlquery;
				SqlDataReader sqlReader = sqlCmd.ExecuteReader();

				al = new System.Collections.ArrayList();

				sqlInfo = getArrayFromReader(al, sqlReader, databaseName, table);
				sqlReader.Close();
				sqlCon.Close();

				return sqlInfo;
			}
			catch (SqlException exp)
			{
				// The log entry holds the method from frame 1 of sTrace, the database and table
				// names, and the full exception text.
				eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Both, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + exp.ToString());
				// The SQL error number is turned into a SqlExceptionType by getExceptiondetails,
				// so callers can branch on the kind of failure instead of parsing the message.
				sqlInfo.SqlError = getExceptiondetails(exp.Number);
				sqlInfo.ExceptionMessage = exp.Message;
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}

				return sqlInfo;
			}
			catch (Exception exp)
			{
				eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Both, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + exp.ToString());
				sqlInfo.SqlError = SqlInformation.SqlExceptionType.Others;
				sqlInfo.ExceptionMessage = exp.Message;
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}

				return sqlInfo;
			}
			finally
			{
				// The finally block also runs after the returns in the catch blocks, and the State
				// check keeps Close from being called on a connection that is already closed.
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}
			}

		}

		/// <summary>
		/// Same as the first overload, except that inactive rows of the Loops table are dropped
		/// when InActive is false. For example, (false, "Loops") adds WHERE InActive = 'False',
		/// while (true, "Loops") or any other table reads every row.
		/// </summary>
		public SqlInformation GetDb(ref System.Collections.ArrayList al, bool InActive, string databaseName, string table)
		{
			SqlInformation sqlInfo = new SqlInformation();
			SqlConnection sqlCon = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);

			string sqlquery;
			try
			{
				SqlCommand sqlCmd = sqlCon.CreateCommand();
				sqlCmd.CommandTimeout = 1000;
				sqlCon.Open();

				// The table-name comparison is case-sensitive, so "loops" gets no filter.
				if (InActive == false && table == "Loops")
				{
					sqlquery = "SELECT * FROM " + table + " WHERE InActive = 'False'";
				}
				else
				{
					sqlquery = "SELECT * FROM " + table;
				}

				sqlCmd.CommandText = sqlquery;
				SqlDataReader sqlReader = sqlCmd.ExecuteReader();

				al = new System.Collections.ArrayList();

				sqlInfo = getArrayFromReader(al, sqlReader, databaseName, table);
				sqlReader.Close();
				sqlCon.Close();

				return sqlInfo;
			}
			catch (SqlException exp)
			{
				eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Both, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + exp.ToString());
				sqlInfo.SqlError = getExceptiondetails(exp.Number);
				sqlInfo.ExceptionMessage = exp.Message;
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}

				return sqlInfo;
			}
			catch (Exception exp)
			{
				eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Both, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + exp.ToString());
				sqlInfo.SqlError = SqlInformation.SqlExceptionType.Others;
				sqlInfo.ExceptionMessage = exp.Message;
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}

				return sqlInfo;
			}
			finally
			{
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}
			}

		}



		/*****************************************************************************/

		public SqlInformation GetDb(ref System.Collections.ArrayList al, decimal recipeID, string databaseName, string table)
		{
			// Filters by recipe only when the target is the recipeDatabase field; for any other
			// database, recipeID is ignored and only the Loops inactive filter applies.
			SqlInformation sqlInfo = new SqlInformation();
			SqlConnection sqlCon = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);

			string sqlquery;
			try
			{
				SqlCommand sqlCmd = sqlCon.CreateCommand();
				sqlCmd.CommandTimeout = 1000;
				sqlCon.Open();

				//for the Loops table only the rows that are not inactive are retrieved
				if (databaseName == recipeDatabase)
				{
					if (table == "Loops")
					{
						sqlquery = "SELECT * FROM " + table + " WHERE RecipeID = @recipeID AND InActive = 'False'" ;
					}
					else
					{
						sqlquery = "SELECT * FROM " + table + " WHERE RecipeID = @recipeID";
					}
					// The recipe ID is sent as a SQL parameter rather than pasted into the query,
					// and it is added only in this branch because only these queries reference
					// @recipeID.
					sqlCmd.Parameters.AddWithValue("@recipeID", recipeID);
				}
				else
				{
					if (table == "Loops")
					{
						sqlquery = "SELECT * FROM " + table + " WHERE InActive = 'False'";
					}
					else
					{
						sqlquery = "SELECT * FROM " + table;
					}
				}
				sqlCmd.CommandText = sqlquery;
				// A timeout of 0 means no limit, which overrides the 1000 seconds set earlier, so
				// this overload can wait indefinitely for large recipe tables.
				sqlCmd.CommandTimeout = 0;

				SqlDataReader sqlReader = sqlCmd.ExecuteReader();

				al = new System.Collections.ArrayList();

				sqlInfo = getArrayFromReader(al, sqlReader, databaseName, table);
				sqlReader.Close();
				sqlCon.Close();

				return sqlInfo;
			}
			catch (SqlException exp)
			{
				eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Both, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + exp.ToString());
				sqlInfo.SqlError = getExceptiondetails(exp.Number);
				sqlInfo.ExceptionMessage = exp.Message;
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}

				return sqlInfo;
			}
			catch (Exception exp)
			{
				eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Both, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + exp.ToString());
				sqlInfo.SqlError = SqlInformation.SqlExceptionType.Others;
				sqlInfo.ExceptionMessage = exp.Message;
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}

				return sqlInfo;
			}
			finally
			{
				if (sqlCon.State == System.Data.ConnectionState.Open)
				{
					sqlCon.Close();
				}
			}

		}
		#endregion Public Methods
    }
}
