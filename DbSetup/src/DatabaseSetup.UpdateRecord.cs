/*
 * Writes one object's values back to the matching row of a named SQL Server table and reports the
 * outcome in a SqlInformation. UpdateDb loads the whole table into a DataTable through a
 * SqlDataAdapter, and a SqlCommandBuilder supplies the UPDATE statement. The switch on the table
 * name then casts obj to the class for that table and looks for rows whose first column equals the
 * object's ID. It copies the object's members into those rows by fixed column position and calls
 * Update for each match. When databaseName equals recipeDatabase, most tables carry one extra
 * RecipeID column after the others. SqlError ends up as Success, TableNotFound or an error code,
 * and exceptions raised in the try block are logged through eventLogger and returned as data
 * instead of thrown.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace DbSetup
{
    using JalbeLia;
    public partial class DatabaseSetup
    {
        /// <summary>
        /// obj must be an instance of the class whose name matches table, for example a Loops
        /// object with table "Loops". The returned SqlInformation is built fresh on every call and
        /// returned on every path. NumberofRowsEffected adds up what each Update call reports.
        /// </summary>
        public SqlInformation UpdateDb(object obj, string databaseName, string table)
        {
            // Every return path fills SqlError on this object, and the two catch blocks also fill
            // ExceptionMessage.
            SqlInformation sqlInformation = new SqlInformation();

            // The connection string is the dataSource field, then the database keyword set to
            // databaseName, then connectionOptions. The connection is not opened here: Fill and
            // Update open a closed connection themselves and close it again afterwards.
            SqlConnection connection = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);
            try
            {

                // The table name is quoted as a bracketed identifier, and each closing bracket in
                // it is doubled so it cannot end the quote early. For example, a]b becomes [a]]b].
                // A null table becomes an empty string so that Replace has something to work on.
                SqlDataAdapter dAdapter = new SqlDataAdapter("Select * from [" + (table ?? string.Empty).Replace("]", "]]") + "]", connection);
                DataTable tableObj = new DataTable();
                // The builder reads the adapter's SelectCommand and generates the UPDATE when
                // dAdapter.Update first needs it. That generation needs key information from the
                // select's result. If the table has no primary key or unique column, Update throws
                // an InvalidOperationException, which the general catch reports as Others.
                SqlCommandBuilder objCommand = new SqlCommandBuilder(dAdapter);
                // AddWithKey makes Fill copy the table's primary key into tableObj's schema. The
                // command builder relies on that key to write the WHERE clause of the UPDATE it
                // generates.
                dAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                // The value is in seconds and is set only on the SELECT that loads the table.
                dAdapter.SelectCommand.CommandTimeout = 1000;
                // Every row and column of the table is read into memory. Column positions in
                // tableObj follow the table's column order in the database, which is what the
                // fixed indexes below depend on.
                dAdapter.Fill(tableObj);

                // Case labels are compared as exact, case-sensitive strings. A name the server
                // accepts under different casing, such as loops, passes Fill but still falls
                // through to default.
                switch (table)
                {
                    case "Loops":
                        // If obj is not a Loops, "as" yields null, and reading lObj.LoopID throws
                        // a NullReferenceException that the general catch reports as Others. An
                        // empty table never reaches that read, so it returns Success with no rows
                        // affected.
                        Loops lObj = obj as Loops;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            // The cast unboxes column 0, so the column's .NET type must be decimal
                            // (SQL decimal, numeric or money). A column of any other type, or a
                            // DBNull value there, throws an InvalidCastException. The loop keeps
                            // scanning after a match, and each matching row gets its own Update
                            // call.
                            if (((decimal)dr[0]) == lObj.LoopID)
                            {
                                dr[1] = lObj.UserName;
                                dr[2] = lObj.LoopName;
                                dr[3] = lObj.AliasName;
                                // A null nullable member is turned into Convert.DBNull so the
                                // column is stored as SQL NULL. The same pattern is used for every
                                // nullable member in the cases below.
                                dr[4] = (lObj.InitialSetpoint == null ? Convert.DBNull : lObj.InitialSetpoint);
                                dr[5] = (lObj.EquipmentID == null ? Convert.DBNull : lObj.EquipmentID);
                                dr[6] = lObj.OPCServerTagSP;
                                dr[7] = lObj.OPCServerTagPV;
                                dr[8] = lObj.OPCServerTagOUT;
                                dr[9] = lObj.OPCServerTagMODE;
                                dr[10] = lObj.OPCServerTagUNITS;
                                dr[11] = lObj.InActive;
                                dr[12] = lObj.LoopShutdownable;
                                dr[13] = lObj.LoopShutdown;
                                // This is the offset applied to every column written after
                                // RecipeID: 0 in an ordinary database and 1 in the recipe
                                // database.
                                int recipenumber = 0;
                                // This is ordinary string equality, so it is ordinal and
                                // case-sensitive. A databaseName that differs from recipeDatabase
                                // only in letter case is treated as a non-recipe database, and
                                // RecipeID is not written.
                                if (databaseName == recipeDatabase)
                                {
                                    recipenumber = 1;
                                    dr[14] = lObj.RecipeID;
                                }
                                // These indexes are offset by recipenumber, so any column inserted
                                // before RecipeID must also change the base numbers below.
                                // An older Loops table lacks these columns, so they are written only when it has them,
                                // as frmSelLoops reads them only then.
                                if (tableObj.Columns.Count > 16)
                                {
                                    // Worked example in the recipe database: recipenumber is 1, so
                                    // OPCServerTagProp goes to index 15 and Unused5 goes to 27. In
                                    // an ordinary database they go to 14 and 26. These writes need
                                    // at least 27 columns, or 28 with the recipe column; otherwise
                                    // the indexer throws and the general catch returns Others.
                                    dr[14 + recipenumber] = lObj.OPCServerTagProp;
                                    dr[15 + recipenumber] = lObj.OPCServerTagIntegral;
                                    dr[16 + recipenumber] = lObj.OpcServerTagDerivative;
                                    dr[17 + recipenumber] = lObj.OPCServerTagDeadBand;
                                    dr[18 + recipenumber] = lObj.OPCServerTagControlMode;
                                    dr[19 + recipenumber] = lObj.OPCServerTagTotalizer;
                                    dr[20 + recipenumber] = lObj.OPCServerTagSPL;
                                    dr[21 + recipenumber] = lObj.OPCServerTagSPH;
                                    dr[22 + recipenumber] = lObj.Unused1;
                                    dr[23 + recipenumber] = lObj.Unused2;
                                    dr[24 + recipenumber] = lObj.Unused3;
                                    dr[25 + recipenumber] = lObj.Unused4;
                                    dr[26 + recipenumber] = lObj.Unused5;
                                }
                                // Update sends every row in tableObj marked as modified, which at
                                // this point is the row just filled, and then accepts the changes.
                                // The next match therefore starts from a clean table. The returned
                                // count of rows written is added to the running total.
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Email":
                        // Email rows are keyed on EmailID in column 0. PortNumber is the only
                        // member mapped to NULL, and in the recipe database RecipeID follows Col2
                        // at index 9.
                        Email eMail = obj as Email;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == eMail.EmailID)
                            {
                                dr[1] = eMail.EmailTo;
                                dr[2] = eMail.SMTPServer;
                                dr[3] = eMail.UserName;
                                dr[4] = eMail.Password;
                                dr[5] = eMail.EmailFrom;
                                // A null PortNumber is stored as SQL NULL instead of being passed
                                // to the row as null.
                                dr[6] = (eMail.PortNumber == null ? Convert.DBNull : eMail.PortNumber);
                                dr[7] = eMail.Col1;
                                dr[8] = eMail.Col2;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[9] = eMail.RecipeID;
                                }

                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Equipment":
                        // Equipment rows are keyed on EquipmentID. Twelve data columns follow at
                        // indexes 1 to 12, and in the recipe database RecipeID sits at index 13.
                        Equipment eObj = obj as Equipment;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == eObj.EquipmentID)
                            {
                                dr[1] = eObj.EquipmentName;
                                dr[2] = eObj.UserName;
                                dr[3] = eObj.Description;
                                // ConnectionID may be null, and a null ConnectionID leaves the
                                // column NULL.
                                dr[4] = (eObj.ConnectionID == null ? Convert.DBNull : eObj.ConnectionID);
                                dr[5] = eObj.OPCServerName;
                                dr[6] = eObj.CtrlVer;
                                dr[7] = eObj.Name;
                                dr[8] = eObj.Type;
                                dr[9] = eObj.Lock;
                                dr[10] = eObj.SoftVer;
                                dr[11] = eObj.DeviceLockable;
                                dr[12] = eObj.Locked;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[13] = eObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Trend":
                        // Trend rows are matched on RecordID, not on TrendID. TrendID is written
                        // to column 1 like any other value, so it does not pick out the row.
                        Trend tObj = obj as Trend;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == tObj.RecordID)
                            {
                                dr[1] = tObj.TrendID;
                                dr[2] = tObj.TrendPOS;
                                dr[3] = tObj.TrendViewName;
                                dr[4] = tObj.LoopID;
                                dr[5] = tObj.Param;
                                dr[6] = tObj.Format;
                                // DisplayHigh and DisplayLow may each be null and become SQL NULL
                                // independently of each other.
                                dr[7] = (tObj.DisplayHigh == null ? Convert.DBNull : tObj.DisplayHigh);
                                dr[8] = (tObj.DisplayLow == null ? Convert.DBNull : tObj.DisplayLow);
                                dr[9] = tObj.StartTime;
                                dr[10] = tObj.EndTime;
                                dr[11] = tObj.Color;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[12] = tObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Alarm":
                        // Alarm rows are keyed on AlarmID. Any of the four limits LoLoLim, LoLim,
                        // HiHiLim and HiLim can be null and is then stored as SQL NULL. The
                        // shutdown lists and flags are written as they are.
                        Alarm aObj = obj as Alarm;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == aObj.AlarmID)
                            {
                                dr[1] = aObj.LoopID;
                                dr[2] = aObj.Type;
                                dr[3] = (aObj.LoLoLim == null ? Convert.DBNull : aObj.LoLoLim);
                                dr[4] = (aObj.LoLim == null ? Convert.DBNull : aObj.LoLim);
                                dr[5] = (aObj.HiHiLim == null ? Convert.DBNull : aObj.HiHiLim);
                                dr[6] = (aObj.HiLim == null ? Convert.DBNull : aObj.HiLim);
                                dr[7] = aObj.LoShutDownList;
                                dr[8] = aObj.HiShutDownList;
                                dr[9] = aObj.Priority;
                                dr[10] = aObj.Enable;
                                dr[11] = aObj.Audible;
                                dr[12] = aObj.UserName;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[13] = aObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Security":
                        // Security has only two data columns, UserName and AccessLevel. In the
                        // recipe database RecipeID is written at index 3.
                        Security secObj = obj as Security;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == secObj.SecurityID)
                            {
                                dr[1] = secObj.UserName;
                                dr[2] = secObj.AccessLevel;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[3] = secObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Synoptic":
                        // Synoptic rows are matched on RecordID, so SynopticID in column 1 is an
                        // ordinary value. LoopID, DisplayHigh and DisplayLow may be null. The
                        // coordinates X1, Y1, X2 and Y2 fill columns 7 to 10.
                        Synoptic sObj = obj as Synoptic;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == sObj.RecordID)
                            {
                                dr[1] = sObj.SynopticID;
                                dr[2] = sObj.SynopticViewName;
                                dr[3] = sObj.Element;
                                dr[4] = (sObj.LoopID == null ? Convert.DBNull : sObj.LoopID);
                                dr[5] = sObj.Param;
                                dr[6] = sObj.Format;
                                dr[7] = sObj.X1;
                                dr[8] = sObj.Y1;
                                dr[9] = sObj.X2;
                                dr[10] = sObj.Y2;
                                dr[11] = (sObj.DisplayHigh == null ? Convert.DBNull : sObj.DisplayHigh);
                                dr[12] = (sObj.DisplayLow == null ? Convert.DBNull : sObj.DisplayLow);
                                dr[13] = sObj.Color;
                                dr[14] = sObj.UserName;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[15] = sObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Program":
                        // Program rows are matched on RecordID and fill columns 1 through 20. The
                        // two loop IDs, the four inputs and Value may each be null. In the recipe
                        // database RecipeID lands at index 21.
                        Program prObj = obj as Program;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == prObj.RecordID)
                            {
                                dr[1] = prObj.ProgramID;
                                dr[2] = prObj.ProgramViewName;
                                dr[3] = prObj.Element;
                                dr[4] = (prObj.LoopID1 == null ? Convert.DBNull : prObj.LoopID1);
                                dr[5] = (prObj.LoopID2 == null ? Convert.DBNull : prObj.LoopID2);
                                dr[6] = prObj.Param1;
                                dr[7] = prObj.Param2;
                                dr[8] = prObj.X1;
                                dr[9] = prObj.Y1;
                                dr[10] = prObj.X2;
                                dr[11] = prObj.Y2;
                                dr[12] = (prObj.Input1 == null ? Convert.DBNull : prObj.Input1);
                                dr[13] = (prObj.Input2 == null ? Convert.DBNull : prObj.Input2);
                                dr[14] = (prObj.Input3 == null ? Convert.DBNull : prObj.Input3);
                                dr[15] = (prObj.Input4 == null ? Convert.DBNull : prObj.Input4);
                                dr[16] = prObj.Active;
                                dr[17] = (prObj.Value == null ? Convert.DBNull : prObj.Value);
                                dr[18] = prObj.ProgramText;
                                dr[19] = prObj.Comments;
                                dr[20] = prObj.ErrorText;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[21] = prObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Folder":
                        // Folder has no recipe branch, so its five columns are the same in every
                        // database. ParentFolderID and IsBatch are written without any null
                        // mapping.
                        Folder fObj = obj as Folder;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == fObj.FolderID)
                            {
                                dr[1] = fObj.Name;
                                dr[2] = fObj.Description;
                                dr[3] = fObj.ParentFolderID;
                                dr[4] = fObj.IsBatch;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "BCVersion":
                        // BCVersion is keyed on BCVersionID and updates only the name and
                        // TimeRemaining.
                        BCVersion bObj = obj as BCVersion;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == bObj.BCVersionID)
                            {
                                dr[1] = bObj.BCVersionName;
                                dr[2] = bObj.TimeRemaining;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Recipe":
                        // Recipe is keyed on RecipeID itself, so the recipe check used by other
                        // tables does not apply here. FolderID is written to column 6 as it is.
                        Recipe rObj = obj as Recipe;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == rObj.RecipeID)
                            {
                                dr[1] = rObj.RecipeName;
                                dr[2] = rObj.Description;
                                dr[3] = rObj.UsedInBatch;
                                dr[4] = rObj.Owner;
                                dr[5] = rObj.DateTime;
                                dr[6] = rObj.FolderID;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "SecurityVariables":
                        // SecurityVariables rows are keyed on SecurityVariableID. Only LogOffTime
                        // and SecurityEnabled are written.
                        SecurityVariables scObj = obj as SecurityVariables;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == scObj.SecurityVariableID)
                            {
                                dr[1] = scObj.LogOffTime;
                                dr[2] = scObj.SecurityEnabled;

                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "Batch":
                        // Batch stores RecipeID as a regular column at index 3, whatever the
                        // database. DataLogInterval is the only member mapped to NULL.
                        Batch bt = obj as Batch;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == bt.BatchID)
                            {
                                dr[1] = bt.BatchName;
                                dr[2] = bt.Description;
                                dr[3] = bt.RecipeID;
                                dr[4] = (bt.DataLogInterval == null ? Convert.DBNull : bt.DataLogInterval);
                                dr[5] = bt.Owner;
                                dr[6] = bt.DateTime;
                                dr[7] = bt.DisplayDecimalHours;
                                dr[8] = bt.FolderID;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "RunningBatches":
                        // RunningBatches rows are matched on BatchID. Only BatchName and the
                        // Running flag are rewritten.
                        RunningBatches rbObj = obj as RunningBatches;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == rbObj.BatchID)
                            {
                                dr[1] = rbObj.BatchName;
                                dr[2] = rbObj.Running;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);

                            }
                        }
                        break;
                    case "BatchView":
                        // BatchView rows link one program, synoptic, trend and alarm ID, held in
                        // columns 1 to 4. In the recipe database RecipeID is written at index 5.
                        BatchView bvObj = obj as BatchView;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == bvObj.BatchViewID)
                            {
                                dr[1] = bvObj.ProgramID;
                                dr[2] = bvObj.SynopticID;
                                dr[3] = bvObj.TrendID;
                                dr[4] = bvObj.AlarmID;
                                if (databaseName == recipeDatabase)
                                {
                                    dr[5] = bvObj.RecipeID;
                                }
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;

                    case "EventLog":
                        // Event rows are keyed on EventID. Only Value is mapped to SQL NULL when
                        // it is null; TimeStamp and the text columns are written as they are.
                        EventLog ptObj = obj as EventLog;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == ptObj.EventID)
                            {
                                dr[1] = ptObj.TimeStamp;
                                dr[2] = ptObj.Description;
                                dr[3] = (ptObj.Value == null ? Convert.DBNull : ptObj.Value);
                                dr[4] = ptObj.UserName;
                                dr[5] = ptObj.Comments;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "UserDefinedEventLog":
                        // UserDefinedEventLog uses the same EventID key with three data columns:
                        // TimeStamp, UserName and Comments.
                        UserDefinedEventLog udpObj = obj as UserDefinedEventLog;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == udpObj.EventID)
                            {
                                dr[1] = udpObj.TimeStamp;
                                dr[2] = udpObj.UserName;
                                dr[3] = udpObj.Comments;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "DataLog":
                        // DataLog rows are keyed on DataLogID, and the object fills columns 1 to
                        // 20. Every measured or tuning value from SP through Unused5 may be null
                        // and then becomes SQL NULL. LoopID, Datetime, Mode and Units are written
                        // directly.
                        DataLog dlObj = obj as DataLog;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == dlObj.DataLogID)
                            {
                                dr[1] = dlObj.LoopID;
                                dr[2] = dlObj.Datetime;
                                dr[3] = (dlObj.SP == null ? Convert.DBNull : dlObj.SP);
                                dr[4] = (dlObj.PV == null ? Convert.DBNull : dlObj.PV);
                                dr[5] = (dlObj.Output == null ? Convert.DBNull : dlObj.Output);
                                dr[6] = dlObj.Mode;
                                dr[7] = dlObj.Units;
                                dr[8] = (dlObj.Proportional == null ? Convert.DBNull : dlObj.Proportional);
                                dr[9] = (dlObj.Integral == null ? Convert.DBNull : dlObj.Integral);
                                dr[10] = (dlObj.Derivative == null ? Convert.DBNull : dlObj.Derivative);
                                dr[11] = (dlObj.Deadband == null ? Convert.DBNull : dlObj.Deadband);
                                dr[12] = (dlObj.ControlMode == null ? Convert.DBNull : dlObj.ControlMode);
                                dr[13] = (dlObj.Totalizer == null ? Convert.DBNull : dlObj.Totalizer);
                                dr[14] = (dlObj.SPL == null ? Convert.DBNull : dlObj.SPL);
                                dr[15] = (dlObj.SPH == null ? Convert.DBNull : dlObj.SPH);
                                dr[16] = (dlObj.Unused1 == null ? Convert.DBNull : dlObj.Unused1);
                                dr[17] = (dlObj.Unused2 == null ? Convert.DBNull : dlObj.Unused2);
                                dr[18] = (dlObj.Unused3 == null ? Convert.DBNull : dlObj.Unused3);
                                dr[19] = (dlObj.Unused4 == null ? Convert.DBNull : dlObj.Unused4);
                                dr[20] = (dlObj.Unused5 == null ? Convert.DBNull : dlObj.Unused5);
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;
                    case "AlarmLog":
                        // AlarmLog rows are keyed on AlarmLogID. Columns 1 to 7 are written
                        // directly, with no null mapping.
                        AlarmLog alObj = obj as AlarmLog;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == alObj.AlarmLogID)
                            {
                                dr[1] = alObj.AlarmID;
                                dr[2] = alObj.LoopID;
                                dr[3] = alObj.Type;
                                dr[4] = alObj.Activity;
                                dr[5] = alObj.Datetime;
                                dr[6] = alObj.Value;
                                dr[7] = alObj.AcknowledgeBy;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;

                    case "EFT":
                        // EFT rows are keyed on EFTID and update StartTime, EndTime and Assumed.
                        EFT eftObj = obj as EFT;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == eftObj.EFTID)
                            {
                                dr[1] = eftObj.StartTime;
                                dr[2] = eftObj.EndTime;
                                dr[3] = eftObj.Assumed;
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;

                    case "StaticVariables":
                        // StaticVariables rows are matched on RecordID, and ElementID is an
                        // ordinary column at 1. StaticN is written to index N + 1, so Static1 goes
                        // to 2 and Static16 goes to 17. Each one becomes NULL when unset.
                        StaticVariables stObj = obj as StaticVariables;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == stObj.RecordID)
                            {
                                dr[1] = stObj.ElementID;
                                dr[2] = (stObj.Static1 == null ? Convert.DBNull : stObj.Static1);
                                dr[3] = (stObj.Static2 == null ? Convert.DBNull : stObj.Static2);
                                dr[4] = (stObj.Static3 == null ? Convert.DBNull : stObj.Static3);
                                dr[5] = (stObj.Static4 == null ? Convert.DBNull : stObj.Static4);
                                dr[6] = (stObj.Static5 == null ? Convert.DBNull : stObj.Static5);
                                dr[7] = (stObj.Static6 == null ? Convert.DBNull : stObj.Static6);
                                dr[8] = (stObj.Static7 == null ? Convert.DBNull : stObj.Static7);
                                dr[9] = (stObj.Static8 == null ? Convert.DBNull : stObj.Static8);
                                dr[10] = (stObj.Static9 == null ? Convert.DBNull : stObj.Static9);
                                dr[11] = (stObj.Static10 == null ? Convert.DBNull : stObj.Static10);
                                dr[12] = (stObj.Static11 == null ? Convert.DBNull : stObj.Static11);
                                dr[13] = (stObj.Static12 == null ? Convert.DBNull : stObj.Static12);
                                dr[14] = (stObj.Static13 == null ? Convert.DBNull : stObj.Static13);
                                dr[15] = (stObj.Static14 == null ? Convert.DBNull : stObj.Static14);
                                dr[16] = (stObj.Static15 == null ? Convert.DBNull : stObj.Static15);
                                dr[17] = (stObj.Static16 == null ? Convert.DBNull : stObj.Static16);
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;

                    case "GlobalVariables":
                        // GlobalVariables rows are matched on RecordID, and GlobalN is written to
                        // index N: Global1 to 1, Global16 to 16. Any null value becomes SQL NULL.
                        GlobalVariables glObj = obj as GlobalVariables;
                        foreach (DataRow dr in tableObj.Rows)
                        {
                            if ((decimal)dr[0] == glObj.RecordID)
                            {
                                dr[1] = (glObj.Global1 == null ? Convert.DBNull : glObj.Global1);
                                dr[2] = (glObj.Global2 == null ? Convert.DBNull : glObj.Global2);
                                dr[3] = (glObj.Global3 == null ? Convert.DBNull : glObj.Global3);
                                dr[4] = (glObj.Global4 == null ? Convert.DBNull : glObj.Global4);
                                dr[5] = (glObj.Global5 == null ? Convert.DBNull : glObj.Global5);
                                dr[6] = (glObj.Global6 == null ? Convert.DBNull : glObj.Global6);
                                dr[7] = (glObj.Global7 == null ? Convert.DBNull : glObj.Global7);
                                dr[8] = (glObj.Global8 == null ? Convert.DBNull : glObj.Global8);
                                dr[9] = (glObj.Global9 == null ? Convert.DBNull : glObj.Global9);
                                dr[10] = (glObj.Global10 == null ? Convert.DBNull : glObj.Global10);
                                dr[11] = (glObj.Global11 == null ? Convert.DBNull : glObj.Global11);
                                dr[12] = (glObj.Global12 == null ? Convert.DBNull : glObj.Global12);
                                dr[13] = (glObj.Global13 == null ? Convert.DBNull : glObj.Global13);
                                dr[14] = (glObj.Global14 == null ? Convert.DBNull : glObj.Global14);
                                dr[15] = (glObj.Global15 == null ? Convert.DBNull : glObj.Global15);
                                dr[16] = (glObj.Global16 == null ? Convert.DBNull : glObj.Global16);
                                sqlInformation.NumberofRowsEffected += dAdapter.Update(tableObj);
                            }
                        }
                        break;

                    default:
                        // This case is reached only after Fill has loaded the table, so
                        // TableNotFound here means the server knows the table but no case handles
                        // that name. A table that does not exist on the server makes Fill throw a
                        // SqlException first, and that exception is handled below.
                        sqlInformation.SqlError = SqlInformation.SqlExceptionType.TableNotFound;
                        // The finally block also runs on this return. Calling Close on a
                        // connection that is already closed does nothing.
                        connection.Close();
                        return sqlInformation;

                }

                connection.Close();
                // Success is reported even when no row matched the object's ID. In that case
                // NumberofRowsEffected has not grown, so callers must check it to know whether
                // anything was written.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                return sqlInformation;
            }

            catch (System.Data.SqlClient.SqlException sqlEx)
            {
                // The log entry joins frame 1 of sTrace, the database and table names, and the
                // full exception text. It goes to the Windows event log through eventLogger.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.WindowsEventLog, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.UpdateDb  Database Name is " + databaseName + " Table is " + table + " -  " + sqlEx.ToString());
                // getExceptiondetails turns the server's error number into a SqlExceptionType. The
                // human-readable message is kept next to it in ExceptionMessage.
                sqlInformation.SqlError = getExceptiondetails(sqlEx.Number);
                sqlInformation.ExceptionMessage = sqlEx.Message;
                if (connection.State == ConnectionState.Open) connection.Close();
                return sqlInformation;
            }

            catch (Exception ex)
            {
                // Any other failure raised in the try block is logged in the same format. This
                // includes a wrong obj type, a column 0 that is not decimal, an index past the
                // last column, or missing key information for the generated UPDATE.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.WindowsEventLog, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.UpdateDb  Database Name is " + databaseName + " Table is " + table + " -  " + ex.ToString());
                // Non-SQL failures all map to Others. The specific cause can be found only in
                // ExceptionMessage or in the log.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInformation.ExceptionMessage = ex.Message;
                if (connection.State == ConnectionState.Open) connection.Close();
                return sqlInformation;
            }

            finally
            {
                // The finally block runs after every return above, so the connection is closed on
                // every path out of the try block. It does this even if a catch block itself
                // throws while logging.
                if (connection.State == ConnectionState.Open) connection.Close();
            }
        }
    }
}
