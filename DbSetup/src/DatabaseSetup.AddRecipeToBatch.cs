/*
 * Copies a list of in-memory records into one named table of a chosen SQL Server database, one
 * parameterised INSERT per record, keeping each record's own identity value. AddRecipeToBatchDb
 * opens a connection and picks a branch by table name. For each element of the list it builds the
 * INSERT text, binds one parameter per column, runs the command and clears the parameters before
 * the next element. Columns whose null must reach the database as NULL are bound by hand and
 * patched to DBNull by index; the rest go through AddValueParameter, which turns null into an
 * empty string. The outcome, a row total or an error category with its message, comes back in an
 * SqlInformation object rather than as an exception.
 */
#region Using Directives

using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Collections;
using System.Threading;
using System.Windows.Forms;

#endregion

namespace DbSetup
{
    using JalbeLia;
    public partial class DatabaseSetup
    {
        /// <summary>
        /// Inserts every element of arrayList into the table named by table inside database
        /// databaseName, and reports the result instead of throwing. Every element must be of the
        /// class that matches the table name (Loops, Email, Equipment, Trend, Alarm, Synoptic,
        /// Program, Batch, Security or BatchView). The match is exact and case-sensitive, so
        /// "loops" falls to the default branch. Each element is a separate command with no
        /// surrounding transaction, so a failure part way through leaves the earlier rows in place,
        /// and the returned object then carries only the error, not the count reached.
        /// </summary>
        public  SqlInformation AddRecipeToBatchDb(ArrayList arrayList, string databaseName, string table)
        {
            // intRows accumulates the rows reported by each ExecuteNonQuery. count is the numeric
            // suffix appended to every parameter name and the base index used to reach the
            // hand-bound parameters.
            int intRows = 0;
            int count = 0;
            // The connection string is assembled from the class's dataSource and connectionOptions
            // around the database keyword. For example, a dataSource of "Server=X" and a
            // databaseName of "Recipes" give "Server=X;database=Recipes; " followed by the
            // options. Creating the connection outside try lets both catch blocks and finally
            // inspect its State.
            SqlConnection myConnection = new SqlConnection(dataSource + ";" + "database=" + databaseName + "; " + connectionOptions);
            // Returned on every path. Its SqlError is set to Success, TableNotFound or an error
            // category, and NumberofRowsEffected is set only on success.
            SqlInformation oSqlInformation = new SqlInformation();

            // Everything from Open to the last insert is inside try, so neither a connection
            // failure nor a failed insert escapes the method; both become an error category on the
            // returned object.
            try
            {
                intRows = 0;
                count = 0;
                // One command object is reused for all elements of the list; only its text and
                // parameters change per element.
                SqlCommand myCommand = new System.Data.SqlClient.SqlCommand();
                myCommand.Connection = myConnection;
                // The timeout applies to each ExecuteNonQuery separately, so 1000 seconds is the
                // limit per row, not for the whole list.
                myCommand.CommandTimeout = 1000;//in seconds                
                // The connection is opened before the table name is checked, so an unreachable
                // server is reported as a SqlException category even when the table name would not
                // have matched.
                myConnection.Open();
                string str;

                // Each case follows the same pattern: build the INSERT text with parameter names
                // suffixed by count, bind the nullable columns by hand, bind the rest through
                // AddValueParameter, execute, then clear.
                switch (table)
                {
                    case "Loops":
                        count = 0;
                        // The foreach casts each ArrayList element to Loops. An element of any
                        // other type throws InvalidCastException, which ends in the general catch
                        // as Others after the earlier elements have already been inserted. A null
                        // list fails the same way. An empty list inserts nothing and returns
                        // Success with zero rows.
                        foreach (Loops oLoops in arrayList)
                        {
                            // SET IDENTITY_INSERT in the same batch lets the INSERT supply LoopID
                            // explicitly, so the copied row keeps the identity value it carries.
                            // The column list and the VALUES list pair up by position, while
                            // parameters are matched to placeholders by name. With count at 0 the
                            // placeholders read @LoopID0, @UserName0 and so on, and
                            // InitialSetpoint is fed by the placeholder named @loop.
                            str = "SET IDENTITY_INSERT Loops ON "
                                     + "INSERT INTO Loops(" +
                                   "[LoopID]" +
                                   ",[UserName]" +
                                   ",[LoopName]" +
                                   ",[AliasName]" +
                                   ",[InitialSetpoint]" +
                                   ",[EquipmentID]" +
                                   ",[OPCServerTagIDSP]" +
                                   ",[OPCServerTagIDPV]" +
                                   ",[OPCServerTagIDOUT]" +
                                   ",[OPCServerTagIDMODE]" +
                                   ",[OPCServerTagIDUNITS]" +
                                   ",[InActive]" +
                                   ",[LoopShutdownable]" +
                                   ",[LoopShutdown]" +
                                   ",[OPCServerTagIDP]" +
                                   ",[OPCServerTagIDI]" +
                                   ",[OPCServerTagIDD]" +
                                   ",[OPCServerTagIDDB]" +
                                   ",[OPCServerTagIDCM]" +
                                   ",[OPCServerTagIDTotal]" +
                                   ",[OPCServerTagIDSPL]" +
                                   ",[OPCServerTagIDSPH]" +
                                   ",[Unused1]" +
                                   ",[Unused2]" +
                                   ",[Unused3]" +
                                   ",[Unused4]" +
                                   ",[Unused5]" +
                                   ") "
                                + "VALUES ( "
                                        + "@LoopID" + count + ","
                                       + "@UserName" + count + ","
                                       + "@LoopName" + count + ","
                                       + "@AliasName" + count + ","
                                       + "@loop" + count + ","
                                       + "@EquipmentID" + count + ","
                                       + "@TagSP" + count + ","
                                       + "@TagPV" + count + ","
                                       + "@TagOUT" + count + ","
                                       + "@TagMODE" + count + ","
                                       + "@TagUNITS" + count + ","

                                       + "@InActive" + count + ","
                                       + "@LoopShutdownable" + count + ","
                                       + "@LoopShutdown" + count + ","
                                       + "@TagProp" + count + ","
                                       + "@TagIntegral" + count + ","
                                       + "@TagDerivative" + count + ","
                                       + "@TagDeadBand" + count + ","
                                       + "@TagControlMode" + count + ","
                                       + "@TagTotalizer" + count + ","
                                       + "@TagSPL" + count + ","
                                       + "@TagSPH" + count + ","

                                       + "@Unused1" + count + ","
                                       + "@Unused2" + count + ","
                                       + "@Unused3" + count + ","
                                       + "@Unused4" + count + ","
                                       + "@Unused5" + count
                                        + ") ";

                            // Setting CommandText does not touch Parameters, which is why the
                            // collection is cleared after each execution.
                            myCommand.CommandText = str;

                            // InitialSetpoint and EquipmentID are bound directly rather than
                            // through AddValueParameter, so that a null becomes a database NULL
                            // instead of an empty string. They must be the first two parameters
                            // added, because the null checks below reach them by index.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@loop" + count, oLoops.InitialSetpoint));
                            // Parameters[count] is index 0 here, the @loop parameter, since the
                            // collection was emptied after the previous element. SqlClient treats
                            // a parameter whose Value is null as not supplied, so the value is
                            // replaced with DBNull to store NULL.
                            if (oLoops.InitialSetpoint == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@EquipmentID" + count, oLoops.EquipmentID));
                            // count + 1 is index 1, the @EquipmentID parameter added just above.
                            // Swapping the two Add calls would patch the wrong parameter.
                            if (oLoops.EquipmentID == null)
                                myCommand.Parameters[count + 1].Value = System.Convert.DBNull;

                            // The remaining columns go through AddValueParameter, so a null
                            // property is stored as an empty string, not NULL. Their order does
                            // not matter because they are never reached by index.
                            AddValueParameter(myCommand, "@LoopID" + count, oLoops.LoopID);
                            AddValueParameter(myCommand, "@UserName" + count, oLoops.UserName);
                            AddValueParameter(myCommand, "@LoopName" + count, oLoops.LoopName);
                            AddValueParameter(myCommand, "@AliasName" + count, oLoops.AliasName);
                            AddValueParameter(myCommand, "@TagSP" + count, oLoops.OPCServerTagSP);
                            AddValueParameter(myCommand, "@TagPV" + count, oLoops.OPCServerTagPV);
                            AddValueParameter(myCommand, "@TagOUT" + count, oLoops.OPCServerTagOUT);
                            AddValueParameter(myCommand, "@TagMODE" + count, oLoops.OPCServerTagMODE);
                            AddValueParameter(myCommand, "@TagUNITS" + count, oLoops.OPCServerTagUNITS);
                            AddValueParameter(myCommand, "@InActive" + count, oLoops.InActive);
                            AddValueParameter(myCommand, "@LoopShutdownable" + count, oLoops.LoopShutdownable);
                            AddValueParameter(myCommand, "@LoopShutdown" + count, oLoops.LoopShutdown);
                            AddValueParameter(myCommand, "@TagProp" + count, oLoops.OPCServerTagProp);
                            AddValueParameter(myCommand, "@TagIntegral" + count, oLoops.OPCServerTagIntegral);
                            AddValueParameter(myCommand, "@TagDerivative" + count, oLoops.OpcServerTagDerivative);
                            AddValueParameter(myCommand, "@TagDeadBand" + count, oLoops.OPCServerTagDeadBand);
                            AddValueParameter(myCommand, "@TagControlMode" + count, oLoops.OPCServerTagControlMode);
                            AddValueParameter(myCommand, "@TagTotalizer" + count, oLoops.OPCServerTagTotalizer);
                            AddValueParameter(myCommand, "@TagSPL" + count, oLoops.OPCServerTagSPL);
                            AddValueParameter(myCommand, "@TagSPH" + count, oLoops.OPCServerTagSPH);
                            AddValueParameter(myCommand, "@Unused1" + count, oLoops.Unused1);
                            AddValueParameter(myCommand, "@Unused2" + count, oLoops.Unused2);
                            AddValueParameter(myCommand, "@Unused3" + count, oLoops.Unused3);
                            AddValueParameter(myCommand, "@Unused4" + count, oLoops.Unused4);
                            AddValueParameter(myCommand, "@Unused5" + count, oLoops.Unused5);

                            count = count + 2;
                            // ExecuteNonQuery returns the rows affected by the INSERT, and the SET
                            // statement adds nothing to that figure. Each element therefore
                            // normally contributes 1, and three elements leave intRows at 3.
                            intRows = intRows + myCommand.ExecuteNonQuery();
                            // Clearing is required because the next element reuses the same names
                            // (@LoopID0 again) and the same indexes 0 and 1. Without it the names
                            // would repeat and the index patches would hit the previous element's
                            // parameters.
                            myCommand.Parameters.Clear();
                            // Resetting count keeps every element's names ending in 0 and its
                            // hand-bound parameters starting at index 0.
                            count = 0;
                        }
                        break;
                    #region Email
                    // Email rows keep their EmailID through IDENTITY_INSERT. Only PortNumber is
                    // bound so that a null is stored as NULL; every other field, Password
                    // included, becomes an empty string when null.
                    case "Email":
                        count = 0;
                        foreach (Email oEmail in arrayList)
                        {
                            // Nine placeholders follow the nine columns in the same order, each
                            // ending in the suffix 0.
                            str = "SET IDENTITY_INSERT Email ON "
                                + "INSERT INTO Email("
                                + "[EmailID],"
                                + "[EmailTo],"
                                + "[SMTPServer],"
                                + "[UserName],"
                                + "[Password],"
                                + "[EmailFrom],"
                                + "[PortNumber],"
                                + "[Col1],"
                                + "[Col2]"
                                + ")"

                                + "Values ("
                                    + "@EmailID" + count + ","
                                    + "@EmailTo" + count + ","
                                    + "@SMTPServer" + count + ","
                                    + "@UserName" + count + ","
                                    + "@Password" + count + ","
                                    + "@EmailFrom" + count + ","
                                    + "@PortNumber" + count + ","
                                    + "@Col1" + count + ","
                                    + "@Col2" + count
                                + ") ";

                            myCommand.CommandText = str;
                            // PortNumber is the first and only hand-bound parameter, so
                            // Parameters[count] with count at 0 is this one.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@PortNumber" + count, oEmail.PortNumber));
                            if (oEmail.PortNumber == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;
                            AddValueParameter(myCommand, "@EmailID" + count, oEmail.EmailID);
                            AddValueParameter(myCommand, "@EmailTo" + count, oEmail.EmailTo);
                            AddValueParameter(myCommand, "@SMTPServer" + count, oEmail.SMTPServer);
                            AddValueParameter(myCommand, "@UserName" + count, oEmail.UserName);
                            AddValueParameter(myCommand, "@Password" + count, oEmail.Password);
                            AddValueParameter(myCommand, "@EmailFrom" + count, oEmail.EmailFrom);
                            AddValueParameter(myCommand, "@Col1" + count, oEmail.Col1);
                            AddValueParameter(myCommand, "@Col2" + count, oEmail.Col2);
                            count = count + 1;
                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Equipment

                    // Equipment rows keep their EquipmentID. ConnectionID is the only column that
                    // can be stored as NULL; every other null property is written as an empty
                    // string.
                    case "Equipment":
                        count = 0;
                        foreach (Equipment oEquipment in arrayList)
                        {
                            // The @OPCServer placeholder is filled from OPCServerName, so the
                            // parameter name, not the property name, must match the text here.
                            str = "SET IDENTITY_INSERT Equipment ON "
                                     + "INSERT INTO Equipment("
                                     + "[EquipmentID],"
                                     + "[EquipmentName],"
                                     + "[UserName],"
                                     + "[Description],"
                                     + "[ConnectionID],"
                                     + "[OPCServer],"
                                     + "[CtrlVer],"
                                     + "[Name],"
                                     + "[Type],"
                                     + "[Lock],"
                                     + "[SoftVer],"
                                     + "[DeviceLockable],"
                                     + "[Locked]"
                                     + ") "
                                + "VALUES ( "
                                       + "@EquipmentID" + count + ","
                                       + "@EquipmentName" + count + ","
                                       + "@UserName" + count + ","
                                       + "@Description" + count + ","
                                       + "@ConnectionID" + count + ","
                                       + "@OPCServer" + count + ","
                                       + "@CtrlVer" + count + ","
                                       + "@Name" + count + ","
                                       + "@Type" + count + ","
                                       + "@Lock" + count + ","
                                       + "@SoftVer" + count + ","
                                       + "@DeviceLockable" + count + ","
                                       + "@Locked" + count
                                       + ") ";

                            myCommand.CommandText = str;
                            // Added first, so that index count, which is 0 here, refers to it in
                            // the null check.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@ConnectionID" + count, oEquipment.ConnectionID));
                            if (oEquipment.ConnectionID == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;
                            AddValueParameter(myCommand, "@EquipmentID" + count, oEquipment.EquipmentID);
                            AddValueParameter(myCommand, "@EquipmentName" + count, oEquipment.EquipmentName);
                            AddValueParameter(myCommand, "@UserName" + count, oEquipment.UserName);
                            AddValueParameter(myCommand, "@Description" + count, oEquipment.Description);
                            AddValueParameter(myCommand, "@OPCServer" + count, oEquipment.OPCServerName);
                            AddValueParameter(myCommand, "@CtrlVer" + count, oEquipment.CtrlVer);
                            AddValueParameter(myCommand, "@Name" + count, oEquipment.Name);
                            AddValueParameter(myCommand, "@Type" + count, oEquipment.Type);
                            AddValueParameter(myCommand, "@Lock" + count, oEquipment.Lock);
                            AddValueParameter(myCommand, "@SoftVer" + count, oEquipment.SoftVer);
                            AddValueParameter(myCommand, "@DeviceLockable" + count, oEquipment.DeviceLockable);
                            AddValueParameter(myCommand, "@Locked" + count, oEquipment.Locked);
                            // Here the row total is taken before count is advanced. Either order
                            // gives the same result, because the parameters were already bound.
                            intRows = intRows + myCommand.ExecuteNonQuery();
                            count = count + 1;
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Trend
                    // Trend rows keep their RecordID through IDENTITY_INSERT. DisplayHigh and
                    // DisplayLow are the columns that can become NULL.
                    case "Trend":
                        count = 0;
                        foreach (Trend oTrend in arrayList)
                        {
                            // TrendPos is filled from the property TrendPOS. The placeholder
                            // names, not the property names, must line up with this text.
                            str = "SET IDENTITY_INSERT Trend ON "
                                + "INSERT INTO Trend("
                                + "[RecordID],"
                                + "[TrendID],"
                                + "[TrendPos],"
                                + "[TrendViewName],"
                                + "[LoopID],"
                                + "[Param],"
                                + "[Format],"
                                + "[DisplayHigh],"
                                + "[DisplayLow],"
                                + "[StartTime],"
                                + "[EndTime],"
                                + "[Color]"
                                + ")"

                                + "VALUES ( "
                                        + "@RecordID" + count + ","
                                        + "@TrendID" + count + ","
                                        + "@TrendPos" + count + ","
                                        + "@TrendViewName" + count + ","
                                        + "@LoopID" + count + ","
                                        + "@Param" + count + ","
                                        + "@Format" + count + ","
                                        + "@DisplayHigh" + count + ","
                                        + "@DisplayLow" + count + ","
                                        + "@StartTime" + count + ","
                                        + "@EndTime" + count + ","
                                        + "@Color" + count
                                        + ") ";

                            myCommand.CommandText = str;
                            // DisplayHigh is added first (index 0) and DisplayLow second (index
                            // 1); the null checks depend on that order.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayHigh" + count, oTrend.DisplayHigh));
                            if (oTrend.DisplayHigh == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayLow" + count, oTrend.DisplayLow));
                            // count + 1 reaches the DisplayLow parameter added just above.
                            if (oTrend.DisplayLow == null)
                                myCommand.Parameters[count + 1].Value = System.Convert.DBNull;

                            // StartTime and EndTime go through AddValueParameter, so a null there
                            // is written as an empty string rather than NULL.
                            AddValueParameter(myCommand, "@RecordID" + count, oTrend.RecordID);
                            AddValueParameter(myCommand, "@TrendID" + count, oTrend.TrendID);
                            AddValueParameter(myCommand, "@TrendPos" + count, oTrend.TrendPOS);
                            AddValueParameter(myCommand, "@TrendViewName" + count, oTrend.TrendViewName);
                            AddValueParameter(myCommand, "@LoopID" + count, oTrend.LoopID);
                            AddValueParameter(myCommand, "@Param" + count, oTrend.Param);
                            AddValueParameter(myCommand, "@Format" + count, oTrend.Format);
                            AddValueParameter(myCommand, "@StartTime" + count, oTrend.StartTime);
                            AddValueParameter(myCommand, "@EndTime" + count, oTrend.EndTime);
                            AddValueParameter(myCommand, "@Color" + count, oTrend.Color);

                            count = count + 2;

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Alarm
                    // Alarm rows keep their AlarmID. The four limit columns are the ones that can
                    // be stored as NULL.
                    case "Alarm":
                        count = 0;
                        foreach (Alarm oAlarm in arrayList)
                        {
                            // The placeholders list LoLim before HiLim and HiHiLim, while the
                            // parameters are added in a different order. This works because
                            // SqlClient matches placeholders by name, not by position.
                            str = "SET IDENTITY_INSERT Alarm ON "
                                + "INSERT INTO Alarm( "
                                + "[AlarmID],"
                                + "[LoopID],"
                                + "[Type],"
                                + "[LoLoLim],"
                                + "[LoLim],"
                                + "[HiLim],"
                                + "[HiHiLim],"
                                + "[LoShutdownlist],"
                                + "[HiShutdownlist],"
                                + "[Priority],"
                                + "[Enable],"
                                + "[Audible],"
                                + "[UserName]"
                                + ") "
                                + "VALUES ( "
                                        + "@AlarmID" + count + ","
                                        + "@LoopID" + count + ","
                                        + "@Type" + count + ","
                                        + "@LoLoLim" + count + ","
                                        + "@LoLim" + count + ","
                                        + "@HiLim" + count + ","
                                        + "@HiHiLim" + count + ","
                                        + "@LoShutdownlist" + count + ","
                                        + "@HiShutdownlist" + count + ","
                                        + "@Priority" + count + ","
                                        + "@Enable" + count + ","
                                        + "@Audible" + count + ","
                                        + "@UserName" + count
                                    + ") ";

                            myCommand.CommandText = str;

                            // The four limits are added in the order LoLoLim, LoLim, HiHiLim,
                            // HiLim, giving them indexes 0 to 3, and the null checks below use
                            // exactly those indexes. This order differs from the column order and
                            // must be kept in step if either block is edited.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoLoLim" + count, oAlarm.LoLoLim));
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoLim" + count, oAlarm.LoLim));
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@HiHiLim" + count, oAlarm.HiHiLim));
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@HiLim" + count, oAlarm.HiLim));
                            // All four limits are added before any null check runs, so each index
                            // is valid when it is used. For example, a null HiLim with the other
                            // three set patches only index 3.
                            if (oAlarm.LoLoLim == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;

                            if (oAlarm.LoLim == null)
                                myCommand.Parameters[count + 1].Value = System.Convert.DBNull;

                            // count + 2 is HiHiLim, not HiLim, because HiHiLim was added third.
                            if (oAlarm.HiHiLim == null)
                                myCommand.Parameters[count + 2].Value = System.Convert.DBNull;

                            if (oAlarm.HiLim == null)
                                myCommand.Parameters[count + 3].Value = System.Convert.DBNull;

                            // Shutdown lists, priority and flags go through AddValueParameter, so
                            // nulls there become empty strings.
                            AddValueParameter(myCommand, "@AlarmID" + count, oAlarm.AlarmID);
                            AddValueParameter(myCommand, "@LoopID" + count, oAlarm.LoopID);
                            AddValueParameter(myCommand, "@Type" + count, oAlarm.Type);
                            AddValueParameter(myCommand, "@LoShutdownlist" + count, oAlarm.LoShutDownList);
                            AddValueParameter(myCommand, "@HiShutdownlist" + count, oAlarm.HiShutDownList);
                            AddValueParameter(myCommand, "@Priority" + count, oAlarm.Priority);
                            AddValueParameter(myCommand, "@Enable" + count, oAlarm.Enable);
                            AddValueParameter(myCommand, "@Audible" + count, oAlarm.Audible);
                            AddValueParameter(myCommand, "@UserName" + count, oAlarm.UserName);

                            count = count + 4;

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Synoptic
                    // Synoptic rows keep their RecordID. LoopID, DisplayHigh and DisplayLow are
                    // the columns that can be stored as NULL.
                    case "Synoptic":
                        count = 0;
                        foreach (Synoptic oSynoptic in arrayList)
                        {
                            // The LoopID column is fed by a placeholder spelled @loopID, and the
                            // parameter added below uses the same spelling.
                            str = "SET IDENTITY_INSERT Synoptic ON "
                                + "INSERT INTO Synoptic( "
                                + "[RecordID],"
                                + "[SynopticID],"
                                + "[SynopticViewName],"
                                + "[Element],"
                                + "[LoopID],"
                                + "[Param],"
                                + "[Format],"
                                + "[X1],"
                                + "[Y1],"
                                + "[X2],"
                                + "[Y2],"
                                + "[DisplayHigh],"
                                + "[DisplayLow],"
                                + "[Color],"
                                + "[UserName]" +
                                ") "
                                + "VALUES ( "
                                       + "@RecordID" + count + ","
                                       + "@SynopticID" + count + ","
                                       + "@SynopticViewName" + count + ","
                                       + "@Element" + count + ","
                                       + "@loopID" + count + ","
                                       + "@Param" + count + ","
                                       + "@Format" + count + ","
                                       + "@X1" + count + ","
                                       + "@Y1" + count + ","
                                       + "@X2" + count + ","
                                       + "@Y2" + count + ","
                                       + "@DisplayHigh" + count + ","
                                       + "@DisplayLow" + count + ","
                                       + "@Color" + count
                                       + ","
                                       + "@UserName" + count

                                       +") ";


                            myCommand.CommandText = str;

                            // LoopID, DisplayHigh and DisplayLow take indexes 0, 1 and 2 in the
                            // order they are added, matching the count, count + 1 and count + 2
                            // checks.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@loopID" + count, oSynoptic.LoopID));
                            if (oSynoptic.LoopID == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayHigh" + count, oSynoptic.DisplayHigh));
                            if (oSynoptic.DisplayHigh == null)
                                myCommand.Parameters[count + 1].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DisplayLow" + count, oSynoptic.DisplayLow));
                            if (oSynoptic.DisplayLow == null)
                                myCommand.Parameters[count + 2].Value = System.Convert.DBNull;

                            // Coordinates, color and user name go through AddValueParameter, so a
                            // null among them is stored as an empty string.
                            AddValueParameter(myCommand, "@RecordID" + count, oSynoptic.RecordID);
                            AddValueParameter(myCommand, "@SynopticID" + count, oSynoptic.SynopticID);
                            AddValueParameter(myCommand, "@SynopticViewName" + count, oSynoptic.SynopticViewName);
                            AddValueParameter(myCommand, "@Element" + count, oSynoptic.Element);
                            AddValueParameter(myCommand, "@Param" + count, oSynoptic.Param);
                            AddValueParameter(myCommand, "@Format" + count, oSynoptic.Format);
                            AddValueParameter(myCommand, "@X1" + count, oSynoptic.X1);
                            AddValueParameter(myCommand, "@Y1" + count, oSynoptic.Y1);
                            AddValueParameter(myCommand, "@X2" + count, oSynoptic.X2);
                            AddValueParameter(myCommand, "@Y2" + count, oSynoptic.Y2);
                            AddValueParameter(myCommand, "@Color" + count, oSynoptic.Color);
                            AddValueParameter(myCommand, "@UserName" + count, oSynoptic.UserName);

                            count = count + 3;

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Program
                    // Program rows keep their RecordID. The two loop references, the four inputs
                    // and Value are the columns that can be stored as NULL.
                    case "Program":
                        count = 0;
                        foreach (Program oProgram in arrayList)
                        {
                            // Twenty-one columns pair with twenty-one placeholders in the same
                            // order. A column added to one list needs its placeholder at the same
                            // position in the other.
                            str = "SET IDENTITY_INSERT Program ON "
                                 + "INSERT INTO Program( "
                                 + "[RecordID],"
                                 + "[ProgramID],"
                                 + "[ProgramViewName],"
                                 + "[Element],"
                                 + "[LoopID1],"
                                 + "[LoopID2],"
                                 + "[Param1],"
                                 + "[Param2],"
                                 + "[X1],"
                                 + "[Y1],"
                                 + "[X2],"
                                 + "[Y2],"
                                 + "[Input1],"
                                 + "[Input2],"
                                 + "[Input3],"
                                 + "[Input4],"
                                 + "[Active],"
                                 + "[Value],"
                                 + "[ProgramText],"
                                 + "[Comments],"
                                 + "[ErrorText]"
                                 + ") "
                                 + "VALUES ( "
                                        + "@RecordID" + count + ","
                                        + "@ProgramID" + count + ","
                                        + "@ProgramViewName" + count + ","
                                        + "@Element" + count + ","
                                        + "@LoopID1" + count + ","
                                        + "@LoopID2" + count + ","
                                        + "@Param1" + count + ","
                                        + "@Param2" + count + ","
                                        + "@X1" + count + ","
                                        + "@Y1" + count + ","
                                        + "@X2" + count + ","
                                        + "@Y2" + count + ","
                                        + "@Input1" + count + ","
                                        + "@Input2" + count + ","
                                        + "@Input3" + count + ","
                                        + "@Input4" + count + ","
                                        + "@Active" + count + ","
                                        + "@Value" + count + ","
                                        + "@ProgramText" + count + ","
                                        + "@Comments" + count + ","
                                        + "@ErrorText" + count
                                        + ") ";

                            myCommand.CommandText = str;

                            // The seven nullable parameters are added in a fixed order: LoopID1,
                            // LoopID2, Input1 to Input4, then Value, giving indexes 0 to 6. Each
                            // null check uses the index of the parameter added just before it, so
                            // a null Input3, for example, patches index 4.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoopID1" + count, oProgram.LoopID1));
                            if (oProgram.LoopID1 == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LoopID2" + count, oProgram.LoopID2));
                            if (oProgram.LoopID2 == null)
                                myCommand.Parameters[count + 1].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input1" + count, oProgram.Input1));
                            if (oProgram.Input1 == null)
                                myCommand.Parameters[count + 2].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input2" + count, oProgram.Input2));
                            if (oProgram.Input2 == null)
                                myCommand.Parameters[count + 3].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input3" + count, oProgram.Input3));
                            if (oProgram.Input3 == null)
                                myCommand.Parameters[count + 4].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Input4" + count, oProgram.Input4));
                            if (oProgram.Input4 == null)
                                myCommand.Parameters[count + 5].Value = System.Convert.DBNull;

                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@Value" + count, oProgram.Value));
                            if (oProgram.Value == null)
                                myCommand.Parameters[count + 6].Value = System.Convert.DBNull;

                            // ProgramText, Comments and ErrorText go through AddValueParameter, so
                            // a missing text is stored as an empty string rather than NULL.
                            AddValueParameter(myCommand, "@RecordID" + count, oProgram.RecordID);
                            AddValueParameter(myCommand, "@ProgramID" + count, oProgram.ProgramID);
                            AddValueParameter(myCommand, "@ProgramViewName" + count, oProgram.ProgramViewName);
                            AddValueParameter(myCommand, "@Element" + count, oProgram.Element);
                            AddValueParameter(myCommand, "@Param1" + count, oProgram.Param1);
                            AddValueParameter(myCommand, "@Param2" + count, oProgram.Param2);
                            AddValueParameter(myCommand, "@X1" + count, oProgram.X1);
                            AddValueParameter(myCommand, "@Y1" + count, oProgram.Y1);
                            AddValueParameter(myCommand, "@X2" + count, oProgram.X2);
                            AddValueParameter(myCommand, "@Y2" + count, oProgram.Y2);
                            AddValueParameter(myCommand, "@Active" + count, oProgram.Active);
                            AddValueParameter(myCommand, "@ProgramText" + count, oProgram.ProgramText);
                            AddValueParameter(myCommand, "@Comments" + count, oProgram.Comments);
                            AddValueParameter(myCommand, "@ErrorText" + count, oProgram.ErrorText);

                            count = count + 7;

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Batch
                    // Batch rows keep their BatchID. DataLogInterval is the only column that can
                    // be stored as NULL, so a null DateTime or RecipeID is written as an empty
                    // string.
                    case "Batch":
                        count = 0;
                        foreach (Batch oBatch in arrayList)
                        {
                            str = "SET IDENTITY_INSERT Batch ON "
                                + "INSERT INTO Batch("
                                + "[BatchID],"
                                + "[BatchName],"
                                + "[Description],"
                                + "[RecipeID],"
                                + "[DataLogInterval],"
                                + "[Owner],"
                                + "[DateTime],"
                                + "[DisplayDecimalHours])"
                                + "VALUES ( "
                                        + "@BatchID" + count + ","
                                        + "@BatchName" + count + ","
                                        + "@Description" + count + ","
                                        + "@RecipeID" + count + ","
                                        + "@DataLogInterval" + count + ","
                                        + "@Owner" + count + ","
                                        + "@DateTime" + count + ","
                                        + "@DisplayDecimalHours" + count
                                        + ") ";

                            myCommand.CommandText = str;

                            // Added first, so that index count, which is 0, is this parameter when
                            // the null check runs.
                            myCommand.Parameters.Add(new System.Data.SqlClient.SqlParameter("@DataLogInterval" + count, oBatch.DataLogInterval));
                            if (oBatch.DataLogInterval == null)
                                myCommand.Parameters[count].Value = System.Convert.DBNull;

                            AddValueParameter(myCommand, "@BatchID" + count, oBatch.BatchID);
                            AddValueParameter(myCommand, "@BatchName" + count, oBatch.BatchName);
                            AddValueParameter(myCommand, "@Description" + count, oBatch.Description);
                            AddValueParameter(myCommand, "@RecipeID" + count, oBatch.RecipeID);
                            AddValueParameter(myCommand, "@Owner" + count, oBatch.Owner);
                            AddValueParameter(myCommand, "@DateTime" + count, oBatch.DateTime);
                            AddValueParameter(myCommand, "@DisplayDecimalHours" + count, oBatch.DisplayDecimalHours);

                            count = count + 1;

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    #region Security
                    // Security rows keep their SecurityID. All three values go through
                    // AddValueParameter, so this code never writes NULL to any column here.
                    case "Security":
                        count = 0;
                        // Each element must be a Security object. As in the other branches, a
                        // mismatched element stops the loop with the earlier rows already
                        // inserted.
                        foreach (Security oSecurity in arrayList)
                        {
                            str = "SET IDENTITY_INSERT Security ON "
                                + "INSERT INTO Security("
                                + "[SecurityID],"
                                + "[UserName],"
                                + "[AccessLevel])"
                                + "VALUES ( "
                                        + "@SecurityID" + count + ","
                                        + "@UserName" + count + ","
                                        + "@AccessLevel" + count
                                        + ") ";

                            myCommand.CommandText = str;

                            AddValueParameter(myCommand, "@SecurityID" + count, oSecurity.SecurityID);
                            AddValueParameter(myCommand, "@UserName" + count, oSecurity.UserName);
                            AddValueParameter(myCommand, "@AccessLevel" + count, oSecurity.AccessLevel);

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;
                    #endregion

                    // BatchView rows keep their BatchViewID and link a program, synoptic, trend
                    // and alarm by ID. Every value goes through AddValueParameter, so a null ID is
                    // written as an empty string rather than NULL.
                    case "BatchView":
                        count = 0;
                        foreach (BatchView oBatchView in arrayList)
                        {
                            str = "SET IDENTITY_INSERT BatchView ON "
                                + "INSERT INTO BatchView("
                                + "[BatchViewID],"
                                + "[ProgramID],"
                                + "[SynopticID],"
                                + "[TrendID],"
                                + "[AlarmID])"
                                + "VALUES ( "
                                        + "@BatchViewID" + count + ","
                                        + "@ProgramID" + count + "," 
                                        + "@SynopticID" + count + ","
                                        + "@TrendID" + count + ","
                                        + "@AlarmID" + count
                                        + ") ";

                            myCommand.CommandText = str;

                            AddValueParameter(myCommand, "@BatchViewID" + count, oBatchView.BatchViewID);
                            AddValueParameter(myCommand, "@ProgramID" + count, oBatchView.ProgramID);
                            AddValueParameter(myCommand, "@SynopticID" + count, oBatchView.SynopticID);
                            AddValueParameter(myCommand, "@TrendID" + count, oBatchView.TrendID);
                            AddValueParameter(myCommand, "@AlarmID" + count, oBatchView.AlarmID);

                            intRows = intRows + myCommand.ExecuteNonQuery();
                            myCommand.Parameters.Clear();
                            count = 0;
                        }
                        break;

                    default:
                        {
                            // Reached for any table name not listed above, compared exactly. The
                            // connection is already open, so it is closed here before returning
                            // TableNotFound. Nothing has been written at this point.
                            oSqlInformation.SqlError = SqlInformation.SqlExceptionType.TableNotFound;
                            myConnection.Close();
                            return oSqlInformation;
                        }
                }
                // Reached only after every element of the list has been inserted.
                myConnection.Close();
                oSqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                // NumberofRowsEffected is the sum of the per-row counts, for example 2 for a list
                // of two elements whose inserts each affected one row.
                oSqlInformation.NumberofRowsEffected = intRows;
                return oSqlInformation;
            }
            catch (SqlException Ex)
            {
                // SQL errors land here, including a failed Open, a duplicate key or a violated
                // constraint. The log line records the calling method taken from sTrace, the
                // database, the table and the full exception text.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.AddRecipeToBatchDb " + " Database Name is " + databaseName + ", Table name is " + table + " -  " + Ex.ToString());
                // The SQL Server error number is passed to getExceptiondetails to choose the
                // SqlError category, and the message is copied so the caller can show it.
                oSqlInformation.SqlError = getExceptiondetails(Ex.Number);
                oSqlInformation.ExceptionMessage = Ex.Message;
                // The State check avoids closing a connection that never opened, as when Open
                // itself threw.
                if (myConnection.State == ConnectionState.Open)
                    myConnection.Close();
                return oSqlInformation;
            }

            catch (Exception Ex)
            {
                // Any other exception, such as an element that is not of the table's class or a
                // null list, is logged the same way and reported as Others.
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " " + sTrace.GetFrame(1).GetMethod() + " Databasesetup.AddRecipeToBatchDb " + " Database Name is " + databaseName + ", Table name is " + table + " -  " + Ex.ToString());
                oSqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                oSqlInformation.ExceptionMessage = Ex.Message;
                if (myConnection.State == ConnectionState.Open)
                    myConnection.Close();
                return oSqlInformation;
            }
            finally
            {
                // The finally block runs after every return above, the successful one included,
                // and closes the connection only if an earlier branch left it open.
                if (myConnection.State == ConnectionState.Open)
                    myConnection.Close();
            }
        }

        /// <summary>
        /// Binds name to value, replacing a null value with an empty string so that SqlClient
        /// always has a value to send. The parameter type is inferred from the value, so a null
        /// ends up as a string parameter. Used for every column whose null need not be stored as
        /// NULL.
        /// </summary>
        private static void AddValueParameter(SqlCommand command, string name, object value)
        {
            command.Parameters.Add(new SqlParameter(name, value ?? string.Empty));
        }
    }
}
