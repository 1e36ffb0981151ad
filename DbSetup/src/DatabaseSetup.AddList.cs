/*
 * Inserts an ArrayList of in-memory records into one SQL Server table, issuing one INSERT
 * statement per record over a single connection to the named database. AddDb picks the statement
 * layout from the table name and casts each list element to the matching record type. Most values
 * are written as quoted literals run through EscapeSqlText; the remaining fields go in as named
 * parameters, with nulls turned into database NULL. When the target database equals
 * recipeDatabase, several tables get one extra RecipeID value. Row counts are summed into a
 * SqlInformation result, and exceptions raised inside the try block are logged through eventLogger
 * and reported in that result instead of being thrown.
 */
using System;

namespace DbSetup
{
    public partial class DatabaseSetup
    {
        /// <summary>
        /// Returns a SqlInformation whose SqlError is Success once every record is inserted,
        /// TableNotFound when table matches no case, or an error kind from a caught exception
        /// together with its message. The table string must match a case label exactly, because a
        /// switch on a string uses case-sensitive ordinal equality, so "loops" falls to the default
        /// case. Each INSERT lists values without column names, so the order and count of values in
        /// each statement must follow the table's columns in the target database.
        /// </summary>
        public SqlInformation AddDb(System.Collections.ArrayList arrayList, string databaseName, string table)
        {
            // Used both as the parameter-name suffix and as the base index into the command's
            // parameter collection. It starts at 0, and each parameterised loop sets it back to 0
            // after executing, so every generated name ends in 0 (for example @loop0) and every
            // index below counts from 0.
            int i = 0;
            string sqlstr;
            // Result object shared by all cases. NumberofRowsEffected grows by each
            // ExecuteNonQuery return, and SqlError is set before every return that passes through
            // the try block.
            SqlInformation sqlInfo = new SqlInformation();
            // The connection string is dataSource, then the database name, then connectionOptions.
            // The connection is built before the try block, so only opening it and later use are
            // covered by the exception handlers.
            System.Data.SqlClient.SqlConnection sqlConn = new System.Data.SqlClient.SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);
            // No transaction wraps the loops, so when a later record fails, the rows already
            // inserted by this call stay in the table, and the count summed so far is returned
            // along with the error.
            try
            {
                // One command object is reused for every record; only its CommandText and
                // Parameters change from one record to the next.
                System.Data.SqlClient.SqlCommand sqlcomm = new System.Data.SqlClient.SqlCommand();
                sqlcomm.Connection = sqlConn;
                // CommandTimeout is measured in seconds, so a single INSERT may run up to 1000
                // seconds before the client raises a timeout, which arrives as a SqlException.
                sqlcomm.CommandTimeout = 1000;
                // Opening inside the try block means a failure to reach the server or the database
                // is reported through the SqlException handler, where the connection is not open
                // and so is not closed.
                sqlConn.Open();
                // Each case walks the list with a typed foreach, which casts every element. An
                // element of another type throws InvalidCastException, which is reported as Others
                // after the earlier records have already been inserted.
                switch (table)
                {
                    // Loops rows carry two parameters per statement, @loop0 for InitialSetpoint
                    // and @EquipmentID0 for EquipmentID; every other field is quoted text.
                    case "Loops":
                        foreach (Loops loop in arrayList)
                        {
                            // The requested database name is compared with recipeDatabase by plain
                            // string equality, so any difference in case or spacing selects the
                            // shorter statement without RecipeID.
                            if (databaseName == recipeDatabase)
                            {
                                // In the recipe database, RecipeID sits between LoopShutdown and
                                // OPCServerTagProp rather than at the end, so that table must have
                                // its RecipeID column in that position. InActive,
                                // LoopShutdownable, LoopShutdown and RecipeID go in through their
                                // ToString text inside quotes, without escaping, and the server
                                // converts that text to the column type.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                               EscapeSqlText(loop.UserName) +
                               "','" + EscapeSqlText(loop.LoopName) + "','" + EscapeSqlText(loop.AliasName) + "',  @loop" + i.ToString() +
                                " , @EquipmentID" + i.ToString() + " ,'" + EscapeSqlText(loop.OPCServerTagSP) + "','" + EscapeSqlText(loop.OPCServerTagPV) +
                              "','" + EscapeSqlText(loop.OPCServerTagOUT) + "','" + EscapeSqlText(loop.OPCServerTagMODE) + "','" + EscapeSqlText(loop.OPCServerTagUNITS) + "','" +
                             loop.InActive + "','" + loop.LoopShutdownable + "','" + loop.LoopShutdown + "','" + loop.RecipeID + "','" + EscapeSqlText(loop.OPCServerTagProp) +
                             "','" + EscapeSqlText(loop.OPCServerTagIntegral) + "','" + EscapeSqlText(loop.OpcServerTagDerivative) + "','" + EscapeSqlText(loop.OPCServerTagDeadBand) + "','" + EscapeSqlText(loop.OPCServerTagControlMode) +
                             "','" + EscapeSqlText(loop.OPCServerTagTotalizer) + "','" + EscapeSqlText(loop.OPCServerTagSPL) + "','" + EscapeSqlText(loop.OPCServerTagSPH) + "','" + EscapeSqlText(loop.Unused1) + "','" +
                              EscapeSqlText(loop.Unused2) + "','" + EscapeSqlText(loop.Unused3) + "','" + EscapeSqlText(loop.Unused4) + "','" + EscapeSqlText(loop.Unused5) + "') ";
                            }
                            else
                            {
                                // Same values and order as the recipe form minus RecipeID, so the
                                // matching table has one column fewer.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                                 EscapeSqlText(loop.UserName) +
                                 "','" + EscapeSqlText(loop.LoopName) + "','" + EscapeSqlText(loop.AliasName) + "',  @loop" + i.ToString() +
                                  " , @EquipmentID" + i.ToString() + " ,'" + EscapeSqlText(loop.OPCServerTagSP) + "','" + EscapeSqlText(loop.OPCServerTagPV) +
                                "','" + EscapeSqlText(loop.OPCServerTagOUT) + "','" + EscapeSqlText(loop.OPCServerTagMODE) + "','" + EscapeSqlText(loop.OPCServerTagUNITS) + "','" +
                               loop.InActive + "','" + loop.LoopShutdownable + "','" + loop.LoopShutdown + "','" + EscapeSqlText(loop.OPCServerTagProp) +
                               "','" + EscapeSqlText(loop.OPCServerTagIntegral) + "','" + EscapeSqlText(loop.OpcServerTagDerivative) + "','" + EscapeSqlText(loop.OPCServerTagDeadBand) + "','" + EscapeSqlText(loop.OPCServerTagControlMode) +
                               "','" + EscapeSqlText(loop.OPCServerTagTotalizer) + "','" + EscapeSqlText(loop.OPCServerTagSPL) + "','" + EscapeSqlText(loop.OPCServerTagSPH) + "','" + EscapeSqlText(loop.Unused1) + "','" +
                                EscapeSqlText(loop.Unused2) + "','" + EscapeSqlText(loop.Unused3) + "','" + EscapeSqlText(loop.Unused4) + "','" + EscapeSqlText(loop.Unused5) + "') ";
                            }
                            sqlcomm.CommandText = sqlstr;

                            // Parameter names must equal the placeholders written into the text.
                            // With i at 0 both read @loop0, and after Parameters.Clear the same
                            // names can be used again for the next record.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@loop" + i.ToString(), loop.InitialSetpoint));
                            // A SqlParameter whose Value is null counts as not supplied and makes
                            // the command fail, so a null InitialSetpoint is replaced by DBNull
                            // and stored as NULL. Index i, which is 0 here, is the first parameter
                            // just added.
                            if (loop.InitialSetpoint == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            // EquipmentID is added second, which fixes its position for the null
                            // check that follows.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@EquipmentID" + i.ToString(), loop.EquipmentID));
                            // EquipmentID sits at index i + 1, which is 1.
                            if (loop.EquipmentID == null)
                                sqlcomm.Parameters[i + 1].Value = Convert.DBNull;

                            // i becomes 2 here, but it is set back to 0 after the insert, before
                            // the next record builds its names.
                            i = i + 2;

                            // ExecuteNonQuery returns the number of rows this INSERT affected,
                            // normally 1, so three loops inserted without error add 3 to the
                            // total.
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            // Clearing is needed before the next record adds its parameters.
                            // Without it, the collection would still hold this record's two
                            // entries at indexes 0 and 1, and the next record's null checks would
                            // change those instead of its own.
                            sqlcomm.Parameters.Clear();


                            i = 0;
                        }
                        break;
                    // Email rows have a single parameter, @PortNumber0 for PortNumber; the
                    // address, server, user name, password and column fields are escaped quoted
                    // literals.
                    case "Email":
                        foreach (Email emailarr in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                // The recipe form appends RecipeID as the last quoted value, after
                                // Col2.
                                sqlstr = "INSERT INTO " + table + " Values ( '" +
                            EscapeSqlText(emailarr.EmailTo) + "','" + EscapeSqlText(emailarr.SMTPServer) + "','" + EscapeSqlText(emailarr.UserName) + "','" +
                         EscapeSqlText(emailarr.Password) + "','" + EscapeSqlText(emailarr.EmailFrom) + "' , @PortNumber" + i.ToString() + " , '" + EscapeSqlText(emailarr.Col1) + "','" +
                            EscapeSqlText(emailarr.Col2) + "','" + emailarr.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " Values ( '" +
                                EscapeSqlText(emailarr.EmailTo) + "','" + EscapeSqlText(emailarr.SMTPServer) + "','" + EscapeSqlText(emailarr.UserName) + "','" +
                             EscapeSqlText(emailarr.Password) + "','" + EscapeSqlText(emailarr.EmailFrom) + "' , @PortNumber" + i.ToString() + " , '" + EscapeSqlText(emailarr.Col1) + "','" +
                                EscapeSqlText(emailarr.Col2) + "') ";
                            }
                            sqlcomm.CommandText = sqlstr;
                            // PortNumber is the only parameter added for an email record.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@PortNumber" + i.ToString(), emailarr.PortNumber));
                            // Index 0 is written directly; it is the same slot as i because i is 0
                            // and the collection holds just this one parameter.
                            if (emailarr.PortNumber == null)
                                sqlcomm.Parameters[0].Value = Convert.DBNull;
                            i = i + 1;

                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();

                            i = 0;
                        }
                        break;
                    // Equipment rows use one parameter, @ConnectionID0, placed fourth in the value
                    // list after Description.
                    case "Equipment":
                        i = 0;
                        foreach (Equipment equipment in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                // DeviceLockable, Locked and RecipeID go in as unescaped ToString
                                // text inside quotes; the recipe form ends with RecipeID.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(equipment.EquipmentName) + "' , '" + EscapeSqlText(equipment.UserName) + "' , '" + EscapeSqlText(equipment.Description) + "' , @ConnectionID" + i.ToString()
                            + " , '" + EscapeSqlText(equipment.OPCServerName) + "' , '" + EscapeSqlText(equipment.CtrlVer) + "' , '" + EscapeSqlText(equipment.Name) + "' , '" + EscapeSqlText(equipment.Type) + "' , '" +
                           EscapeSqlText(equipment.Lock) + "' , '" + EscapeSqlText(equipment.SoftVer) + "' , '" + equipment.DeviceLockable + "' , '" + equipment.Locked + "' , '" + equipment.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                           EscapeSqlText(equipment.EquipmentName) + "' , '" + EscapeSqlText(equipment.UserName) + "' , '" + EscapeSqlText(equipment.Description) + "', @ConnectionID" + i.ToString()
                           + "  , '" + EscapeSqlText(equipment.OPCServerName) + "' , '" + EscapeSqlText(equipment.CtrlVer) + "' , '" + EscapeSqlText(equipment.Name) + "' , '" + EscapeSqlText(equipment.Type) + "' , '" +
                          EscapeSqlText(equipment.Lock) + "' , '" + EscapeSqlText(equipment.SoftVer) + "' , '" + equipment.DeviceLockable + "' , '" + equipment.Locked + "') ";
                            }
                            sqlcomm.CommandText = sqlstr;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@ConnectionID" + i.ToString(), equipment.ConnectionID));
                            // ConnectionID is the only parameter, so index i, which is 0, is its
                            // slot.
                            if (equipment.ConnectionID == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            // Here the insert runs before i is advanced. The order makes no
                            // difference, because the names and indexes were fixed earlier and i
                            // returns to 0 afterwards.
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            i = i + 1;

                            sqlcomm.Parameters.Clear();


                            i = 0;
                        }
                        break;
                    // Trend rows pass DisplayHigh and DisplayLow as parameters. TrendID, TrendPOS,
                    // LoopID, StartTime and EndTime go in as quoted ToString text without
                    // escaping.
                    case "Trend":
                        i = 0;
                        foreach (Trend trend in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                // The recipe form appends RecipeID after Color.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            trend.TrendID + "' , '" + trend.TrendPOS + "' , '" + EscapeSqlText(trend.TrendViewName) + "' , '" + trend.LoopID + "' , '" +
                            EscapeSqlText(trend.Param) + "' , '" + EscapeSqlText(trend.Format) + "' , @DisplayHigh" + i.ToString() + " ,@DisplayLow" + i.ToString() + " ,'" +
                             trend.StartTime + "' , '" + trend.EndTime + "' , '" + EscapeSqlText(trend.Color) + "' , '" + trend.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            trend.TrendID + "' , '" + trend.TrendPOS + "' , '" + EscapeSqlText(trend.TrendViewName) + "' , '" + trend.LoopID + "' , '" +
                            EscapeSqlText(trend.Param) + "' , '" + EscapeSqlText(trend.Format) + "' , @DisplayHigh" + i.ToString() + " ,@DisplayLow" + i.ToString() + " ,'" +
                             trend.StartTime + "' , '" + trend.EndTime + "' , '" + EscapeSqlText(trend.Color) + "') ";
                            }
                            sqlcomm.CommandText = sqlstr;
                            // DisplayHigh is added first, at index 0, and DisplayLow second, at
                            // index 1; the null checks below rely on that add order.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayHigh" + i.ToString(), trend.DisplayHigh));
                            if (trend.DisplayHigh == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayLow" + i.ToString(), trend.DisplayLow));
                            // A null DisplayLow is replaced at index i + 1, which is 1, leaving
                            // DisplayHigh untouched.
                            if (trend.DisplayLow == null)
                                sqlcomm.Parameters[i + 1].Value = Convert.DBNull;
                            i = i + 2;

                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();


                            i = 0;
                        }
                        break;
                    // Alarm rows pass the four limits as parameters in the order LoLo, Lo, HiHi,
                    // Hi, which matches the placeholder order in the text.
                    case "Alarm":
                        i = 0;
                        foreach (Alarm alarm in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                // Enable and Audible go in as quoted ToString text; the recipe
                                // form adds RecipeID after UserName.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            alarm.LoopID + "' , '" + EscapeSqlText(alarm.Type) + "' , @LoLoLim" + i.ToString() + " , @LoLim" + i.ToString() +
                            " ,@HiHiLim" + i.ToString() + ", @HiLim" + i.ToString() + " , '" + EscapeSqlText(alarm.LoShutDownList) + "' , '" + EscapeSqlText(alarm.HiShutDownList) + "' , '" +
                            EscapeSqlText(alarm.Priority) + "' , '" + alarm.Enable + "' , '" + alarm.Audible + "' , '" + EscapeSqlText(alarm.UserName) + "','" + alarm.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            alarm.LoopID + "' , '" + EscapeSqlText(alarm.Type) + "' , @LoLoLim" + i.ToString() + " , @LoLim" + i.ToString() +
                            " ,@HiHiLim" + i.ToString() + " , @HiLim" + i.ToString() + " , '" + EscapeSqlText(alarm.LoShutDownList) + "' , '" + EscapeSqlText(alarm.HiShutDownList) + "' , '" +
                            EscapeSqlText(alarm.Priority) + "' , '" + alarm.Enable + "' , '" + alarm.Audible + "' , '" + EscapeSqlText(alarm.UserName) + "') ";
                            }
                            sqlcomm.CommandText = sqlstr;
                            // Placeholders are matched by name, but the null checks below address
                            // the collection by position, so LoLoLim must stay at index 0, LoLim
                            // at 1, HiHiLim at 2 and HiLim at 3.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoLoLim" + i.ToString(), alarm.LoLoLim));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoLim" + i.ToString(), alarm.LoLim));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@HiHiLim" + i.ToString(), alarm.HiHiLim));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@HiLim" + i.ToString(), alarm.HiLim));
                            // Each null limit is stored as NULL. For example, a null HiLim with
                            // the other three set changes only index i + 3, which is 3.
                            if (alarm.LoLoLim == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            if (alarm.LoLim == null)
                                sqlcomm.Parameters[i + 1].Value = Convert.DBNull;
                            if (alarm.HiHiLim == null)
                                sqlcomm.Parameters[i + 2].Value = Convert.DBNull;
                            if (alarm.HiLim == null)
                                sqlcomm.Parameters[i + 3].Value = Convert.DBNull;
                            i = i + 4;

                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();


                            i = 0;
                        }
                        break;
                    // Synoptic rows pass LoopID, DisplayHigh and DisplayLow as parameters, so
                    // those three can be NULL, while X1, Y1, X2 and Y2 go in as quoted ToString
                    // text.
                    case "Synoptic":
                        i = 0;
                        foreach (Synoptic synoptic in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                // In both forms @loopID0 is the fourth value, after Element; the
                                // recipe form adds RecipeID last.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            synoptic.SynopticID + "' , '" + EscapeSqlText(synoptic.SynopticViewName) + "' , '" + EscapeSqlText(synoptic.Element) + "' , @loopID" + i.ToString() + "," +
                            "'" + EscapeSqlText(synoptic.Param) + "' , '" + EscapeSqlText(synoptic.Format) + "' , '" + synoptic.X1 + "' , '" + synoptic.Y1 + "' , '" + synoptic.X2
                           + "' , '" + synoptic.Y2 + "' , @DisplayHigh" + i.ToString() + " ,@DisplayLow" + i.ToString() + " ,'" + EscapeSqlText(synoptic.Color) +
                           "' , '" + EscapeSqlText(synoptic.UserName) + "','" + synoptic.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            synoptic.SynopticID + "' , '" + EscapeSqlText(synoptic.SynopticViewName) + "' , '" + EscapeSqlText(synoptic.Element) + "' , @loopID" + i.ToString() + "," +
                            "'" + EscapeSqlText(synoptic.Param) + "' , '" + EscapeSqlText(synoptic.Format) + "' , '" + synoptic.X1 + "' , '" + synoptic.Y1 + "' , '" + synoptic.X2
                           + "' , '" + synoptic.Y2 + "' , @DisplayHigh" + i.ToString() + " ,@DisplayLow" + i.ToString() + " ,'" + EscapeSqlText(synoptic.Color) +
                           "' , '" + EscapeSqlText(synoptic.UserName) + "') ";
                            }
                            sqlcomm.CommandText = sqlstr;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@loopID" + i.ToString(), synoptic.LoopID));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayHigh" + i.ToString(), synoptic.DisplayHigh));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayLow" + i.ToString(), synoptic.DisplayLow));
                            // Indexes follow add order: LoopID at 0, DisplayHigh at 1, DisplayLow
                            // at 2.
                            if (synoptic.LoopID == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            if (synoptic.DisplayHigh == null)
                                sqlcomm.Parameters[i + 1].Value = Convert.DBNull;
                            if (synoptic.DisplayLow == null)
                                sqlcomm.Parameters[i + 2].Value = Convert.DBNull;
                            i = i + 3;

                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();


                            i = 0;
                        }
                        break;
                    // Security rows have no parameters. UserName and AccessLevel are escaped
                    // literals, and RecipeID is appended in the recipe database.
                    case "Security":
                        foreach (Security security in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(security.UserName) + "' , '" + EscapeSqlText(security.AccessLevel) + "' , '" + security.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(security.UserName) + "' , '" + EscapeSqlText(security.AccessLevel) + "') ";
                            }

                            sqlcomm.CommandText = sqlstr;

                            // Nothing is ever added to the parameter collection here, so it stays
                            // empty and this case needs neither a Clear nor a reset of i.
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    // Program rows pass seven values as parameters: LoopID1, LoopID2, Input1 to
                    // Input4, and Value. ProgramText, Comments and ErrorText are escaped literals.
                    case "Program":
                        foreach (Program program in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                // Active and the X and Y coordinates go in as quoted ToString
                                // text; the recipe form appends RecipeID after ErrorText.
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            program.ProgramID + "' , '" + EscapeSqlText(program.ProgramViewName) + "' , '" + EscapeSqlText(program.Element) + "' ,@LoopID1" + i.ToString() + ",@LoopID2" + i.ToString() + ", '" + EscapeSqlText(program.Param1) + "' , '" + EscapeSqlText(program.Param2) + "' , '" +
                            program.X1 + "' , '" + program.Y1 + "' , '" + program.X2 + "' , '" + program.Y2 + "' ,@Input1" + i.ToString() + ",@Input2" + i.ToString() + ",@Input3" + i.ToString() + ",@Input4" + i.ToString() + ", '" +
                             program.Active + "' ,@Value" + i.ToString() + ", '" + EscapeSqlText(program.ProgramText) + "' , '" + EscapeSqlText(program.Comments) + "' , '" + EscapeSqlText(program.ErrorText) + "' , '" + program.RecipeID + "') ";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                           program.ProgramID + "' , '" + EscapeSqlText(program.ProgramViewName) + "' , '" + EscapeSqlText(program.Element) + "' ,@LoopID1" + i.ToString() + ",@LoopID2" + i.ToString() + ", '" + EscapeSqlText(program.Param1) + "' , '" + EscapeSqlText(program.Param2) + "' , '" +
                           program.X1 + "' , '" + program.Y1 + "' , '" + program.X2 + "' , '" + program.Y2 + "' ,@Input1" + i.ToString() + ",@Input2" + i.ToString() + ",@Input3" + i.ToString() + ",@Input4" + i.ToString() + ", '" +
                            program.Active + "' ,@Value" + i.ToString() + ", '" + EscapeSqlText(program.ProgramText) + "' , '" + EscapeSqlText(program.Comments) + "' , '" + EscapeSqlText(program.ErrorText) + "') ";
                            }

                            sqlcomm.CommandText = sqlstr;
                            // The seven Add calls fix the positions used below, from LoopID1 at 0
                            // through Value at 6.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoopID1" + i.ToString(), program.LoopID1));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoopID2" + i.ToString(), program.LoopID2));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input1" + i.ToString(), program.Input1));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input2" + i.ToString(), program.Input2));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input3" + i.ToString(), program.Input3));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input4" + i.ToString(), program.Input4));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Value" + i.ToString(), program.Value));
                            // For example, a program with only Input3 null gets DBNull at index i
                            // + 4, which is 4, the fifth parameter added.
                            if (program.LoopID1 == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            if (program.LoopID2 == null)
                                sqlcomm.Parameters[i + 1].Value = Convert.DBNull;
                            if (program.Input1 == null)
                                sqlcomm.Parameters[i + 2].Value = Convert.DBNull;
                            if (program.Input2 == null)
                                sqlcomm.Parameters[i + 3].Value = Convert.DBNull;
                            if (program.Input3 == null)
                                sqlcomm.Parameters[i + 4].Value = Convert.DBNull;
                            if (program.Input4 == null)
                                sqlcomm.Parameters[i + 5].Value = Convert.DBNull;
                            if (program.Value == null)
                                sqlcomm.Parameters[i + 6].Value = Convert.DBNull;
                            i = i + 7;


                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();


                            i = 0;
                        }
                        break;
                    // Folder rows use one statement form for every database. ParentFolderID and
                    // IsBatch go in as quoted ToString text.
                    case "Folder":
                        foreach (Folder folder in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(folder.Name) + "' , '" + EscapeSqlText(folder.Description) + "' , '" + folder.ParentFolderID + "' , '" + folder.IsBatch + "') ";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            // No parameters are added for a folder, so this Clear and the reset of
                            // i leave the command as it was.
                            sqlcomm.Parameters.Clear();
                            i = 0;
                        }
                        break;
                    // BCVersion rows hold the escaped name and TimeRemaining as quoted ToString
                    // text, with one form for every database.
                    case "BCVersion":
                        foreach (BCVersion bcver in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(bcver.BCVersionName) + "' , '" + bcver.TimeRemaining + "') ";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    // Recipe rows use one form for every database; UsedInBatch and FolderID go in
                    // as quoted ToString text.
                    case "Recipe":
                        foreach (Recipe recipe in arrayList)
                        {
                            // DateTime is written inside quotes in the culture-independent ISO 8601
                            // form, which the server reads the same way under any date setting.
                            sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(recipe.RecipeName) + "' , '" + EscapeSqlText(recipe.Description) + "' , '" + recipe.UsedInBatch + "' , '" +
                            EscapeSqlText(recipe.Owner) + "' , '" + recipe.DateTime.ToString("s") + "' , '" + recipe.FolderID + "') ";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    // SecurityVariables rows store the escaped LogOffTime and SecurityEnabled as
                    // quoted text, without parameters.
                    case "SecurityVariables":
                        foreach (SecurityVariables sec in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(sec.LogOffTime) + "' , '" + sec.SecurityEnabled + "') ";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    // Batch rows use one form for every database. RecipeID, DisplayDecimalHours
                    // and FolderID go in as quoted ToString text, and DateTime uses the same ISO
                    // 8601 form as Recipe.
                    case "Batch":
                        i = 0;
                        foreach (Batch batch in arrayList)
                        {
                            // DataLogInterval is the only parameter, at index i.
                            sqlstr = "INSERT INTO " + table + " VALUES ( '" +
                            EscapeSqlText(batch.BatchName) + "' , '" + EscapeSqlText(batch.Description) + "' , '" + batch.RecipeID +
                            "', @DataLogInterval" + i.ToString() + " ,'" + EscapeSqlText(batch.Owner) + "' , '" + batch.DateTime.ToString("s") +
                            "' , '" + batch.DisplayDecimalHours + "' , '" + batch.FolderID + "') ";
                            sqlcomm.CommandText = sqlstr;
                            // A null DataLogInterval is replaced with DBNull just below, so the
                            // column receives NULL instead of the command failing for a parameter
                            // that counts as not supplied.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DataLogInterval" + i.ToString(), batch.DataLogInterval));
                            if (batch.DataLogInterval == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            i = i + 1;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();
                            i = 0;
                        }
                        break;
                    // BatchView rows link a ProgramID, SynopticID, TrendID and AlarmID, all as
                    // quoted ToString text; the recipe form adds RecipeID as a fifth value.
                    case "BatchView":
                        foreach (BatchView batchview in arrayList)
                        {
                            if (databaseName == recipeDatabase)
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ('" + batchview.ProgramID +
                            "' , '" + batchview.SynopticID + "' , '" + batchview.TrendID + "' , '" + batchview.AlarmID + "' , '" + batchview.RecipeID + "')";
                            }
                            else
                            {
                                sqlstr = "INSERT INTO " + table + " VALUES ('" + batchview.ProgramID +
                           "' , '" + batchview.SynopticID + "' , '" + batchview.TrendID + "' , '" + batchview.AlarmID + "')";
                            }
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    case "EventLog":
                        i = 0;
                        foreach (EventLog eventlog in arrayList)
                        {
                            // TimeStamp is quoted ISO 8601 text. Value is a parameter so a missing
                            // value is stored as NULL.
                            sqlstr = "INSERT INTO " + table + " VALUES ('" + eventlog.TimeStamp.ToString("s") +
                            "' , '" + EscapeSqlText(eventlog.Description) + "' , @Value" + i.ToString() + " , '" + EscapeSqlText(eventlog.UserName) +
                            "' , '" + EscapeSqlText(eventlog.Comments) + "')";
                            sqlcomm.CommandText = sqlstr;
                            // Value is the only parameter, so the null check targets index i,
                            // which is 0.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Value" + i.ToString(), eventlog.Value));
                            if (eventlog.Value == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            i = i + 1;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();
                            i = 0;
                        }
                        break;
                    // UserDefinedEventLog rows store the ISO 8601 TimeStamp plus the escaped
                    // UserName and Comments, with no parameters.
                    case "UserDefinedEventLog":
                        foreach (UserDefinedEventLog userdefinedeventlog in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ('" + userdefinedeventlog.TimeStamp.ToString("s") +
                            "' , '" + EscapeSqlText(userdefinedeventlog.UserName) + "' , '" + EscapeSqlText(userdefinedeventlog.Comments) + "')";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    // DataLog rows write LoopID and Datetime as quoted text and Mode and Units as
                    // escaped literals. The sixteen remaining fields are parameters, so any of
                    // them can be NULL.
                    case "DataLog":
                        i = 0;
                        foreach (DataLog datalog in arrayList)
                        {
                            // The placeholder order SP, PV, Output, Proportional, Integral,
                            // Derivative, DeadBand, ControlMode, Totalizer, SPL, SPH, Unused1 to
                            // Unused5 must match the table's columns after Units.
                            sqlstr = "INSERT INTO " + table + " VALUES ('" + datalog.LoopID +
                            "' , '" + datalog.Datetime.ToString("s") + "' , @SP" + i.ToString() + " , @PV" + i.ToString() + " , @Output" + i.ToString() + " , '" + EscapeSqlText(datalog.Mode) + "' , '" + EscapeSqlText(datalog.Units) +
                            "' , @Proportional" + i.ToString() + " , @Integral" + i.ToString() + " , @Derivative" + i.ToString() + " , @DeadBand" + i.ToString() + " , @ControlMode" + i.ToString() +
                            " , @Totalizer" + i.ToString() + " , @SPL" + i.ToString() + " , @SPH" + i.ToString() + " , @Unused1" + i.ToString() + " , @Unused2" + i.ToString() + " , @Unused3" + i.ToString() +
                            " , @Unused4" + i.ToString() + " , @Unused5" + i.ToString() + ")";
                            sqlcomm.CommandText = sqlstr;
                            // The sixteen Add calls that start here set indexes 0 to 15 in this
                            // same sequence, which the null checks below rely on.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@SP" + i.ToString(), datalog.SP));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@PV" + i.ToString(), datalog.PV));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Output" + i.ToString(), datalog.Output));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Proportional" + i.ToString(), datalog.Proportional));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Integral" + i.ToString(), datalog.Integral));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Derivative" + i.ToString(), datalog.Derivative));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DeadBand" + i.ToString(), datalog.Deadband));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@ControlMode" + i.ToString(), datalog.ControlMode));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Totalizer" + i.ToString(), datalog.Totalizer));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@SPL" + i.ToString(), datalog.SPL));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@SPH" + i.ToString(), datalog.SPH));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Unused1" + i.ToString(), datalog.Unused1));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Unused2" + i.ToString(), datalog.Unused2));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Unused3" + i.ToString(), datalog.Unused3));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Unused4" + i.ToString(), datalog.Unused4));
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Unused5" + i.ToString(), datalog.Unused5));
                            // Worked example: a record with null Deadband and null Unused5 gets
                            // DBNull at index i + 6, which is 6, and at index i + 15, which is 15;
                            // all other values are sent as given.
                            if (datalog.SP == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            if (datalog.PV == null)
                                sqlcomm.Parameters[i + 1].Value = Convert.DBNull;
                            if (datalog.Output == null)
                                sqlcomm.Parameters[i + 2].Value = Convert.DBNull;
                            if (datalog.Proportional == null)
                                sqlcomm.Parameters[i + 3].Value = Convert.DBNull;
                            if (datalog.Integral == null)
                                sqlcomm.Parameters[i + 4].Value = Convert.DBNull;
                            if (datalog.Derivative == null)
                                sqlcomm.Parameters[i + 5].Value = Convert.DBNull;
                            if (datalog.Deadband == null)
                                sqlcomm.Parameters[i + 6].Value = Convert.DBNull;
                            if (datalog.ControlMode == null)
                                sqlcomm.Parameters[i + 7].Value = Convert.DBNull;
                            if (datalog.Totalizer == null)
                                sqlcomm.Parameters[i + 8].Value = Convert.DBNull;
                            if (datalog.SPL == null)
                                sqlcomm.Parameters[i + 9].Value = Convert.DBNull;
                            if (datalog.SPH == null)
                                sqlcomm.Parameters[i + 10].Value = Convert.DBNull;
                            if (datalog.Unused1 == null)
                                sqlcomm.Parameters[i + 11].Value = Convert.DBNull;
                            if (datalog.Unused2 == null)
                                sqlcomm.Parameters[i + 12].Value = Convert.DBNull;
                            if (datalog.Unused3 == null)
                                sqlcomm.Parameters[i + 13].Value = Convert.DBNull;
                            if (datalog.Unused4 == null)
                                sqlcomm.Parameters[i + 14].Value = Convert.DBNull;
                            if (datalog.Unused5 == null)
                                sqlcomm.Parameters[i + 15].Value = Convert.DBNull;

                            i = i + 16;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();
                            i = 0;
                        }

                        break;
                    // AlarmLog rows use no parameters; AlarmID, LoopID and Value go in as quoted
                    // ToString text. A null Value is therefore concatenated as empty text inside
                    // the quotes, not as NULL.
                    case "AlarmLog":
                        foreach (AlarmLog alarmcollection in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ('" + alarmcollection.AlarmID +
                            "' , '" + alarmcollection.LoopID + "' , '" + EscapeSqlText(alarmcollection.Type) + "' , '" + EscapeSqlText(alarmcollection.Activity) + "' , '" + alarmcollection.Datetime.ToString("s") + "' , '" + alarmcollection.Value +
                            "' , '" + EscapeSqlText(alarmcollection.AcknowledgeBy) + "')";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    case "EFT":
                        foreach (EFT efttime in arrayList)
                        {
                            // Start and end go in as quoted ISO 8601 text, the Assumed flag as quoted ToString text.
                            sqlstr = "INSERT INTO " + table + " VALUES ('" + efttime.StartTime.ToString("s") +
                            "' , '" + efttime.EndTime.ToString("s") + "' , '" + efttime.Assumed + "')";
                            sqlcomm.CommandText = sqlstr;
                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                        }
                        break;
                    // StaticVariables rows write ElementID as quoted text, followed by sixteen
                    // parameters. With the trailing 0 from i, the names become @static10,
                    // @static20 and so on up to @static160, which all stay distinct.
                    case "StaticVariables":
                        i = 0;
                        foreach (StaticVariables stat in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ( '" + stat.ElementID + "',@static1" + i.ToString() + ",@static2" + i.ToString() +
                                ",@static3" + i.ToString() + ",@static4" + i.ToString() + ",@static5" + i.ToString() + ",@static6" + i.ToString() +
                                ",@static7" + i.ToString() + ",@static8" + i.ToString() + ",@static9" + i.ToString() + ",@static10" + i.ToString() +
                                ",@static11" + i.ToString() + ",@static12" + i.ToString() + ",@static13" + i.ToString() + ",@static14" + i.ToString() +
                                ",@static15" + i.ToString() + ",@static16" + i.ToString() + ")";
                            sqlcomm.CommandText = sqlstr;

                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static1" + i.ToString(), stat.Static1));
                            if (stat.Static1 == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static2" + i.ToString(), stat.Static2));
                            // The index expression 0 + 1 + i evaluates to 1 for Static2, and each
                            // later pair adds one, so Static16 lands at 14 + 1 + i, which is 15.
                            // This matches the add order because each Add comes directly before
                            // its own check.
                            if (stat.Static2 == null)
                                sqlcomm.Parameters[0 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static3" + i.ToString(), stat.Static3));
                            if (stat.Static3 == null)
                                sqlcomm.Parameters[1 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static4" + i.ToString(), stat.Static4));
                            if (stat.Static4 == null)
                                sqlcomm.Parameters[2 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static5" + i.ToString(), stat.Static5));
                            if (stat.Static5 == null)
                                sqlcomm.Parameters[3 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static6" + i.ToString(), stat.Static6));
                            if (stat.Static6 == null)
                                sqlcomm.Parameters[4 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static7" + i.ToString(), stat.Static7));
                            if (stat.Static7 == null)
                                sqlcomm.Parameters[5 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static8" + i.ToString(), stat.Static8));
                            if (stat.Static8 == null)
                                sqlcomm.Parameters[6 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static9" + i.ToString(), stat.Static9));
                            if (stat.Static9 == null)
                                sqlcomm.Parameters[7 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static10" + i.ToString(), stat.Static10));
                            if (stat.Static10 == null)
                                sqlcomm.Parameters[8 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static11" + i.ToString(), stat.Static11));
                            if (stat.Static11 == null)
                                sqlcomm.Parameters[9 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static12" + i.ToString(), stat.Static12));
                            if (stat.Static12 == null)
                                sqlcomm.Parameters[10 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static13" + i.ToString(), stat.Static13));
                            if (stat.Static13 == null)
                                sqlcomm.Parameters[11 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static14" + i.ToString(), stat.Static14));
                            if (stat.Static14 == null)
                                sqlcomm.Parameters[12 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static15" + i.ToString(), stat.Static15));
                            if (stat.Static15 == null)
                                sqlcomm.Parameters[13 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@static16" + i.ToString(), stat.Static16));
                            if (stat.Static16 == null)
                                sqlcomm.Parameters[14 + 1 + i].Value = Convert.DBNull;


                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();
                            i = 0;
                        }
                        break;
                    // GlobalVariables rows consist only of sixteen parameters, named @Global10
                    // through @Global160 after the suffix, with no quoted literal at all.
                    case "GlobalVariables":
                        i = 0;
                        foreach (GlobalVariables global in arrayList)
                        {
                            sqlstr = "INSERT INTO " + table + " VALUES ( @Global1" + i.ToString() + ",@Global2" + i.ToString() +
                                ",@Global3" + i.ToString() + ",@Global4" + i.ToString() + ",@Global5" + i.ToString() + ",@Global6" + i.ToString() +
                                ",@Global7" + i.ToString() + ",@Global8" + i.ToString() + ",@Global9" + i.ToString() + ",@Global10" + i.ToString() +
                                ",@Global11" + i.ToString() + ",@Global12" + i.ToString() + ",@Global13" + i.ToString() + ",@Global14" + i.ToString() +
                                ",@Global15" + i.ToString() + ",@Global16" + i.ToString() + ")";
                            sqlcomm.CommandText = sqlstr;

                            // The index layout is the same as for StaticVariables: Global1 at i,
                            // Global2 at 0 + 1 + i, and so on up to Global16 at 14 + 1 + i, which
                            // is 15.
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global1" + i.ToString(), global.Global1));
                            if (global.Global1 == null)
                                sqlcomm.Parameters[i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global2" + i.ToString(), global.Global2));
                            if (global.Global2 == null)
                                sqlcomm.Parameters[0 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global3" + i.ToString(), global.Global3));
                            if (global.Global3 == null)
                                sqlcomm.Parameters[1 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global4" + i.ToString(), global.Global4));
                            if (global.Global4 == null)
                                sqlcomm.Parameters[2 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global5" + i.ToString(), global.Global5));
                            if (global.Global5 == null)
                                sqlcomm.Parameters[3 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global6" + i.ToString(), global.Global6));
                            if (global.Global6 == null)
                                sqlcomm.Parameters[4 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global7" + i.ToString(), global.Global7));
                            if (global.Global7 == null)
                                sqlcomm.Parameters[5 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global8" + i.ToString(), global.Global8));
                            if (global.Global8 == null)
                                sqlcomm.Parameters[6 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global9" + i.ToString(), global.Global9));
                            if (global.Global9 == null)
                                sqlcomm.Parameters[7 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global10" + i.ToString(), global.Global10));
                            if (global.Global10 == null)
                                sqlcomm.Parameters[8 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global11" + i.ToString(), global.Global11));
                            if (global.Global11 == null)
                                sqlcomm.Parameters[9 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global12" + i.ToString(), global.Global12));
                            if (global.Global12 == null)
                                sqlcomm.Parameters[10 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global13" + i.ToString(), global.Global13));
                            if (global.Global13 == null)
                                sqlcomm.Parameters[11 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global14" + i.ToString(), global.Global14));
                            if (global.Global14 == null)
                                sqlcomm.Parameters[12 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global15" + i.ToString(), global.Global15));
                            if (global.Global15 == null)
                                sqlcomm.Parameters[13 + 1 + i].Value = Convert.DBNull;
                            sqlcomm.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Global16" + i.ToString(), global.Global16));
                            if (global.Global16 == null)
                                sqlcomm.Parameters[14 + 1 + i].Value = Convert.DBNull;


                            sqlInfo.NumberofRowsEffected = sqlInfo.NumberofRowsEffected + sqlcomm.ExecuteNonQuery();
                            sqlcomm.Parameters.Clear();
                            i = 0;
                        }
                        break;
                    // A table name that matches no case runs no statement and reports
                    // TableNotFound.
                    default:
                        sqlInfo.SqlError = SqlInformation.SqlExceptionType.TableNotFound;
                        // Returning here still passes through the finally block, which closes the
                        // connection opened earlier.
                        return sqlInfo;
                }
                // Closing here leaves the finally block with nothing to do on the success path.
                sqlConn.Close();
                // Success is set only after every record of the matched case has been executed; an
                // empty list runs no statement and still reports Success.
                sqlInfo.SqlError = SqlInformation.SqlExceptionType.Success;
            }
            catch (System.Data.SqlClient.SqlException sqlExcep)
            {
                // The log entry holds the method found at frame 1 of sTrace, the database and
                // table names, and the full exception text with its stack trace. It is sent as an
                // error to the system log target of eventLogger.
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.SystemLog,
                   " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.AddDb  Database Name is " + databaseName + ", Table name is "
                   + table + " -  " + sqlExcep.ToString());

                // The server error number goes to getExceptiondetails, whose result becomes
                // SqlError, while the message text is kept for the caller.
                sqlInfo.SqlError = getExceptiondetails(sqlExcep.Number);
                sqlInfo.ExceptionMessage = sqlExcep.Message;
                // The connection is closed only when it is open; a failure inside Open leaves it
                // closed, and the finally block repeats the same check afterwards.
                if (sqlConn.State == System.Data.ConnectionState.Open)
                {
                    sqlConn.Close();
                }
                return sqlInfo;
            }
            catch (Exception exep)
            {
                // Any other exception lands here, such as an InvalidCastException from a list
                // element of the wrong type, or a NullReferenceException from a null list or
                // element. This handler must stay after the SqlException one, because C# rejects a
                // general catch placed before a more specific one.
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.SystemLog,
                    " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.AddDb  Database Name is " + databaseName + ", Table name is "
                    + table + " -  " + exep.ToString());

                // Every non-SQL failure maps to Others and carries the exception message.
                sqlInfo.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInfo.ExceptionMessage = exep.Message;
                if (sqlConn.State == System.Data.ConnectionState.Open)
                {
                    sqlConn.Close();
                }
                return sqlInfo;
            }
            finally
            {
                // Runs after every return from the try and catch blocks, so a connection still
                // open on any of those paths is closed here.
                if (sqlConn.State == System.Data.ConnectionState.Open)
                {
                    sqlConn.Close();
                }
            }
            // Reached only on the success path, since the table-not-found case and both handlers
            // return earlier.
            return sqlInfo;
        }

        /// <summary>
        /// Turns any value into text that can sit between single quotes in the INSERT strings. It
        /// takes object, so it serves string and non-string properties alike, and Convert.ToString
        /// turns null into an empty string, so a null field is stored as empty text rather than
        /// NULL.
        /// </summary>
        private static string EscapeSqlText(object value)
        {
            // Doubling each apostrophe keeps it inside the literal: it's becomes it''s, which the
            // server reads back as it's.
            return Convert.ToString(value).Replace("'", "''");
        }
    }
}
