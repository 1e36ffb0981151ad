// Stands in for SQL Server: gives a PostgreSQL error SQL Server's error number and message.
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Npgsql;

namespace SqlServerStandIn
{
    static class Errors
    {
        public static string Map(PostgresException e, Dictionary<string, string> spelling, out int number)
        {
            string quoted = Spell(Regex.Match(e.MessageText, "\"([^\"]*)\"").Groups[1].Value, spelling);
            string table = Spell(e.TableName ?? "", spelling), column = Spell(e.ColumnName ?? "", spelling), constraint = e.ConstraintName ?? "";
            switch (e.SqlState)
            {
                case "42P01": number = 208; return "Invalid object name '" + quoted + "'.";
                case "42703":
                    {
                        string c = quoted;
                        Match m = Regex.Match(e.MessageText, @"column (\S+)\.(\S+) does not exist");
                        if (m.Success) c = Spell(m.Groups[2].Value, spelling);
                        number = 207; return "Invalid column name '" + c + "'.";
                    }
                case "23505":
                    number = constraint.EndsWith("_pkey") ? 2627 : 2601;
                    return number == 2627
                        ? "Violation of PRIMARY KEY constraint '" + constraint + "'. Cannot insert duplicate key in object 'dbo." + table + "'."
                        : "Cannot insert duplicate key row in object 'dbo." + table + "' with unique index '" + constraint + "'.";
                case "23503":
                    number = 547; return "The statement conflicted with the FOREIGN KEY constraint \"" + constraint + "\". The conflict occurred in table \"dbo." + table + "\".";
                case "23502":
                    number = 515; return "Cannot insert the value NULL into column '" + column + "', table 'dbo." + table + "'; column does not allow nulls. INSERT fails.";
                case "42702": number = 209; return "Ambiguous column name '" + quoted + "'.";
                case "42P07": number = 2714; return "There is already an object named '" + quoted + "' in the database.";
                case "42701": number = 2705; return "Column names in each table must be unique. Column name '" + quoted + "' in table '" + table + "' is specified more than once.";
                case "22007": case "22008": number = 241; return "Conversion failed when converting date and/or time from character string.";
                case "22P02": number = 8114; return "Error converting data type nvarchar to numeric.";
                case "22001": number = 8152; return "String or binary data would be truncated.";
                case "22003": number = 8115; return "Arithmetic overflow error converting expression to data type numeric.";
                case "22012": number = 8134; return "Divide by zero error encountered.";
                case "42601":
                    {
                        Match m = Regex.Match(e.MessageText, "at or near \"([^\"]*)\"");
                        number = 102; return "Incorrect syntax near '" + (m.Success ? m.Groups[1].Value : "") + "'.";
                    }
                case "42804": case "42883": number = 206; return "Operand type clash: " + e.MessageText;
                default: number = 50000; return e.MessageText;
            }
        }

        static string Spell(string name, Dictionary<string, string> spelling)
        {
            string s;
            return spelling.TryGetValue(name, out s) ? s : name;
        }
    }
}
