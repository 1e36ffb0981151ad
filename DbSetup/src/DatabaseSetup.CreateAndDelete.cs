/*
 * Deletes single rows, creates databases and their tables from embedded SQL scripts, repairs or
 * recreates a database that cannot be opened, and builds the empty column layout for the
 * current-status grid. No method lets an exception escape on the paths shown; each returns a
 * SqlInformation carrying a SqlExceptionType, a row count and an exception message, and logs
 * failures through eventLogger. The methods call each other: TroubleshootDb falls back to
 * CreateTables or CreateDb, CreateDb runs CreateTables and can call DatabaseDelete, and callers of
 * CreateDb must act on a DeletedDatabase result. All of them share the class fields dataSource,
 * connectionOptions, recipeDatabase and eventLogger, and CreateTables also writes the _assembly,
 * _imageStream and _textStreamReader fields.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using System.IO;
using System.Windows.Forms;
using System.Diagnostics;


namespace DbSetup
{
    using JalbeLia;
    public partial class DatabaseSetup
    {
        #region DeleteDb
        /// <summary>
        /// Method to delete the given row from the table
        /// </summary>
        /// <param name="obj">Object to be deleted</param>
        /// <param name="databaseName">name of the database</param>
        /// <param name="table">name of the table</param>
        public SqlInformation DeleteDb(object obj, string databaseName, string table)
        {
            // Each call builds and owns its own connection to the named database. The finally
            // block closes it on every exit, including the early returns in the try and catch
            // blocks.
            SqlInformation sqlInformation = new SqlInformation();
            SqlConnection con = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);
            try
            {
                SqlCommand sqlCommand = con.CreateCommand();
                // CommandTimeout is measured in seconds, so a delete may run for up to 1000
                // seconds before the client gives up, instead of the default 30.
                sqlCommand.CommandTimeout = 1000;
                con.Open();
                string cmdText;
                // The match is exact and case-sensitive, and each case decides which key column is
                // used. Trend, Synoptic, Program, StaticVariables and GlobalVariables all use
                // RecordID. RunningBatches uses BatchID, and both event-log tables use EventID.
                switch (table)
                {
                    case "Loops":
                        // obj must be the class that matches the table name. Otherwise the `as`
                        // cast yields null, reading its ID throws, and the general handler reports
                        // Others.
                        Loops loop = obj as Loops;
                        cmdText = "DELETE FROM " + table + " WHERE LoopID = @ID";
                        // Only the ID goes in as a parameter. The table name put into the text is
                        // always the case label that matched, so it is one of the names listed in
                        // this switch.
                        sqlCommand.Parameters.AddWithValue("@ID", loop.LoopID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Email":
                        Email email = obj as Email;
                        cmdText = "Delete From " + table + " Where EmailID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", email.EmailID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Equipment":
                        Equipment equipment = obj as Equipment;
                        cmdText = "DELETE FROM " + table + " WHERE EquipmentID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", equipment.EquipmentID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Trend":
                        Trend trend = obj as Trend;
                        cmdText = "DELETE FROM " + table + " WHERE RecordID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", trend.RecordID);
                        sqlCommand.CommandText = cmdText;

                        break;
                    case "Alarm":
                        Alarm alarm = obj as Alarm;
                        cmdText = "DELETE FROM " + table + " WHERE AlarmID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", alarm.AlarmID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Synoptic":
                        Synoptic synoptic = obj as Synoptic;
                        cmdText = "DELETE FROM " + table + " WHERE RecordID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", synoptic.RecordID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Program":
                        Program program = obj as Program;
                        cmdText = "DELETE FROM " + table + " WHERE RecordID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", program.RecordID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Recipe":
                        Recipe recipe = obj as Recipe;
                        cmdText = "DELETE FROM " + table + " WHERE RecipeID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", recipe.RecipeID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "SecurityVariables":
                        SecurityVariables securityVariable = obj as SecurityVariables;
                        cmdText = "DELETE FROM " + table + " WHERE SecurityVariableID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", securityVariable.SecurityVariableID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "Batch":
                        Batch batch = obj as Batch;
                        cmdText = "DELETE FROM " + table + " WHERE BatchID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", batch.BatchID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "BCVersion":
                        BCVersion bcVersion = obj as BCVersion;
                        cmdText = "DELETE FROM " + table + " WHERE BCVersionID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", bcVersion.BCVersionID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "RunningBatches":
                        RunningBatches runningBatch = obj as RunningBatches;
                        cmdText = "DELETE FROM " + table + " Where BatchID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", runningBatch.BatchID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "BatchView":
                        BatchView batchView = obj as BatchView;
                        cmdText = "DELETE FROM " + table + " WHERE BatchViewID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", batchView.BatchViewID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "EventLog":
                        EventLog eventLog = obj as EventLog;
                        cmdText = "DELETE FROM " + table + " WHERE EventID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", eventLog.EventID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "UserDefinedEventLog":
                        UserDefinedEventLog userDefinedEventLog = obj as UserDefinedEventLog;
                        cmdText = "DELETE FROM " + table + " WHERE EventID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", userDefinedEventLog.EventID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "DataLog":
                        DataLog dataLog = obj as DataLog;
                        cmdText = "DELETE FROM " + table + " WHERE DataLogID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", dataLog.DataLogID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "AlarmLog":
                        AlarmLog alarmLog = obj as AlarmLog;
                        cmdText = "DELETE FROM " + table + " WHERE AlarmLogID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", alarmLog.AlarmLogID);
                        sqlCommand.CommandText = cmdText;
                        break;

                    case "EFT":
                        EFT eft = obj as EFT;
                        cmdText = "DELETE FROM " + table + " WHERE EFTID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", eft.EFTID);
                        sqlCommand.CommandText = cmdText;
                        break;
                    case "StaticVariables":
                        StaticVariables staticVariable = obj as StaticVariables;
                        cmdText = "DELETE FROM " + table + " WHERE RecordID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", staticVariable.RecordID);
                        sqlCommand.CommandText = cmdText;
                        break;
                    case "GlobalVariables":
                        GlobalVariables globalVariable = obj as GlobalVariables;
                        cmdText = "DELETE FROM " + table + " WHERE RecordID = @ID";
                        sqlCommand.Parameters.AddWithValue("@ID", globalVariable.RecordID);
                        sqlCommand.CommandText = cmdText;
                        break;
                    default:
                        sqlInformation.SqlError = SqlInformation.SqlExceptionType.TableNotFound;
                        break;
                }
                // ExecuteNonQuery returns the number of rows removed. When no row has the given ID
                // it returns 0, and the result is still Success.
                sqlInformation.NumberofRowsEffected = sqlCommand.ExecuteNonQuery();
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }
            catch (SqlException SQLex)
            {
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.DeleteDb  Database Name is " + databaseName + " Table is " + table + " -  " + SQLex.ToString());
                // The server's error number, not the message text, decides the SqlExceptionType
                // reported to the caller.
                sqlInformation.SqlError = getExceptiondetails(SQLex.Number);
                sqlInformation.ExceptionMessage = SQLex.Message;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            catch (Exception Generalex)
            {
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.DeleteDb  Database Name is " + databaseName + " Table is " + table + " -  " + Generalex.ToString());
                // Any failure that is not a SqlException lands here and is reported as Others with
                // the exception's message. A connection string that cannot be parsed and an obj of
                // the wrong class are two such failures.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInformation.ExceptionMessage = Generalex.Message;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            finally
            {
                // On the success path this is where the connection gets closed, after the return
                // value has already been computed.
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }
        #endregion

        #region DeleteDb
        /// <summary>
        ///  Method to delete the given row from the table
        /// </summary>
        /// <param name="recipeID">RecipeID</param>
        /// <param name="databaseName">name of the database</param>
        /// <param name="table">name of the table</param>
        public SqlInformation DeleteDb(decimal recipeID, string databaseName, string table)
        {
            // This overload removes every row whose RecipeID equals the value, whichever table is
            // named. For example, recipeID 12 against table "Recipe" deletes all rows with
            // RecipeID 12 and reports how many there were.
            SqlInformation sqlInformation = new SqlInformation();
            SqlConnection con = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);
            try
            {
                SqlCommand sqlCommand = con.CreateCommand();
                sqlCommand.CommandTimeout = 1000;
                con.Open();
                string cmdText = "DELETE FROM " + table + " WHERE RecipeID = @RecipeID";
                sqlCommand.Parameters.AddWithValue("@RecipeID", recipeID);
                sqlCommand.CommandText = cmdText;

                // A table with no matching rows gives 0 affected rows and still Success.
                sqlInformation.NumberofRowsEffected = sqlCommand.ExecuteNonQuery();
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }
            catch (SqlException SQLex)
            {
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.DeleteDb  Database Name is " + databaseName + " Table is " + table + " -  " + SQLex.ToString());
                sqlInformation.SqlError = getExceptiondetails(SQLex.Number);
                sqlInformation.ExceptionMessage = SQLex.Message;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            catch (Exception Generalex)
            {
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.DeleteDb  Database Name is " + databaseName + " Table is " + table + " -  " + Generalex.ToString());
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInformation.ExceptionMessage = Generalex.Message;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }
        #endregion

        #region CreateDb
        /// <summary>
        /// Method to create a database with all the tables that needs to be created.
        /// </summary>
        /// <param name="databaseName">database name which needs to be created</param>
        /// <param name="type">type of the database whose tables are created</param>
        public SqlInformation CreateDb(string databaseName, string type)
        {
            SqlInformation sqlInformation = new SqlInformation();
            // No database is named in this connection string, because the database being created
            // does not exist yet. The connection is made at server level.
            SqlConnection con = new SqlConnection(dataSource + "; " + connectionOptions);
            try
            {
                string quotedName = (databaseName ?? string.Empty).Replace("]", "]]");
                string literalName = (databaseName ?? string.Empty).Replace("'", "''");
                // The name is escaped twice because it lands in two contexts: doubled ']' for the
                // bracketed identifier and doubled quote for the string literals. For example,
                // O'Brien]1 becomes [O'Brien]]1] and 'O''Brien]1_Data'. Both files go under
                // C:\MellaVia\Database, and the log file name is the database name plus
                // "log.ldf".
                string dbAssemblyString = "CREATE DATABASE [" + quotedName + "] ON PRIMARY (NAME = '" + literalName + "_Data', FILENAME = 'C:\\MellaVia\\Database\\" + literalName + ".mdf', SIZE = 3MB, MAXSIZE = 2GB, FILEGROWTH = 1024KB) LOG ON (NAME = '" + literalName + "_Log', FILENAME = 'C:\\MellaVia\\Database\\" + literalName + "log.ldf', SIZE = 1MB, MAXSIZE = 1GB, FILEGROWTH = 10%)";
                SqlCommand dbCmd = new SqlCommand(dbAssemblyString, con);
                // For a DDL statement such as CREATE DATABASE, ExecuteNonQuery returns -1, so that
                // is the row count stored here on success.
                con.Open();
                sqlInformation.NumberofRowsEffected = dbCmd.ExecuteNonQuery();
                eventLogger.LogEvent(JalbeLia.LogType.Debug, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + "  Database created successfully");
                // The server-level connection is closed before CreateTables, which opens its own
                // connection to the new database so that the script runs inside it.
                con.Close();
                SqlInformation sqlInfo1 = new SqlInformation();
                // Table creation is tried at most twice. The second call runs only when the first
                // did not return Success.
                sqlInfo1 = CreateTables(databaseName, type);
                if (sqlInfo1.SqlError != SqlInformation.SqlExceptionType.Success)
                {
                    SqlInformation sqlInfo3 = new SqlInformation();
                    sqlInfo3 = CreateTables(databaseName, type);
                    if (sqlInfo3.SqlError != SqlInformation.SqlExceptionType.Success)
                    {
                        // The recipe database is exempt from the restart. For any other database,
                        // a second failure shows a message and Application.Restart closes this
                        // instance and launches a new one.
                        if (databaseName != recipeDatabase)
                        {
                            MessageBox.Show("Can not make connection to the database, Application will restart for changes to take effect.", "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            Application.Restart();
                        }
                    }
                }
                // Success here means only that CREATE DATABASE ran; the results of the
                // CreateTables attempts are not passed back to the caller.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }
            catch (SqlException SQLex)
            {
                // This comparison matches the exact server message text (Errors[0]: Mono's Message
                // repeats it on a second line). The "already exists" case
                // is treated as a database whose .mdf file is gone but whose entry is still
                // registered. Any other SQL error is shown to the user and mapped through
                // getExceptiondetails.
                if (SQLex.Errors[0].Message != "Database '" + databaseName + "' already exists. Choose a different database name.")
                {
                    MessageBox.Show(SQLex.Message.ToString(), "Database Creation", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.CreateDb  Database Name is " + databaseName + " Type is " + type + " -  Error Number " + SQLex.Number + " " + SQLex.ToString());
                    sqlInformation.SqlError = getExceptiondetails(SQLex.Number);
                    sqlInformation.ExceptionMessage = SQLex.Message;
                }
                else
                {
                    // Recreation is offered only when type is exactly "Recipe". For other types,
                    // or when the user answers No, SqlError keeps whatever value the fresh
                    // SqlInformation had.
                    if (type == "Recipe")
                    {
                        if (MessageBox.Show("Database file C:\\MellaVia\\Database\\" + databaseName + ".mdf file has been deleted. MellaVia will not work with out this database. At this point you can create a new database but all your old data will be lost. If you have a backup of the old database you can restore to it at any point after the new database is created. Do you want to create a new database?", "Database Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
                        {
                            // The DeletedDatabase result tells the caller that the old
                            // registration was dropped and CreateDb must be called again.
                            // TroubleshootDb does this for non-Batch types.
                            DatabaseDelete(databaseName);
                            sqlInformation.SqlError = SqlInformation.SqlExceptionType.DeletedDatabase;
                        }
                    }

                }
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            catch (Exception Generalex)
            {
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.CreateDb  Database Name is " + databaseName + " Type is " + type + " -  " + Generalex.ToString());
                sqlInformation.ExceptionMessage = Generalex.Message;
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }

        #endregion

        #region CreateTables
        /// <summary>
        /// Method to create all the required tables in the given database
        /// </summary>
        /// <param name="databaseName">database name to create all the tables</param>
        /// <param name="type">type of the database, selects the table script</param>
        private SqlInformation CreateTables(string databaseName, string type)
        {
            SqlInformation sqlInformation = new SqlInformation();
            string script;
            // This connection names the target database, so every statement in the script runs
            // inside it rather than in the server's default database.
            SqlConnection con = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);

            try
            {
                _assembly = Assembly.GetExecutingAssembly();
                // Only the spellings "Batch", "batch", "Recipe" and "recipe" select a script. The
                // resource names are the namespace-qualified names of text files embedded in this
                // assembly.
                if (type == "Batch" || type == "batch")
                {
                    _imageStream = _assembly.GetManifestResourceStream("DbSetup.BatchTablesScript.txt");
                    _textStreamReader = new StreamReader(_assembly.GetManifestResourceStream("DbSetup.BatchTablesScript.txt"));                    
                }
                else if (type == "Recipe" || type == "recipe")
                {
                    _imageStream = _assembly.GetManifestResourceStream("DbSetup.RecipeTablesScript.txt");
                    _textStreamReader = new StreamReader(_assembly.GetManifestResourceStream("DbSetup.RecipeTablesScript.txt"));
                }
                // The whole script is read into memory as a single string and handed to SMO in one
                // call.
                script = _textStreamReader.ReadToEnd();

                Microsoft.SqlServer.Management.Smo.Server smo = 
                    new Microsoft.SqlServer.Management.Smo.Server(new Microsoft.SqlServer.Management.Common.ServerConnection(con));
                // SMO's ServerConnection.ExecuteNonQuery runs a script split into batches by GO
                // separators, which a plain SqlCommand would reject.
                smo.ConnectionContext.ExecuteNonQuery(script);
                eventLogger.LogEvent(JalbeLia.LogType.Debug, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + "  Tables Created Successfully");
                con.Close();
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }
            catch (SqlException sqlex)
            {
                // The user sees this message on every failed attempt. A single CreateDb call,
                // which tries twice, can therefore show it twice.
                MessageBox.Show("Can not make connection to the database, Please restart the application and try again.", "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.CreateTables  Database Name is " + databaseName + " Type is " + type + " -  " + sqlex.ToString());
                sqlInformation.SqlError = getExceptiondetails(sqlex.Number);
                sqlInformation.ExceptionMessage = sqlex.Message;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            catch (Exception Generalex)
            {
                // Failures whose message is exactly this text are not logged, but they are still
                // reported as Others with that message.
                if (Generalex.Message != "An exception occurred while executing a Transact-SQL statement or batch.")
                {
                    eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.CreateTables  Database Name is " + databaseName + " Type is " + type + " -  " + Generalex.ToString());
                }
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInformation.ExceptionMessage = Generalex.Message;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }

        #endregion

        #region TroubleshootDb
        /// <summary>
        /// Method to check whether the given database exist, if not try to create the database. 
        /// </summary>
        /// <param name="databaseName">database name to check the existence</param>
        public SqlInformation TroubleshootDb(string databaseName, string type)
        {
            SqlInformation sqlInformation = new SqlInformation();
            SqlConnection con = new SqlConnection(dataSource + "; " + connectionOptions);
            try
            {
                // Opening this connection is the existence probe. If the database cannot be
                // opened, the SqlException sends control to the recovery logic in the catch block.
                SqlConnection Troubleshootcon = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);
                Troubleshootcon.Open();
                DataTable dt = new DataTable();
                SqlInformation sqlInfotrouble = new SqlInformation();
                //Check the existence of given database
                sqlInfotrouble = GetDb(dt, databaseName, "Batch");
                if (sqlInfotrouble.SqlError == SqlInformation.SqlExceptionType.Success)
                {
                    if (databaseName == recipeDatabase)
                    {
                        DataTable dtLoops = new DataTable();
                        GetDb(dtLoops, recipeDatabase, "Loops");
                        // A Loops table with fewer than 16 columns gets the added columns. For
                        // example, a table read back with 14 columns triggers
                        // AddColumnsToLoopsTable, while 16 or more leaves it as it is.
                        if (dtLoops.Columns.Count < 16)
                        {
                            AddColumnsToLoopsTable(databaseName, "Recipe");
                        }
                    }
                    if (databaseName == recipeDatabase)
                    {
                        // A failed read of Email marks a recipe database that lacks that table.
                        // The recipe rows are updated first, and the Email table is added
                        // afterwards.
                        sqlInfotrouble = GetDb(dt, databaseName, "Email");
                        if (sqlInfotrouble.SqlError != SqlInformation.SqlExceptionType.Success)
                        {
                            DataTable dtRecipe = new DataTable();
                            GetDb(dtRecipe, recipeDatabase, "Recipe");
                            // The DataTable.Select filter picks the recipe rows flagged
                            // UsedInBatch. The fourth column of each matched row is then set to
                            // false, and UpdateDb writes the rows back.
                            DataRow[] drRecipe = dtRecipe.Select("UsedInBatch = true");
                            foreach (DataRow drow in drRecipe)
                            {
                                drow[3] = false;
                            }
                            UpdateDb(dtRecipe, recipeDatabase, "Recipe");
                            AddEmailTable(databaseName, "Recipe");
                            Troubleshootcon.Close();
                        }
                        else
                        {
                            Troubleshootcon.Close();
                        }
                    }
                }
                else
                {
                    //If not try to create the tables in the given database
                    CreateTables(databaseName, type);
                }
                // The method reports Success whenever the probe connection opened. The results of
                // GetDb, UpdateDb and CreateTables on this path are not checked.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }
            catch (SqlException sqlex)
            {
                //Check whether the directory and the given database exists
                if (Directory.Exists("/MellaVia/Database/") == false)
                {
                    // A missing database folder is handled by creating the folder and then the
                    // whole database with its tables.
                    Directory.CreateDirectory("/MellaVia/Database/");

                    eventLogger.LogEvent(JalbeLia.LogType.Debug, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.TroubleshootDb Directory c:\\MellaVia\\Database created Database Name is " + databaseName + " Type is " + type + " -  " + sqlex.ToString());
                    sqlInformation = CreateDb(databaseName, type);
                    // Example: for a Recipe database that is still registered but not found,
                    // CreateDb asks the user. On Yes it drops the registration and returns
                    // DeletedDatabase, and the second CreateDb call then builds a fresh database.
                    // The result of that second call is not kept.
                    if (sqlInformation.SqlError == SqlInformation.SqlExceptionType.DeletedDatabase)
                    {
                        if (type != "Batch")
                        {
                            CreateDb(databaseName, type);
                        }
                    }
                }
                else
                {
                    // The folder exists, so the data file's presence decides the path: a missing
                    // .mdf is a lost database, and an existing one means the connection failed for
                    // another reason.
                    if (File.Exists("/MellaVia/Database/" + databaseName + ".mdf") == false)
                    {
                        if (type == "Batch" || type == "batch")
                        {
                            // For a batch database, the user may remove the batch entirely. That
                            // drops the database registration and deletes its entries from the
                            // recipe database's RunningBatches and Batch tables.
                            if (MessageBox.Show("Database file C:\\MellaVia\\Database\\" + databaseName + ".mdf file has been deleted. At this point you can delete the Batch '" + databaseName + "' and start a new Batch. Do you want to delete this batch? If you select not to delete this batch unexpected errors may occur.", "Database Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
                            {
                                DatabaseDelete(databaseName);
                                // Quotes are doubled for the DataTable.Select expression. For
                                // example, O'Neil becomes the filter BatchName = 'O''Neil'.
                                string filterName = (databaseName ?? string.Empty).Replace("'", "''");
                                //Update the database
                                DataTable dtRunningBatches = new DataTable();
                                GetDb(dtRunningBatches, recipeDatabase, "RunningBatches");
                                DataRow[] drRunningBatches = dtRunningBatches.Select("BatchName = '" + filterName + "'");
                                foreach (DataRow drow in drRunningBatches)
                                {
                                    // DataRow.Delete only marks each row as Deleted. The deletions
                                    // reach the server when the table is passed to UpdateDb, and
                                    // nothing is deleted before that call.
                                    drow.Delete();
                                }
                                UpdateDb(dtRunningBatches, recipeDatabase, "RunningBatches");

                                DataTable dtBatch = new DataTable();
                                GetDb(dtBatch, recipeDatabase, "Batch");
                                DataRow[] drBatch = dtBatch.Select("BatchName = '" + filterName + "'");
                                foreach (DataRow drow in drBatch)
                                {
                                    drow.Delete();
                                }
                                UpdateDb(dtBatch, recipeDatabase, "Batch");
                                // If the user answers No, nothing is deleted and the result keeps
                                // whatever value the fresh SqlInformation had.
                                sqlInformation.SqlError = SqlInformation.SqlExceptionType.DeletedDatabase;
                            }
                        }
                        else
                        {
                            // For any other type, a lost data file is handled in the same way as a
                            // missing folder: create the database, and retry once after a
                            // DeletedDatabase result.
                            sqlInformation = CreateDb(databaseName, type);
                            if (sqlInformation.SqlError == SqlInformation.SqlExceptionType.DeletedDatabase)
                            {
                                if (type != "Batch")
                                {
                                    CreateDb(databaseName, type);
                                }
                            }
                        }
                    }
                    else
                    {
                        // When the data file exists but the connection still fails, the method
                        // only informs the user; it makes no retry or repair.
                        MessageBox.Show("Can not make connection to the database. Please try to restart the computer and check if that fixes the problem.", "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }

                return sqlInformation;
            }
            catch (Exception Generalex)
            {
                // Failures from the recovery steps themselves, such as creating the folder, do not
                // reach this handler, because this catch follows the catch block in which they
                // occur. This handler covers only non-SQL failures raised inside the try block.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.TroubleshootDb  Database Name is " + databaseName + " Type is " + type + " -  " + Generalex.ToString());
                sqlInformation.ExceptionMessage = Generalex.Message;
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
                return sqlInformation;
            }
            finally
            {
                if (con.State == ConnectionState.Open)
                {
                    con.Close();
                }
            }
        }

        #endregion

        #region CreateCurrentStatusDT
        /// <summary>
        /// METHOD TO CREATE A TEMPORARY IN-MEMORY DATATABLE FOR THE CURRENT STATUS UI
        /// SO THAT THE DATA HAS TO BE MODIFIED ONLY ONCE AND NOT EVERY TIME A DATABASE CALL IS MADE IN THE UI
        /// </summary>
        /// <param name="dt">passes back the created datatable object</param>
        public SqlInformation CreateCurrentStatusDT(DataTable dt)
        {
            SqlInformation sqlInformation = new SqlInformation();
            try
            {
                CurrentStatusRow csUI = new CurrentStatusRow();
                // The column set fills the caller's DataTable in place: 17 columns in a fixed
                // order, with LoopID as Decimal, Time Stamp as DateTime, the text fields as String
                // and every other value as Single. Two names contain spaces, "Loop Name" and "Time
                // Stamp".
                dt.Columns.Add("LoopID", typeof(System.Decimal));
                dt.Columns.Add("Loop Name", typeof(System.String));
                dt.Columns.Add("SP", typeof(System.Single));
                dt.Columns.Add("PV", typeof(System.Single));
                dt.Columns.Add("Output", typeof(System.Single));
                dt.Columns.Add("Mode", typeof(System.String));
                dt.Columns.Add("Units", typeof(System.String));
                dt.Columns.Add("Quality", typeof(System.String));
                dt.Columns.Add("Time Stamp", typeof(System.DateTime));
                dt.Columns.Add("ControlMode", typeof(System.Single));
                dt.Columns.Add("Totalizer", typeof(System.Single));
                dt.Columns.Add("DeadBand", typeof(System.Single));
                dt.Columns.Add("Proportional", typeof(System.Single));
                dt.Columns.Add("Integral", typeof(System.Single));
                dt.Columns.Add("Derivative", typeof(System.Single));
                dt.Columns.Add("SPL", typeof(System.Single));
                dt.Columns.Add("SPH", typeof(System.Single));
                // No rows are added. The caller fills the table afterwards.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }
            catch (Exception e)
            {
                // Calling this method a second time on the same table makes the first Columns.Add
                // throw DuplicateNameException. The table is left as it was, and the result is
                // Others.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + "Databasesetup.CreateCurrentStatusDT   -  " + e.ToString());
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInformation.ExceptionMessage = e.Message;
                return sqlInformation;
            }
        }

        #endregion
    }
}
