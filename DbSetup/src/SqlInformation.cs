/*
 * Reports the outcome of a database call as an error kind, a row count and a message.
 */
namespace DbSetup
{
    public class SqlInformation
    {
        /// <summary>
        /// Success has ordinal 0, so a new SqlInformation reports Success until SqlError is set.
        /// </summary>
        public enum SqlExceptionType
        {
            Success,
            TableNotFound,
            CouldNotConnectToServer,
            LoginFailed,
            ForeignKeyViolation,
            UniqueConstriantViolation,
            PrimaryKeyViolation,
            DatabaseAlreadyExists,
            CouldNotFindDB,
            CouldNotOpenDB,
            Others,
            DeletedDatabase
        }
        public SqlExceptionType SqlError { get; set;}
        public int NumberofRowsEffected { get; set; }
        public string ExceptionMessage { get; set; }
    }
}
