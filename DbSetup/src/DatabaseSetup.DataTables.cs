/*
 * Reads SQL Server tables into DataTables that the caller passes in, and writes a DataTable's
 * pending changes back. Each call opens its own connection to the named database, built from the
 * shared dataSource and connectionOptions fields. The four GetDb overloads differ only in the
 * SELECT they run: filtered by recipe ID, the whole table, caller-supplied text, or an InActive
 * filter for the Loops table. The two UpdateDb overloads build a matching SELECT and let a
 * SqlCommandBuilder derive the write commands from it. Errors raised inside each try are logged
 * and returned in a new SqlInformation rather than rethrown.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using EventLogger = JalbeLia.JalbeLia;

namespace DbSetup
{
    public partial class DatabaseSetup
    {
        public SqlInformation GetDb(decimal recipeID , DataTable dataTable, string databaseName, string table)
        {

            SqlInformation pInfo = new SqlInformation();


            // The connection string and SqlConnection are built before the try, so an exception
            // thrown here reaches the caller instead of being logged and returned in pInfo.
            string cs = dataSource + ";database=" + databaseName + "; " + this.connectionOptions;

            SqlConnection conn = new SqlConnection(cs);

            try
            {
                SqlDataAdapter da = null;
                if (databaseName == recipeDatabase)
                {
                    // Inside the recipe database, only Loops is also limited to rows whose
                    // InActive is 'False'; every other table gets all rows for the recipe.
                    if (table == "Loops")
                        da = new SqlDataAdapter("SELECT * FROM " + table + " WHERE RecipeID = @RecipeID AND InActive = 'False'", conn);
                    else
                        da = new SqlDataAdapter("SELECT * FROM " + table + " WHERE RecipeID = @RecipeID", conn);
                    // The recipe ID travels as a parameter, and AddWithValue infers a decimal SQL
                    // type from the C# decimal.
                    da.SelectCommand.Parameters.AddWithValue("@RecipeID", recipeID);
                }
                else
                {
                    // Outside the recipe database the InActive filter is reversed: Loops returns
                    // every row, and other tables return only rows whose InActive is 'False'.
                    if (table == "Loops")
                        da = new SqlDataAdapter("SELECT * FROM " + table, conn);
                    else
                        da = new SqlDataAdapter("SELECT * FROM " + table + " WHERE InActive = 'False'", conn);
                }
                // Set before Fill so that string compares, sorts and Select expressions on the
                // filled table do not depend on the machine's culture.
                dataTable.Locale = System.Globalization.CultureInfo.InvariantCulture ;

                // In seconds, so a slow query may run for roughly 16 minutes before it fails with
                // a SqlException.
                da.SelectCommand.CommandTimeout = 1000;

                // Fill opens the closed connection itself and closes it again afterwards. The rows
                // are appended to any rows already in dataTable, so calling twice on one table
                // without clearing it duplicates rows unless the table has a primary key.
                pInfo.NumberofRowsEffected = da.Fill(dataTable);

                conn.Close();

                pInfo.SqlError = SqlInformation.SqlExceptionType.Success;

                return pInfo;

            }
            catch (SqlException sqlEx)
            {
                // The log line records the calling frame taken from sTrace, plus the database and
                // table names, so a failure can be traced to its query.
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + sqlEx.ToString());
                // The SQL error number is mapped to the SqlError category through
                // getExceptiondetails, and the message text is kept for the caller.
                pInfo.SqlError = getExceptiondetails(sqlEx.Number);

                pInfo.ExceptionMessage = sqlEx.Message;

                if (conn.State == ConnectionState.Open)
                {
                    conn.Close();
                }

                return pInfo;
            }
            catch (Exception ex)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + ex.ToString());
                // Any non-SQL failure, for example an invalid table name or a null dataTable, is
                // reported as Others.
                pInfo.SqlError = SqlInformation.SqlExceptionType.Others;

                pInfo.ExceptionMessage = ex.Message;

                if (conn.State == ConnectionState.Open)
                    conn.Close();

                return pInfo;
            }
            finally
            {
                // Runs after every return above, so the connection is closed on each path even if
                // a catch block did not close it.
                if (conn.State == ConnectionState.Open)
                    conn.Close();
            }
        }

        /// <summary>
        /// Loads every row of the table into dataTable with no filter; otherwise it matches the
        /// recipe overload in locale, timeout, logging and result handling.
        /// </summary>
        public SqlInformation GetDb(DataTable dataTable, string databaseName, string table)
        {

            SqlInformation pInfo = new SqlInformation();


            string cs = dataSource + ";database=" + databaseName + "; " + this.connectionOptions;

            SqlConnection conn = new SqlConnection(cs);

            try
            {
                SqlDataAdapter da = new SqlDataAdapter("SELECT * FROM " + table, conn);

                dataTable.Locale = System.Globalization.CultureInfo.InvariantCulture;

                da.SelectCommand.CommandTimeout = 1000;

                pInfo.NumberofRowsEffected = da.Fill(dataTable);

                conn.Close();

                pInfo.SqlError = SqlInformation.SqlExceptionType.Success;

                return pInfo;

            }
            catch (SqlException sqlEx)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + sqlEx.ToString());
                pInfo.SqlError = getExceptiondetails(sqlEx.Number);

                pInfo.ExceptionMessage = sqlEx.Message;

                if (conn.State == ConnectionState.Open)
                {
                    conn.Close();
                }

                return pInfo;
            }
            catch (Exception ex)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + ex.ToString());
                pInfo.SqlError = SqlInformation.SqlExceptionType.Others;

                pInfo.ExceptionMessage = ex.Message;

                if (conn.State == ConnectionState.Open)
                    conn.Close();

                return pInfo;
            }
            finally
            {
                if (conn.State == ConnectionState.Open)
                    conn.Close();
            }
        }

        /// <summary>
        /// Runs the caller's command text exactly as given and appends its result rows to
        /// dataTable. The log lines record the command, not a table name.
        /// </summary>
        public SqlInformation GetDb(string  command, DataTable dataTable, string databaseName)
        {

            SqlInformation pInfo = new SqlInformation();


            string cs = dataSource + ";database=" + databaseName + "; " + this.connectionOptions;

            SqlConnection conn = new SqlConnection(cs);

            try
            {
                // The text becomes the adapter's SelectCommand; Fill executes it and loads the
                // rows it returns.
                SqlDataAdapter da = new SqlDataAdapter(command, conn);

                da.SelectCommand.CommandTimeout = 1000;

                dataTable.Locale = System.Globalization.CultureInfo.InvariantCulture;

                pInfo.NumberofRowsEffected = da.Fill(dataTable);

                conn.Close();

                pInfo.SqlError = SqlInformation.SqlExceptionType.Success;

                return pInfo;

            }
            catch (SqlException sqlEx)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + " Command is " + command + " -  " + sqlEx.ToString());
                pInfo.SqlError = getExceptiondetails(sqlEx.Number);

                pInfo.ExceptionMessage = sqlEx.Message;

                if (conn.State == ConnectionState.Open)
                {
                    conn.Close();
                }

                return pInfo;
            }
            catch (Exception ex)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + " Command is " + command + " -  " + ex.ToString());
                pInfo.SqlError = SqlInformation.SqlExceptionType.Others;

                pInfo.ExceptionMessage = ex.Message;

                if (conn.State == ConnectionState.Open)
                    conn.Close();

                return pInfo;
            }
            finally
            {
                if (conn.State == ConnectionState.Open)
                    conn.Close();
            }
        }

        /// <summary>
        /// Only InActive == false combined with table "Loops" adds the InActive = 'False' filter.
        /// Example: (true, "Loops") and (false, "Recipes") both return the whole table.
        /// </summary>
        public SqlInformation GetDb(bool InActive, DataTable dataTable, string databaseName, string table)
        {

            SqlInformation pInfo = new SqlInformation();


            string cs = dataSource + ";database=" + databaseName + "; " + this.connectionOptions;

            SqlConnection conn = new SqlConnection(cs);

            try
            {
                SqlDataAdapter da;
                if(InActive == false && table == "Loops"  )
                    da = new SqlDataAdapter("SELECT * FROM " + table + " WHERE InActive = 'False'", conn);
                else
                    da = new SqlDataAdapter("SELECT * FROM " + table , conn);

                dataTable.Locale = System.Globalization.CultureInfo.InvariantCulture;

                da.SelectCommand.CommandTimeout = 1000;

                pInfo.NumberofRowsEffected = da.Fill(dataTable);

                conn.Close();

                pInfo.SqlError = SqlInformation.SqlExceptionType.Success;

                return pInfo;

            }
            catch (SqlException sqlEx)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + " Table is " + table + " -  " + sqlEx.ToString());
                pInfo.SqlError = getExceptiondetails(sqlEx.Number);

                pInfo.ExceptionMessage = sqlEx.Message;

                if (conn.State == ConnectionState.Open)
                {
                    conn.Close();
                }

                return pInfo;
            }
            catch (Exception ex)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.GetDb  Database Name is " + databaseName + " Table is " + table + " -  " + ex.ToString());
                pInfo.SqlError = SqlInformation.SqlExceptionType.Others;

                pInfo.ExceptionMessage = ex.Message;

                if (conn.State == ConnectionState.Open)
                    conn.Close();

                return pInfo;
            }
            finally
            {
                if (conn.State == ConnectionState.Open)
                    conn.Close();
            }
        }

        /// <summary>
        /// Writes the Added, Modified and Deleted rows of dt to one table and returns in
        /// NumberofRowsEffected how many rows were changed; Unchanged rows are skipped, so a table
        /// with no pending changes gives 0.
        /// </summary>
        public SqlInformation UpdateDb(decimal recipeID , DataTable dt, string databaseName, string table)
        {


            SqlInformation pInfo = new SqlInformation();

            string cs = dataSource + ";database=" + databaseName + "; " + this.connectionOptions;

            SqlConnection conn = new SqlConnection(cs);
            try
            {  
                

                SqlDataAdapter da;

                // The SELECT limits rows to the recipe only in the recipe database, matching the
                // GetDb overload that takes a recipe ID.
                if (databaseName == recipeDatabase)
                {
                    da = new SqlDataAdapter("SELECT * FROM " + table + " WHERE RecipeID = @RecipeID", conn);
                    da.SelectCommand.Parameters.AddWithValue("@RecipeID", recipeID);
                }
                else
                    da = new SqlDataAdapter("Select * from " + table, conn);

                DataTable cmdBldrDataTable = new DataTable();
                // The builder attaches to da and derives the INSERT, UPDATE and DELETE statements
                // from its SELECT. It needs a primary key or unique column in the result for
                // updates and deletes; otherwise da.Update throws, which the general catch reports
                // as Others.
                SqlCommandBuilder cmdBldr = new SqlCommandBuilder(da);

                // AddWithKey makes the Fill below also load key columns and constraints into
                // cmdBldrDataTable.
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                da.SelectCommand.CommandTimeout = 1000;
                // The rows read into cmdBldrDataTable are not used after this; the rows written
                // come only from dt.
                da.Fill(cmdBldrDataTable);
                // Update opens and closes the connection itself and applies each changed row of dt
                // in turn; after success, dt's rows are marked unchanged.
                pInfo.NumberofRowsEffected = da.Update(dt);

                conn.Close();

                pInfo.SqlError = SqlInformation.SqlExceptionType.Success;


                return pInfo;
            }
            catch (SqlException sqlEx)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.UpdateDb  Database Name is " + databaseName + " Table is " + table + " -   -  " + sqlEx.ToString());
                pInfo.SqlError = getExceptiondetails(sqlEx.Number);

                pInfo.ExceptionMessage = sqlEx.Message;

                if (conn.State == ConnectionState.Open)
                {
                    conn.Close();
                }

                return pInfo;
            }

            catch (Exception ex)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.UpdateDb  Database Name is " + databaseName + " Table is " + table + " -   -  " + ex.ToString());
                pInfo.SqlError = SqlInformation.SqlExceptionType.Others;

                pInfo.ExceptionMessage = ex.Message;

                if (conn.State == ConnectionState.Open)
                    conn.Close();

                return pInfo;
            }
            finally
            {
                if (conn.State == ConnectionState.Open)
                    conn.Close();
            }
        }

        /// <summary>
        /// Same write-back as the recipe overload, but the SELECT covers the whole table, so the
        /// generated commands can match any row of it.
        /// </summary>
        public SqlInformation UpdateDb( DataTable dt, string databaseName, string table)
        {


            SqlInformation pInfo = new SqlInformation();

            string cs = dataSource + ";database=" + databaseName + "; " + this.connectionOptions;

            SqlConnection conn = new SqlConnection(cs);
            try
            {


                SqlDataAdapter da = new SqlDataAdapter("Select * from " + table, conn);

                DataTable cmdBldrDataTable = new DataTable();
                SqlCommandBuilder cmdBldr = new SqlCommandBuilder(da);

                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                da.SelectCommand.CommandTimeout = 1000;
                da.Fill(cmdBldrDataTable);
                // dt's columns must match those returned by SELECT * on the table, because the
                // generated commands take their parameter values from those columns.
                pInfo.NumberofRowsEffected = da.Update(dt);

                conn.Close();

                pInfo.SqlError = SqlInformation.SqlExceptionType.Success;


                return pInfo;
            }
            catch (SqlException sqlEx)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.UpdateDb  Database Name is " + databaseName + " Table is " + table + " -  " + sqlEx.ToString());
                pInfo.SqlError = getExceptiondetails(sqlEx.Number);

                pInfo.ExceptionMessage = sqlEx.Message;

                if (conn.State == ConnectionState.Open)
                {
                    conn.Close();
                }

                return pInfo;
            }

            catch (Exception ex)
            {
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.UpdateDb  Database Name is " + databaseName + " Table is " + table + " -  " + ex.ToString());
                pInfo.SqlError = SqlInformation.SqlExceptionType.Others;

                pInfo.ExceptionMessage = ex.Message;

                if (conn.State == ConnectionState.Open)
                    conn.Close();

                return pInfo;
            }
            finally
            {
                // Closes the connection on every exit path, since the catch blocks return before
                // reaching any later code.
                if (conn.State == ConnectionState.Open)
                    conn.Close();
            }
        }
    }
}
