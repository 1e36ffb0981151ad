/*
 * Reads every row of an open SqlDataReader into typed record objects and appends them to an
 * ArrayList supplied by the caller. The table name picks the record type, and each result set the
 * reader holds is mapped to that one type. The outcome comes back in a SqlInformation whose row
 * count is the list's size after the read. When the database name equals the recipeDatabase
 * member, several tables carry an extra RecipeID column, which adds or shifts the column ordinals
 * read. Read failures are logged through eventLogger and turned into a SqlInformation error kind
 * rather than rethrown.
 */
namespace DbSetup
{
    using System;
    using System.Collections;
    using System.Data.SqlClient;
    using System.Diagnostics;
    using System.Windows.Forms;
    using JalbeLia;

    public partial class DatabaseSetup
    {
        /// <summary>
        /// Fills al from myReader and returns a status. al is only appended to, never cleared, so
        /// NumberofRowsEffected counts whatever the list already held plus the rows read. For
        /// example, a list holding 3 items and a reader with 5 Loops rows gives 8. The reader is
        /// read to its end but not closed or disposed here, so the caller keeps ownership of it.
        /// </summary>
        private SqlInformation getArrayFromReader(ArrayList al, SqlDataReader myReader, string databaseName, string table)
        {
            // A single status object is created up front, and every return statement hands it
            // back, whether the read succeeded, hit an unknown table or failed.
            SqlInformation information = new SqlInformation();
            // The try covers the whole dispatch. If a read fails partway, the rows already
            // appended stay in al, and both catch blocks report that partial count.
            try
            {
                // str is just a copy of table for the comparisons. C# string == is ordinal and
                // case-sensitive, so a name like "loops" or "Loops " matches no branch and ends in
                // TableNotFound.
                string str;
                // A null table fails the null test in every branch and falls through to the final
                // else. Loops rows span 27 columns, ordinals 0 to 26, or 28 in the recipe
                // database.
                if (((str = table) != null) && (str == "Loops"))
                {
                    // The do/while runs the row loop once for each result set. NextResult moves to
                    // the next set and returns false after the last one, so several SELECTs over
                    // Loops merge into one list. If there are no rows, nothing is added and al
                    // keeps its earlier contents.
                    do
                    {
                        while (myReader.Read())
                        {
                            // A new Loops object is built for each row. Columns are read by fixed
                            // position, so the query must return them in exactly this order.
                            Loops loops = new Loops();
                            // LoopID is read with no DBNull check. A NULL here makes GetDecimal
                            // throw, which lands in the general catch and reports Others.
                            loops.LoopID = myReader.GetDecimal(0);
                            // Nullable text columns are checked with GetValue first because the
                            // typed getters throw on DBNull. A NULL becomes a C# null instead.
                            loops.UserName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            loops.LoopName = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            loops.AliasName = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            // The value is read as a double and narrowed to float, which keeps
                            // only about seven significant digits: 1234567.89 is stored as
                            // 1234567.875.
                            loops.InitialSetpoint = (myReader.GetValue(4) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(4));
                            // Unlike LoopID, EquipmentID is nullable here, so a NULL in the
                            // equipment column maps to null instead of throwing.
                            loops.EquipmentID = (myReader.GetValue(5) is DBNull) ? ((decimal?) null) : ((decimal?) myReader.GetDecimal(5));
                            loops.OPCServerTagSP = (myReader.GetValue(6) is DBNull) ? null : myReader.GetString(6);
                            loops.OPCServerTagPV = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            loops.OPCServerTagOUT = (myReader.GetValue(8) is DBNull) ? null : myReader.GetString(8);
                            loops.OPCServerTagMODE = (myReader.GetValue(9) is DBNull) ? null : myReader.GetString(9);
                            loops.OPCServerTagUNITS = (myReader.GetValue(10) is DBNull) ? null : myReader.GetString(10);
                            // The three flag columns use GetBoolean with no DBNull check, so they
                            // must be non-null bit columns or the read throws.
                            loops.InActive = myReader.GetBoolean(11);
                            loops.LoopShutdownable = myReader.GetBoolean(12);
                            loops.LoopShutdown = myReader.GetBoolean(13);
                            // num is the shift applied to every ordinal from 14 on. It is 0 for
                            // other databases and 1 for the recipe database, where RecipeID takes
                            // position 14.
                            int num = 0;
                            // Only an exact, same-case match with recipeDatabase turns on the
                            // extra column. Any other database name reads the layout without
                            // RecipeID.
                            if (databaseName == recipeDatabase)
                            {
                                num = 1;
                                // When present, RecipeID is required: it is read with GetDecimal
                                // and no DBNull check.
                                loops.RecipeID = myReader.GetDecimal(14);
                            }
                            // With the shift, OPCServerTagProp reads ordinal 14 normally and 15 in
                            // the recipe database. The same +1 carries through to Unused5, which
                            // reads 26 or 27.
                            loops.OPCServerTagProp = (myReader.GetValue(14 + num) is DBNull) ? null : myReader.GetString(14 + num);
                            loops.OPCServerTagIntegral = (myReader.GetValue(15 + num) is DBNull) ? null : myReader.GetString(15 + num);
                            loops.OpcServerTagDerivative = (myReader.GetValue(16 + num) is DBNull) ? null : myReader.GetString(16 + num);
                            loops.OPCServerTagDeadBand = (myReader.GetValue(17 + num) is DBNull) ? null : myReader.GetString(17 + num);
                            loops.OPCServerTagControlMode = (myReader.GetValue(18 + num) is DBNull) ? null : myReader.GetString(18 + num);
                            loops.OPCServerTagTotalizer = (myReader.GetValue(19 + num) is DBNull) ? null : myReader.GetString(19 + num);
                            loops.OPCServerTagSPL = (myReader.GetValue(20 + num) is DBNull) ? null : myReader.GetString(20 + num);
                            loops.OPCServerTagSPH = (myReader.GetValue(21 + num) is DBNull) ? null : myReader.GetString(21 + num);
                            // Unused1 to Unused5 are read like the other text columns, so the
                            // result set must still contain all five, or the higher ordinals go
                            // out of range.
                            loops.Unused1 = (myReader.GetValue(22 + num) is DBNull) ? null : myReader.GetString(22 + num);
                            loops.Unused2 = (myReader.GetValue(23 + num) is DBNull) ? null : myReader.GetString(23 + num);
                            loops.Unused3 = (myReader.GetValue(24 + num) is DBNull) ? null : myReader.GetString(24 + num);
                            loops.Unused4 = (myReader.GetValue(25 + num) is DBNull) ? null : myReader.GetString(25 + num);
                            loops.Unused5 = (myReader.GetValue(26 + num) is DBNull) ? null : myReader.GetString(26 + num);
                            // Items go into the ArrayList as plain objects, so callers must cast
                            // each one back to Loops.
                            al.Add(loops);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Email"))
                {
                    // Email rows have nine columns, 0 to 8. In the recipe database RecipeID
                    // follows at 9. Because it is appended at the end, no other ordinal moves,
                    // unlike the Loops layout.
                    do
                    {
                        while (myReader.Read())
                        {
                            Email email = new Email();
                            email.EmailID = myReader.GetDecimal(0);
                            email.EmailTo = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            email.SMTPServer = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            email.UserName = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            // Password is read like any other nullable text column; a NULL gives
                            // null.
                            email.Password = (myReader.GetValue(4) is DBNull) ? null : myReader.GetString(4);
                            email.EmailFrom = (myReader.GetValue(5) is DBNull) ? null : myReader.GetString(5);
                            // PortNumber uses GetInt32, so the column must be a SQL int. Any other
                            // integer type makes the getter throw InvalidCastException, which is
                            // reported as Others.
                            email.PortNumber = (myReader.GetValue(6) is DBNull) ? null : ((int?) myReader.GetInt32(6));
                            email.Col1 = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            email.Col2 = (myReader.GetValue(8) is DBNull) ? null : myReader.GetString(8);
                            // RecipeID is read, and so required, only in the recipe database.
                            // Elsewhere the property is left unset.
                            if (databaseName == recipeDatabase)
                            {
                                email.RecipeID = myReader.GetDecimal(9);
                            }
                            al.Add(email);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Equipment"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // Equipment needs non-null bit columns at 11 and 12. In the recipe
                            // database RecipeID is read at 13.
                            Equipment equipment = new Equipment();
                            equipment.EquipmentID = myReader.GetDecimal(0);
                            equipment.EquipmentName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            equipment.UserName = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            equipment.Description = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            // ConnectionID is an optional int, so a NULL maps to null rather than
                            // 0.
                            equipment.ConnectionID = (myReader.GetValue(4) is DBNull) ? null : ((int?) myReader.GetInt32(4));
                            equipment.OPCServerName = (myReader.GetValue(5) is DBNull) ? null : myReader.GetString(5);
                            equipment.CtrlVer = (myReader.GetValue(6) is DBNull) ? null : myReader.GetString(6);
                            equipment.Name = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            equipment.Type = (myReader.GetValue(8) is DBNull) ? null : myReader.GetString(8);
                            equipment.Lock = (myReader.GetValue(9) is DBNull) ? null : myReader.GetString(9);
                            equipment.SoftVer = (myReader.GetValue(10) is DBNull) ? null : myReader.GetString(10);
                            equipment.DeviceLockable = myReader.GetBoolean(11);
                            equipment.Locked = myReader.GetBoolean(12);
                            if (databaseName == recipeDatabase)
                            {
                                equipment.RecipeID = myReader.GetDecimal(13);
                            }
                            al.Add(equipment);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Trend"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // Trend reads RecordID, TrendID, TrendPOS and LoopID with no DBNull
                            // checks, so all four columns must be non-null.
                            Trend trend = new Trend();
                            trend.RecordID = myReader.GetDecimal(0);
                            trend.TrendID = myReader.GetDecimal(1);
                            trend.TrendPOS = myReader.GetInt32(2);
                            trend.TrendViewName = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            trend.LoopID = myReader.GetDecimal(4);
                            trend.Param = (myReader.GetValue(5) is DBNull) ? null : myReader.GetString(5);
                            trend.Format = (myReader.GetValue(6) is DBNull) ? null : myReader.GetString(6);
                            trend.DisplayHigh = (myReader.GetValue(7) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(7));
                            trend.DisplayLow = (myReader.GetValue(8) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(8));
                            // StartTime and EndTime are read as plain ints, not DateTime values,
                            // so these columns must be SQL int.
                            trend.StartTime = myReader.GetInt32(9);
                            trend.EndTime = myReader.GetInt32(10);
                            trend.Color = (myReader.GetValue(11) is DBNull) ? null : myReader.GetString(11);
                            // In the recipe database RecipeID follows Color at ordinal 12.
                            if (databaseName == recipeDatabase)
                            {
                                trend.RecipeID = myReader.GetDecimal(12);
                            }
                            al.Add(trend);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Alarm"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // Alarm requires AlarmID and LoopID at 0 and 1. The text and limit
                            // columns after them may be NULL.
                            Alarm alarm = new Alarm();
                            alarm.AlarmID = myReader.GetDecimal(0);
                            alarm.LoopID = myReader.GetDecimal(1);
                            alarm.Type = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            // Each of the four limits is a nullable float narrowed from double, so
                            // a missing limit stays null instead of becoming 0.
                            alarm.LoLoLim = (myReader.GetValue(3) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(3));
                            alarm.LoLim = (myReader.GetValue(4) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(4));
                            alarm.HiHiLim = (myReader.GetValue(5) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(5));
                            alarm.HiLim = (myReader.GetValue(6) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(6));
                            alarm.LoShutDownList = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            alarm.HiShutDownList = (myReader.GetValue(8) is DBNull) ? null : myReader.GetString(8);
                            alarm.Priority = (myReader.GetValue(9) is DBNull) ? null : myReader.GetString(9);
                            // Enable and Audible must be non-null. UserName comes after them at
                            // 12, and RecipeID at 13 in the recipe database.
                            alarm.Enable = myReader.GetBoolean(10);
                            alarm.Audible = myReader.GetBoolean(11);
                            alarm.UserName = (myReader.GetValue(12) is DBNull) ? null : myReader.GetString(12);
                            if (databaseName == recipeDatabase)
                            {
                                alarm.RecipeID = myReader.GetDecimal(13);
                            }
                            al.Add(alarm);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Security"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // Security rows carry only an id, a user name and an access level. In
                            // the recipe database RecipeID is at 3.
                            Security security = new Security();
                            security.SecurityID = myReader.GetDecimal(0);
                            security.UserName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            security.AccessLevel = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            if (databaseName == recipeDatabase)
                            {
                                security.RecipeID = myReader.GetDecimal(3);
                            }
                            al.Add(security);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Synoptic"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // For Synoptic, RecordID and SynopticID are both required decimals,
                            // and LoopID at 4 may be NULL.
                            Synoptic synoptic = new Synoptic();
                            synoptic.RecordID = myReader.GetDecimal(0);
                            synoptic.SynopticID = myReader.GetDecimal(1);
                            synoptic.SynopticViewName = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            synoptic.Element = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            synoptic.LoopID = (myReader.GetValue(4) is DBNull) ? ((decimal?) null) : ((decimal?) myReader.GetDecimal(4));
                            synoptic.Param = (myReader.GetValue(5) is DBNull) ? null : myReader.GetString(5);
                            synoptic.Format = (myReader.GetValue(6) is DBNull) ? null : myReader.GetString(6);
                            // The X1, Y1, X2, Y2 coordinates at 7 to 10 are read with GetInt32 and
                            // no DBNull check, so all four must be non-null ints.
                            synoptic.X1 = myReader.GetInt32(7);
                            synoptic.Y1 = myReader.GetInt32(8);
                            synoptic.X2 = myReader.GetInt32(9);
                            synoptic.Y2 = myReader.GetInt32(10);
                            synoptic.DisplayHigh = (myReader.GetValue(11) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(11));
                            synoptic.DisplayLow = (myReader.GetValue(12) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(12));
                            synoptic.Color = (myReader.GetValue(13) is DBNull) ? null : myReader.GetString(13);
                            synoptic.UserName = (myReader.GetValue(14) is DBNull) ? null : myReader.GetString(14);
                            // In the recipe database RecipeID is read after UserName, at ordinal
                            // 15.
                            if (databaseName == recipeDatabase)
                            {
                                synoptic.RecipeID = myReader.GetDecimal(15);
                            }
                            al.Add(synoptic);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Program"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // Program rows span ordinals 0 to 20. They have two optional loop ids
                            // at 4 and 5 and four optional integer inputs at 12 to 15.
                            Program program = new Program();
                            program.RecordID = myReader.GetDecimal(0);
                            program.ProgramID = myReader.GetDecimal(1);
                            program.ProgramViewName = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            program.Element = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            program.LoopID1 = (myReader.GetValue(4) is DBNull) ? ((decimal?) null) : ((decimal?) myReader.GetDecimal(4));
                            program.LoopID2 = (myReader.GetValue(5) is DBNull) ? ((decimal?) null) : ((decimal?) myReader.GetDecimal(5));
                            program.Param1 = (myReader.GetValue(6) is DBNull) ? null : myReader.GetString(6);
                            program.Param2 = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            // The coordinates at 8 to 11 and the Active flag at 16 are required
                            // and throw on NULL.
                            program.X1 = myReader.GetInt32(8);
                            program.Y1 = myReader.GetInt32(9);
                            program.X2 = myReader.GetInt32(10);
                            program.Y2 = myReader.GetInt32(11);
                            program.Input1 = (myReader.GetValue(12) is DBNull) ? null : ((int?) myReader.GetInt32(12));
                            program.Input2 = (myReader.GetValue(13) is DBNull) ? null : ((int?) myReader.GetInt32(13));
                            program.Input3 = (myReader.GetValue(14) is DBNull) ? null : ((int?) myReader.GetInt32(14));
                            program.Input4 = (myReader.GetValue(15) is DBNull) ? null : ((int?) myReader.GetInt32(15));
                            program.Active = myReader.GetBoolean(16);
                            // Value is a nullable float narrowed from double, like the other
                            // real-valued columns.
                            program.Value = (myReader.GetValue(17) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(17));
                            program.ProgramText = (myReader.GetValue(18) is DBNull) ? null : myReader.GetString(18);
                            program.Comments = (myReader.GetValue(19) is DBNull) ? null : myReader.GetString(19);
                            program.ErrorText = (myReader.GetValue(20) is DBNull) ? null : myReader.GetString(20);
                            if (databaseName == recipeDatabase)
                            {
                                // In the recipe database RecipeID comes last, at 21.
                                program.RecipeID = myReader.GetDecimal(21);
                            }
                            al.Add(program);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Folder"))
                {
                    // From here on, only BatchView checks the database name. Every other table
                    // below reads one fixed column list, whatever the database.
                    do
                    {
                        while (myReader.Read())
                        {
                            Folder folder = new Folder();
                            folder.FolderID = myReader.GetDecimal(0);
                            folder.Name = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            folder.Description = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            // ParentFolderID is read with no DBNull check, so every folder row
                            // needs a non-null parent id.
                            folder.ParentFolderID = myReader.GetDecimal(3);
                            folder.IsBatch = myReader.GetBoolean(4);
                            al.Add(folder);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "BCVersion"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            BCVersion version = new BCVersion();
                            version.BCVersionID = myReader.GetDecimal(0);
                            version.BCVersionName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            // TimeRemaining must be a non-null int column.
                            version.TimeRemaining = myReader.GetInt32(2);
                            al.Add(version);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Recipe"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            Recipe recipe = new Recipe();
                            // RecipeID here is the row's own key at ordinal 0, not an extra
                            // trailing column.
                            recipe.RecipeID = myReader.GetDecimal(0);
                            recipe.RecipeName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            recipe.Description = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            recipe.UsedInBatch = myReader.GetBoolean(3);
                            recipe.Owner = (myReader.GetValue(4) is DBNull) ? null : myReader.GetString(4);
                            // DateTime and FolderID are required, and GetDateTime needs a
                            // date/time-typed column.
                            recipe.DateTime = myReader.GetDateTime(5);
                            recipe.FolderID = myReader.GetDecimal(6);
                            al.Add(recipe);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "SecurityVariables"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            SecurityVariables variables = new SecurityVariables();
                            variables.SecurityVariableID = myReader.GetDecimal(0);
                            variables.LogOffTime = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            variables.SecurityEnabled = myReader.GetBoolean(2);
                            al.Add(variables);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "Batch"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            Batch batch = new Batch();
                            batch.BatchID = myReader.GetDecimal(0);
                            batch.BatchName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            batch.Description = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            // Batch reads RecipeID at 3 in every database, not only the recipe
                            // one, and it must not be NULL.
                            batch.RecipeID = myReader.GetDecimal(3);
                            batch.DataLogInterval = (myReader.GetValue(4) is DBNull) ? null : ((int?) myReader.GetInt32(4));
                            batch.Owner = (myReader.GetValue(5) is DBNull) ? null : myReader.GetString(5);
                            // The timestamp, DisplayDecimalHours flag and FolderID at 6 to 8 are
                            // all required.
                            batch.DateTime = myReader.GetDateTime(6);
                            batch.DisplayDecimalHours = myReader.GetBoolean(7);
                            batch.FolderID = myReader.GetDecimal(8);
                            al.Add(batch);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "RunningBatches"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            RunningBatches batches = new RunningBatches();
                            // RunningBatches reads only an id, an optional name and a required
                            // Running flag.
                            batches.BatchID = myReader.GetDecimal(0);
                            batches.BatchName = (myReader.GetValue(1) is DBNull) ? null : myReader.GetString(1);
                            batches.Running = myReader.GetBoolean(2);
                            al.Add(batches);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "BatchView"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            BatchView view = new BatchView();
                            // BatchViewID comes first, then the four ids and, in the recipe
                            // database only, RecipeID from 5.
                            view.BatchViewID = myReader.GetDecimal(0);
                            // Each id uses GetDecimal with no DBNull check, so none of the columns
                            // at 1 to 4 may be NULL.
                            view.ProgramID = myReader.GetDecimal(1);
                            view.SynopticID = myReader.GetDecimal(2);
                            view.TrendID = myReader.GetDecimal(3);
                            view.AlarmID = myReader.GetDecimal(4);
                            if (databaseName == recipeDatabase)
                            {
                                view.RecipeID = myReader.GetDecimal(5);
                            }
                            al.Add(view);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "EventLog"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            EventLog log = new EventLog();
                            // The id and TimeStamp are required. Description, Value, UserName and
                            // Comments may each be NULL.
                            log.EventID = myReader.GetDecimal(0);
                            log.TimeStamp = myReader.GetDateTime(1);
                            log.Description = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            log.Value = (myReader.GetValue(3) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(3));
                            log.UserName = (myReader.GetValue(4) is DBNull) ? null : myReader.GetString(4);
                            log.Comments = (myReader.GetValue(5) is DBNull) ? null : myReader.GetString(5);
                            al.Add(log);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "UserDefinedEventLog"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            UserDefinedEventLog log2 = new UserDefinedEventLog();
                            // UserDefinedEventLog has the same required id and timestamp as
                            // EventLog but no description or value columns.
                            log2.EventID = myReader.GetDecimal(0);
                            log2.TimeStamp = myReader.GetDateTime(1);
                            log2.UserName = (myReader.GetValue(2) is DBNull) ? null : myReader.GetString(2);
                            log2.Comments = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            al.Add(log2);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "DataLog"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // DataLog rows span ordinals 0 to 20. Ordinals 16 to 19 are written in
                            // hexadecimal as 0x10 to 0x13, and Unused5 reads 20.
                            DataLog log3 = new DataLog();
                            log3.DataLogID = myReader.GetDecimal(0);
                            // LoopID and Datetime are required. Every measured value after them is
                            // a nullable float narrowed from double.
                            log3.LoopID = myReader.GetDecimal(1);
                            log3.Datetime = myReader.GetDateTime(2);
                            log3.SP = (myReader.GetValue(3) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(3));
                            log3.PV = (myReader.GetValue(4) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(4));
                            log3.Output = (myReader.GetValue(5) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(5));
                            // Mode and Units are the only text columns in a DataLog row.
                            log3.Mode = (myReader.GetValue(6) is DBNull) ? null : myReader.GetString(6);
                            log3.Units = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            log3.Proportional = (myReader.GetValue(8) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(8));
                            log3.Integral = (myReader.GetValue(9) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(9));
                            log3.Derivative = (myReader.GetValue(10) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(10));
                            log3.Deadband = (myReader.GetValue(11) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(11));
                            // ControlMode is read here as a nullable number, while the Loops
                            // mapping reads a text OPCServerTagControlMode.
                            log3.ControlMode = (myReader.GetValue(12) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(12));
                            log3.Totalizer = (myReader.GetValue(13) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(13));
                            log3.SPL = (myReader.GetValue(14) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(14));
                            log3.SPH = (myReader.GetValue(15) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(15));
                            // The Unused columns are nullable doubles here, unlike the text Unused
                            // columns on Loops.
                            log3.Unused1 = (myReader.GetValue(0x10) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x10));
                            log3.Unused2 = (myReader.GetValue(0x11) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x11));
                            log3.Unused3 = (myReader.GetValue(0x12) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x12));
                            log3.Unused4 = (myReader.GetValue(0x13) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x13));
                            log3.Unused5 = (myReader.GetValue(20) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(20));
                            al.Add(log3);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "AlarmLog"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // AlarmLog requires its three ids, the timestamp at 5 and the value at
                            // 6.
                            AlarmLog log4 = new AlarmLog();
                            log4.AlarmLogID = myReader.GetDecimal(0);
                            log4.AlarmID = myReader.GetDecimal(1);
                            log4.LoopID = myReader.GetDecimal(2);
                            log4.Type = (myReader.GetValue(3) is DBNull) ? null : myReader.GetString(3);
                            log4.Activity = (myReader.GetValue(4) is DBNull) ? null : myReader.GetString(4);
                            log4.Datetime = myReader.GetDateTime(5);
                            // Value is cast straight from GetDouble with no DBNull check. A NULL
                            // here throws, and the call reports Others with the rows read so far.
                            log4.Value = (float) myReader.GetDouble(6);
                            // AcknowledgeBy may be NULL, so it maps to null when absent.
                            log4.AcknowledgeBy = (myReader.GetValue(7) is DBNull) ? null : myReader.GetString(7);
                            al.Add(log4);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "EFT"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // EFT times are DateTime values, unlike Trend's integer times, and
                            // Assumed must be a non-null bit.
                            EFT eft = new EFT();
                            eft.EFTID = myReader.GetDecimal(0);
                            eft.StartTime = myReader.GetDateTime(1);
                            eft.EndTime = myReader.GetDateTime(2);
                            eft.Assumed = myReader.GetBoolean(3);
                            al.Add(eft);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "StaticVariables"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // StaticVariables needs both RecordID and ElementID before the sixteen
                            // optional values.
                            StaticVariables variables2 = new StaticVariables();
                            variables2.RecordID = myReader.GetDecimal(0);
                            variables2.ElementID = myReader.GetDecimal(1);
                            // StaticN reads ordinal N+1. For example, Static1 reads 2 and Static16
                            // reads 0x11, which is 17.
                            variables2.Static1 = (myReader.GetValue(2) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(2));
                            variables2.Static2 = (myReader.GetValue(3) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(3));
                            variables2.Static3 = (myReader.GetValue(4) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(4));
                            variables2.Static4 = (myReader.GetValue(5) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(5));
                            variables2.Static5 = (myReader.GetValue(6) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(6));
                            variables2.Static6 = (myReader.GetValue(7) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(7));
                            variables2.Static7 = (myReader.GetValue(8) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(8));
                            variables2.Static8 = (myReader.GetValue(9) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(9));
                            variables2.Static9 = (myReader.GetValue(10) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(10));
                            variables2.Static10 = (myReader.GetValue(11) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(11));
                            variables2.Static11 = (myReader.GetValue(12) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(12));
                            variables2.Static12 = (myReader.GetValue(13) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(13));
                            variables2.Static13 = (myReader.GetValue(14) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(14));
                            variables2.Static14 = (myReader.GetValue(15) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(15));
                            variables2.Static15 = (myReader.GetValue(0x10) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x10));
                            variables2.Static16 = (myReader.GetValue(0x11) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x11));
                            al.Add(variables2);
                        }
                    }
                    while (myReader.NextResult());
                }
                else if (((str = table) != null) && (str == "GlobalVariables"))
                {
                    do
                    {
                        while (myReader.Read())
                        {
                            // GlobalVariables has a single required id followed by sixteen
                            // optional values.
                            GlobalVariables variables3 = new GlobalVariables();
                            variables3.RecordID = myReader.GetDecimal(0);
                            // GlobalN reads ordinal N, from Global1 at 1 to Global16 at 0x10,
                            // which is 16.
                            variables3.Global1 = (myReader.GetValue(1) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(1));
                            variables3.Global2 = (myReader.GetValue(2) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(2));
                            variables3.Global3 = (myReader.GetValue(3) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(3));
                            variables3.Global4 = (myReader.GetValue(4) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(4));
                            variables3.Global5 = (myReader.GetValue(5) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(5));
                            variables3.Global6 = (myReader.GetValue(6) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(6));
                            variables3.Global7 = (myReader.GetValue(7) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(7));
                            variables3.Global8 = (myReader.GetValue(8) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(8));
                            variables3.Global9 = (myReader.GetValue(9) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(9));
                            variables3.Global10 = (myReader.GetValue(10) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(10));
                            variables3.Global11 = (myReader.GetValue(11) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(11));
                            variables3.Global12 = (myReader.GetValue(12) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(12));
                            variables3.Global13 = (myReader.GetValue(13) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(13));
                            variables3.Global14 = (myReader.GetValue(14) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(14));
                            variables3.Global15 = (myReader.GetValue(15) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(15));
                            variables3.Global16 = (myReader.GetValue(0x10) is DBNull) ? ((float?) null) : ((float?) myReader.GetDouble(0x10));
                            al.Add(variables3);
                        }
                    }
                    while (myReader.NextResult());
                }
                else
                {
                    // For an unknown or null table name, nothing is read from the reader, so it
                    // stays where the caller left it.
                    information.SqlError = SqlInformation.SqlExceptionType.TableNotFound;
                    // The count still reports al's existing size, so it is 0 only if the caller
                    // passed an empty list.
                    information.NumberofRowsEffected = al.Count;
                    return information;
                }
                // On success the count is the list size after appending, not just the rows from
                // this read.
                information.NumberofRowsEffected = al.Count;
                // Success is set only after every result set has been consumed without an
                // exception.
                information.SqlError = SqlInformation.SqlExceptionType.Success;
            }
            catch (SqlException exception)
            {
                // The log line gives the method of frame 1 from sTrace, the database and table
                // names, and the full exception text.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.All, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.getArrayFromReader  Database Name is " + databaseName + ", Table name is " + table + " -  " + exception.ToString());
                // getExceptiondetails maps the SqlException Number to a SqlExceptionType, so
                // callers can tell server error kinds apart.
                information.SqlError = this.getExceptiondetails(exception.Number);
                information.ExceptionMessage = exception.Message;
                // This catch has no return of its own. Control falls through to the final return,
                // which hands back the same object.
                information.NumberofRowsEffected = al.Count;
            }
            catch (Exception exception2)
            {
                // Any other failure is logged the same way. This includes a NULL in a column read
                // without a DBNull check, a column type a typed getter rejects, or an ordinal past
                // the end of the row.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.All, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.getArrayFromReader  Database Name is " + databaseName + ", Table name is " + table + " -  " + exception2.ToString());
                // Non-SQL failures are all reported as Others, and the exception message is kept
                // for the caller.
                information.SqlError = SqlInformation.SqlExceptionType.Others;
                information.NumberofRowsEffected = al.Count;
                information.ExceptionMessage = exception2.Message;
                return information;
            }
            // Reached after a successful read and after a SqlException. In the second case
            // SqlError holds the mapped kind instead of Success.
            return information;
        }
    }
}
