using System;
using System.Data;
using System.Data.SqlClient;

namespace DbSetup
{
    using JalbeLia;

    public partial class DatabaseSetup
    {
        /// <summary>
        /// Maps a SQL Server error number to the application's own error kind.
        /// </summary>
        private SqlInformation.SqlExceptionType getExceptiondetails(int sqlErrorNumber)
        {
            switch (sqlErrorNumber)
            {
                case -2: case -1: case 2: case 53: case 10060: case 10061:
                    return SqlInformation.SqlExceptionType.CouldNotConnectToServer;
                case 18456:
                    return SqlInformation.SqlExceptionType.LoginFailed;
                case 547:
                    return SqlInformation.SqlExceptionType.ForeignKeyViolation;
                case 2601:
                    return SqlInformation.SqlExceptionType.UniqueConstriantViolation;
                case 2627:
                    return SqlInformation.SqlExceptionType.PrimaryKeyViolation;
                case 1801:
                    return SqlInformation.SqlExceptionType.DatabaseAlreadyExists;
                case 911:
                    return SqlInformation.SqlExceptionType.CouldNotFindDB;
                case 4060:
                    return SqlInformation.SqlExceptionType.CouldNotOpenDB;
                default:
                    return SqlInformation.SqlExceptionType.Others;
            }
        }

        /// <summary>
        /// Drops the given database, so that CreateDb can make it again.
        /// </summary>
        private SqlInformation DatabaseDelete(string databaseName)
        {
            // Pooled connections still open on the database would keep it in use.
            SqlConnection.ClearAllPools();
            return RunOnServer(dataSource + "; " + connectionOptions, "DROP DATABASE [" + (databaseName ?? string.Empty).Replace("]", "]]") + "]", "DatabaseDelete", databaseName);
        }

        /// <summary>
        /// Adds the tag and spare columns that an older Loops table (up to LoopShutdown, and
        /// RecipeID in the recipe database) does not have yet.
        /// </summary>
        private SqlInformation AddColumnsToLoopsTable(string databaseName, string type)
        {
            string columns = "";
            foreach (string column in new string[] { "OPCServerTagIDP", "OPCServerTagIDI", "OPCServerTagIDD", "OPCServerTagIDDB", "OPCServerTagIDCM", "OPCServerTagIDTotal",
                "OPCServerTagIDSPL", "OPCServerTagIDSPH", "Unused1", "Unused2", "Unused3", "Unused4", "Unused5" })
            {
                columns += (columns.Length == 0 ? "" : ", ") + column + " nvarchar(255) NULL";
            }
            return RunOnServer(dataSource + ";database=" + databaseName + "; " + connectionOptions, "ALTER TABLE Loops ADD " + columns, "AddColumnsToLoopsTable", databaseName);
        }

        /// <summary>
        /// Creates the Email table in a database made before it existed; the recipe database's
        /// table ends with RecipeID.
        /// </summary>
        private SqlInformation AddEmailTable(string databaseName, string type)
        {
            string cmdText = "CREATE TABLE Email (EmailID numeric(18, 0) IDENTITY(1, 1) NOT NULL PRIMARY KEY, EmailTo nvarchar(255) NULL, SMTPServer nvarchar(255) NULL, " +
                "UserName nvarchar(255) NULL, Password nvarchar(255) NULL, EmailFrom nvarchar(255) NULL, PortNumber int NULL, Col1 nvarchar(255) NULL, Col2 nvarchar(255) NULL" +
                (type == "Recipe" || type == "recipe" ? ", RecipeID numeric(18, 0) NULL)" : ")");
            return RunOnServer(dataSource + ";database=" + databaseName + "; " + connectionOptions, cmdText, "AddEmailTable", databaseName);
        }

        private SqlInformation RunOnServer(string connectionString, string cmdText, string method, string databaseName)
        {
            SqlInformation sqlInformation = new SqlInformation();
            using (SqlConnection con = new SqlConnection(connectionString))
            {
                try
                {
                    SqlCommand sqlCommand = new SqlCommand(cmdText, con);
                    sqlCommand.CommandTimeout = 1000;
                    con.Open();
                    sqlInformation.NumberofRowsEffected = sqlCommand.ExecuteNonQuery();
                    sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                }
                catch (SqlException SQLex)
                {
                    eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " Databasesetup." + method + "  Database Name is " + databaseName + " -  " + SQLex.ToString());
                    sqlInformation.SqlError = getExceptiondetails(SQLex.Number);
                    sqlInformation.ExceptionMessage = SQLex.Message;
                }
            }
            return sqlInformation;
        }
    }
}
