// Stand-in for SQL Server Management Objects (SMO, Microsoft.SqlServer.Management.Smo/.Common):
// only the members 002 DbSetup calls to run a table script. The served SMO package needs
// Microsoft.Data.SqlClient, whose .NET Framework build needs Windows; this one runs the script's
// GO-separated batches through the System.Data.SqlClient connection it is given.
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text.RegularExpressions;

namespace Microsoft.SqlServer.Management.Common
{
    public class ServerConnection
    {
        private readonly SqlConnection connection;

        public ServerConnection(SqlConnection sqlConnection)
        {
            connection = sqlConnection;
        }

        /// <summary>Runs each batch of the script (batches end at a line holding only GO); returns the rows affected.</summary>
        public int ExecuteNonQuery(string sqlCommand)
        {
            bool opened = false;
            if (connection.State != ConnectionState.Open)
            {
                // A login that failed just before (the database did not exist yet) leaves the pool of this
                // connection string refusing new opens for a while; the script's connection starts afresh.
                SqlConnection.ClearPool(connection);
                try
                {
                    connection.Open();
                }
                catch (SqlException ex)
                {
                    throw new ConnectionFailureException("Failed to connect to server " + connection.DataSource + ".", ex);
                }
                opened = true;
            }
            try
            {
                int rows = 0;
                foreach (string batch in Regex.Split(sqlCommand, @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                {
                    if (batch.Trim().Length == 0)
                        continue;
                    using (SqlCommand command = new SqlCommand(batch, connection))
                    {
                        command.CommandTimeout = 0;
                        try
                        {
                            rows += Math.Max(0, command.ExecuteNonQuery());
                        }
                        catch (SqlException ex)
                        {
                            throw new ExecutionFailureException("An exception occurred while executing a Transact-SQL statement or batch.", ex);
                        }
                    }
                }
                return rows;
            }
            finally
            {
                if (opened)
                    connection.Close();
            }
        }
    }

    public class ConnectionFailureException : Exception
    {
        public ConnectionFailureException(string message, Exception innerException) : base(message, innerException) { }
    }

    public class ExecutionFailureException : Exception
    {
        public ExecutionFailureException(string message, Exception innerException) : base(message, innerException) { }
    }
}

namespace Microsoft.SqlServer.Management.Smo
{
    using Microsoft.SqlServer.Management.Common;

    public class Server
    {
        public Server(ServerConnection serverConnection)
        {
            ConnectionContext = serverConnection;
        }

        public ServerConnection ConnectionContext { get; private set; }
    }
}
