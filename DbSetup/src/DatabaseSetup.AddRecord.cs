/*
 * Inserts one row into a named table of a named SQL Server database, built from a record object
 * whose class matches the table name. AddDb chooses a branch from the table string, casts obj to
 * that class and builds an INSERT ... VALUES statement with no column list, so the values must
 * follow the table's column order exactly. Text fields pass through SqlText, which doubles quotes
 * and formats dates, while fields that may be null go in as command parameters, with DBNull
 * standing in for null. For nine of the table names the statement gains a RecipeID value when the
 * target is the recipe database. Errors raised while building or running the command are caught
 * and reported through the returned SqlInformation as an error kind and message.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Reflection;

using System.Threading;
using Microsoft.SqlServer.Management.Smo;

namespace DbSetup
{
    public partial class DatabaseSetup
    {
        /// <summary>
        /// Returns an SqlInformation holding either the affected row count with Success, or an
        /// error kind and message. obj must be an instance of the class that matches table, for
        /// example a Trend when table is "Trend". table is also written verbatim into the SQL text
        /// as the target table, so it must match the database's own table name. databaseName is
        /// compared with recipeDatabase using the C# string ==, which is ordinal and
        /// case-sensitive, so a name that differs only in letter case takes the non-recipe branch.
        /// </summary>
        public SqlInformation AddDb(object obj, string databaseName, string table)
        {
            // Created before the try so that each catch block can fill in and return this same
            // object.
            SqlInformation sqlInformation = new SqlInformation();
            // The connection string is assembled as dataSource, then ";database=" plus
            // databaseName, then connectionOptions; with databaseName "Plant" the middle part
            // reads ";database=Plant; ". This line sits before the try, so a connection string
            // that the SqlConnection constructor rejects throws out of AddDb rather than being
            // reported in the result.
            SqlConnection cn = new SqlConnection(dataSource + ";database=" + databaseName + "; " + connectionOptions);
            try
            {
                string query;

                System.Data.SqlClient.SqlCommand cmd;
                // The command is bound to cn here, but the connection is not opened until after
                // the switch, so building the statement needs no round trip to the server.
                cmd = new System.Data.SqlClient.SqlCommand();
                cmd.Connection = cn;
                // CommandTimeout is in seconds: 1000 gives ExecuteNonQuery about 16.7 minutes
                // before it gives up, and that timeout surfaces as an SqlException handled by the
                // first catch.
                cmd.CommandTimeout = 1000;
                // The match on table is exact and case-sensitive. Each case casts obj, sets
                // CommandText and adds any parameters; every parameter index used below assumes
                // the collection started empty, which holds because cmd is created fresh on each
                // call.
                switch (table)
                {
                    #region Loops
                    case "Loops":
                        // The as-cast yields null when obj is not a Loops; the first property read
                        // in the statement then throws NullReferenceException, which the general
                        // catch reports as Others.
                        Loops loop = obj as Loops;

                        if (databaseName == recipeDatabase)
                        {
                            // 27 values in table column order. In the recipe table RecipeID sits
                            // after LoopShutdown and before OPCServerTagProp rather than at the
                            // end, so it is placed there. InitialSetpoint and EquipmentID are
                            // parameters so that a null can reach the column as SQL NULL; every
                            // other field is quoted text that the server converts to the column
                            // type.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(loop.UserName) + "','" + SqlText(loop.LoopName) + "','" + SqlText(loop.AliasName) + "'," +
                                "  @loop , @EquipmentID" +
                                " ," + "'" + SqlText(loop.OPCServerTagSP) + "','" + SqlText(loop.OPCServerTagPV) + "','" + SqlText(loop.OPCServerTagOUT) + "','" + SqlText(loop.OPCServerTagMODE) + "','" + SqlText(loop.OPCServerTagUNITS) + "','" +
                                 SqlText(loop.InActive) + "','" + SqlText(loop.LoopShutdownable) + "','" + SqlText(loop.LoopShutdown) + "','" +
                                 SqlText(loop.RecipeID) + "','" + SqlText(loop.OPCServerTagProp) + "','" + SqlText(loop.OPCServerTagIntegral) + "','" + SqlText(loop.OpcServerTagDerivative) + "','" +
                                SqlText(loop.OPCServerTagDeadBand) + "','" + SqlText(loop.OPCServerTagControlMode) + "','" + SqlText(loop.OPCServerTagTotalizer) + "','" +
                                SqlText(loop.OPCServerTagSPL) + "','" + SqlText(loop.OPCServerTagSPH) + "','"
                                + SqlText(loop.Unused1) + "','" + SqlText(loop.Unused2) + "','" + SqlText(loop.Unused3) + "','" + SqlText(loop.Unused4) + "','" + SqlText(loop.Unused5) + "') ";
                            cmd.CommandText = query;
                            // A SqlParameter whose Value is null counts as not supplied and the
                            // server rejects the statement, so a null InitialSetpoint is replaced
                            // by DBNull.Value. Index 0 is @loop because it is the first parameter
                            // added.
                            cmd.Parameters.Add(new SqlParameter("@loop", loop.InitialSetpoint));
                            if (loop.InitialSetpoint == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            // Index 1 is @EquipmentID, the second parameter added; changing the
                            // add order would make these index-based null checks touch the wrong
                            // parameter.
                            cmd.Parameters.Add(new SqlParameter("@EquipmentID", loop.EquipmentID));
                            if (loop.EquipmentID == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                        }
                        else
                        {
                            // The same statement as the recipe branch minus RecipeID, giving 26
                            // values; the parameter handling that follows repeats the recipe
                            // branch index for index.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(loop.UserName) + "','" + SqlText(loop.LoopName) + "','" + SqlText(loop.AliasName) + "'," +
                                "  @loop , @EquipmentID" +
                                " ," + "'" + SqlText(loop.OPCServerTagSP) + "','" + SqlText(loop.OPCServerTagPV) + "','" + SqlText(loop.OPCServerTagOUT) + "','" + SqlText(loop.OPCServerTagMODE) + "','" + SqlText(loop.OPCServerTagUNITS) + "','" +
                                SqlText(loop.InActive) + "','" + SqlText(loop.LoopShutdownable) + "','" + SqlText(loop.LoopShutdown) + "','" +
                                SqlText(loop.OPCServerTagProp) + "','" + SqlText(loop.OPCServerTagIntegral) + "','" + SqlText(loop.OpcServerTagDerivative) + "','" +
                                SqlText(loop.OPCServerTagDeadBand) + "','" + SqlText(loop.OPCServerTagControlMode) + "','" + SqlText(loop.OPCServerTagTotalizer) + "','" +
                                SqlText(loop.OPCServerTagSPL) + "','" + SqlText(loop.OPCServerTagSPH) + "','"
                                + SqlText(loop.Unused1) + "','" + SqlText(loop.Unused2) + "','" + SqlText(loop.Unused3) + "','" + SqlText(loop.Unused4) + "','" + SqlText(loop.Unused5) + "') ";
                            cmd.CommandText = query;
                            cmd.Parameters.Add(new SqlParameter("@loop", loop.InitialSetpoint));
                            if (loop.InitialSetpoint == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@EquipmentID", loop.EquipmentID));
                            if (loop.EquipmentID == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                        }
                        break;
                    #endregion
                    #region Email
                    case "Email":
                        // Like every case below, a mismatched obj leaves this null and the first
                        // property read throws, ending in the general catch.
                        Email emailobj = obj as Email;
                        query = null;
                        if (databaseName == recipeDatabase)
                        {
                            // Nine values: the five mail settings, @PortNumber, Col1, Col2 and
                            // RecipeID last. Only PortNumber can be stored as NULL; a null text
                            // field such as Password becomes an empty quoted string through
                            // SqlText.
                            query = "INSERT INTO " + table + " Values ( '" + SqlText(emailobj.EmailTo) + "','" + SqlText(emailobj.SMTPServer) + "','" + SqlText(emailobj.UserName) + "','" +
                               SqlText(emailobj.Password) + "','" + SqlText(emailobj.EmailFrom) + "' , @PortNumber" + " , '" + SqlText(emailobj.Col1) + "','" + SqlText(emailobj.Col2) + "','" + SqlText(emailobj.RecipeID) + "') ";
                            cmd.CommandText = query;
                            // @PortNumber is the only parameter in this case, so index 0 is always
                            // it.
                            cmd.Parameters.Add(new SqlParameter("@PortNumber", emailobj.PortNumber));
                            if (emailobj.PortNumber == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                        }
                        else
                        {
                            // Eight values, the recipe shape without its trailing RecipeID.
                            query = "INSERT INTO " + table + " Values ( '" + SqlText(emailobj.EmailTo) + "','" + SqlText(emailobj.SMTPServer) + "','" + SqlText(emailobj.UserName) + "','" +
                                SqlText(emailobj.Password) + "','" + SqlText(emailobj.EmailFrom) + "' , @PortNumber" + " , '" + SqlText(emailobj.Col1) + "','" + SqlText(emailobj.Col2) + "') ";
                            cmd.CommandText = query;
                            cmd.Parameters.Add(new SqlParameter("@PortNumber", emailobj.PortNumber));
                            if (emailobj.PortNumber == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                        }
                        break;
                    #endregion
                    #region Equipment
                    case "Equipment":
                        Equipment equipment = obj as Equipment;
                        if (databaseName == recipeDatabase)
                        {

                            // Thirteen values with @ConnectionID fourth and RecipeID last. Lock
                            // and Locked are distinct fields and both are written, in that order,
                            // around SoftVer and DeviceLockable.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(equipment.EquipmentName) + "' , '" + SqlText(equipment.UserName) + "' , '" +
                            SqlText(equipment.Description) + "' , @ConnectionID "
                            + " , '" + SqlText(equipment.OPCServerName) + "' , '" + SqlText(equipment.CtrlVer) + "' , '" + SqlText(equipment.Name) + "' , '" + SqlText(equipment.Type) + "' , '" + SqlText(equipment.Lock) + "' , '" + SqlText(equipment.SoftVer) + "' , '" + SqlText(equipment.DeviceLockable) + "' , '" + SqlText(equipment.Locked) + "' , '" + SqlText(equipment.RecipeID) + "') ";

                            cmd.CommandText = query;
                            // ConnectionID is the only nullable value here; as the single
                            // parameter it sits at index 0.
                            cmd.Parameters.Add(new SqlParameter("@ConnectionID", equipment.ConnectionID));
                            if (equipment.ConnectionID == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                        }
                        else
                        {
                            // Twelve values, the recipe shape without RecipeID.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(equipment.EquipmentName) + "' , '" + SqlText(equipment.UserName) + "' , '" +
                            SqlText(equipment.Description) + "', @ConnectionID "
                            + " , '" + SqlText(equipment.OPCServerName) + "' , '" + SqlText(equipment.CtrlVer) + "' , '" + SqlText(equipment.Name) + "' , '" + SqlText(equipment.Type) + "' , '" + SqlText(equipment.Lock) + "' , '" + SqlText(equipment.SoftVer) + "' , '" + SqlText(equipment.DeviceLockable) + "' , '" + SqlText(equipment.Locked) + "') ";

                            cmd.CommandText = query;
                            cmd.Parameters.Add(new SqlParameter("@ConnectionID", equipment.ConnectionID));
                            if (equipment.ConnectionID == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                        }
                        break;
                    #endregion
                    #region Trends
                    case "Trend":
                        Trend trend = obj as Trend;
                        if (databaseName == recipeDatabase)
                        {
                            // Twelve values, RecipeID last. StartTime and EndTime go through
                            // SqlText, so a DateTime is sent as sortable text that the server
                            // parses into the column; the two display limits are parameters so
                            // they can be NULL.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(trend.TrendID) + "' , '" + SqlText(trend.TrendPOS) + "' , '" + SqlText(trend.TrendViewName) +
                                "' , '" + SqlText(trend.LoopID) + "' , '" + SqlText(trend.Param) + "' , '" + SqlText(trend.Format) + "' , @DisplayHigh " +
                                ",@DisplayLow " + ",'" + SqlText(trend.StartTime) + "' , '" + SqlText(trend.EndTime) + "' , '" + SqlText(trend.Color) + "' , '" + SqlText(trend.RecipeID) + "') ";

                            cmd.CommandText = query;
                            // @DisplayHigh is added first and @DisplayLow second, which is what
                            // the indexes 0 and 1 in the null checks rely on.
                            cmd.Parameters.Add(new SqlParameter("@DisplayHigh", trend.DisplayHigh));
                            if (trend.DisplayHigh == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@DisplayLow", trend.DisplayLow));
                            if (trend.DisplayLow == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                        }
                        else
                        {
                            // Eleven values, the recipe shape without RecipeID.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(trend.TrendID) + "' , '" + SqlText(trend.TrendPOS) + "' , '" + SqlText(trend.TrendViewName) +
                                "' , '" + SqlText(trend.LoopID) + "' , '" + SqlText(trend.Param) + "' , '" + SqlText(trend.Format) + "' , @DisplayHigh " +
                                ",@DisplayLow " + ",'" + SqlText(trend.StartTime) + "' , '" + SqlText(trend.EndTime) + "' , '" + SqlText(trend.Color) + "') ";
                            cmd.CommandText = query;
                            cmd.Parameters.Add(new SqlParameter("@DisplayHigh", trend.DisplayHigh));
                            if (trend.DisplayHigh == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@DisplayLow", trend.DisplayLow));
                            if (trend.DisplayLow == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                        }
                        break;
                    #endregion
                    #region Alarm
                    case "Alarm":
                        Alarm alarm = obj as Alarm;
                        if (databaseName == recipeDatabase)
                        {
                            // Thirteen values. The four limits appear in the SQL as LoLo, Lo,
                            // HiHi, Hi, and the parameters below are added in the same sequence;
                            // RecipeID is last.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(alarm.LoopID) + "' , '" + SqlText(alarm.Type) +
                                "' , @LoLoLim , @LoLim ,@HiHiLim , @HiLim , '" + SqlText(alarm.LoShutDownList) +
                                "' , '" + SqlText(alarm.HiShutDownList) + "' , '" + SqlText(alarm.Priority) + "' , '"
                                + SqlText(alarm.Enable) + "' , '" + SqlText(alarm.Audible) + "' , '" + SqlText(alarm.UserName) + "','" + SqlText(alarm.RecipeID) + "') ";
                            cmd.CommandText = query;

                            // These are added in the order LoLo, Lo, HiHi, Hi, and the null checks
                            // below use that order: index 2 is HiHiLim and index 3 is HiLim.
                            cmd.Parameters.Add(new SqlParameter("@LoLoLim", alarm.LoLoLim));
                            cmd.Parameters.Add(new SqlParameter("@LoLim", alarm.LoLim));
                            cmd.Parameters.Add(new SqlParameter("@HiHiLim", alarm.HiHiLim));
                            cmd.Parameters.Add(new SqlParameter("@HiLim", alarm.HiLim));
                            // All four parameters are added before any null check, unlike the
                            // other cases; this still works because each check uses a fixed index
                            // rather than the last one added.
                            if (alarm.LoLoLim == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            if (alarm.LoLim == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                            if (alarm.HiHiLim == null)
                                cmd.Parameters[2].Value = DBNull.Value;
                            if (alarm.HiLim == null)
                                cmd.Parameters[3].Value = DBNull.Value;
                        }
                        else
                        {
                            // Twelve values, the recipe shape without RecipeID.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(alarm.LoopID) + "' , '" + SqlText(alarm.Type) +
                                "' , @LoLoLim , @LoLim ,@HiHiLim , @HiLim , '" + SqlText(alarm.LoShutDownList) +
                                "' , '" + SqlText(alarm.HiShutDownList) + "' , '" + SqlText(alarm.Priority) + "' , '"
                                + SqlText(alarm.Enable) + "' , '" + SqlText(alarm.Audible) + "' , '" + SqlText(alarm.UserName) + "') ";
                            cmd.CommandText = query;

                            // The non-recipe branch keeps the same add order, so the indexes 0 to
                            // 3 in its checks line up exactly as in the recipe branch.
                            cmd.Parameters.Add(new SqlParameter("@LoLoLim", alarm.LoLoLim));
                            cmd.Parameters.Add(new SqlParameter("@LoLim", alarm.LoLim));
                            cmd.Parameters.Add(new SqlParameter("@HiHiLim", alarm.HiHiLim));
                            cmd.Parameters.Add(new SqlParameter("@HiLim", alarm.HiLim));
                            if (alarm.LoLoLim == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            if (alarm.LoLim == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                            if (alarm.HiHiLim == null)
                                cmd.Parameters[2].Value = DBNull.Value;
                            if (alarm.HiLim == null)
                                cmd.Parameters[3].Value = DBNull.Value;
                        }
                        break;
                    #endregion
                    #region Synoptic
                    case "Synoptic":
                        Synoptic synoptic = obj as Synoptic;
                        if (databaseName == recipeDatabase)
                        {
                            // Fifteen values: the IDs and element, @loopID fourth, the quoted
                            // parameter, format and coordinates, the two display limits as
                            // parameters, then Color, UserName and RecipeID.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(synoptic.SynopticID) +
                                "' , '" + SqlText(synoptic.SynopticViewName) + "' , '" + SqlText(synoptic.Element) + "' , @loopID , '" +
                                SqlText(synoptic.Param) + "' , '" + SqlText(synoptic.Format) + "' , '" + SqlText(synoptic.X1) + "' , '" +
                                SqlText(synoptic.Y1) + "' , '" + SqlText(synoptic.X2) + "' , '" + SqlText(synoptic.Y2) + "' , @DisplayHigh " +
                                ",@DisplayLow " + ",'" + SqlText(synoptic.Color) + "' , '" + SqlText(synoptic.UserName) + "','" + SqlText(synoptic.RecipeID) + "') ";
                            cmd.CommandText = query;
                            // Parameters are added LoopID, DisplayHigh, DisplayLow, matching the
                            // indexes 0, 1 and 2 checked after each add.
                            cmd.Parameters.Add(new SqlParameter("@loopID", synoptic.LoopID));
                            if (synoptic.LoopID == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@DisplayHigh", synoptic.DisplayHigh));
                            if (synoptic.DisplayHigh == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@DisplayLow", synoptic.DisplayLow));
                            if (synoptic.DisplayLow == null)
                                cmd.Parameters[2].Value = DBNull.Value;
                        }
                        else
                        {
                            // Fourteen values, the recipe shape without RecipeID.
                            query = "INSERT INTO " + table + " VALUES ('" + SqlText(synoptic.SynopticID) +
                                "' , '" + SqlText(synoptic.SynopticViewName) + "' , '" + SqlText(synoptic.Element) + "' , @loopID , '" +
                                SqlText(synoptic.Param) + "' , '" + SqlText(synoptic.Format) + "' , '" + SqlText(synoptic.X1) + "' , '" +
                                SqlText(synoptic.Y1) + "' , '" + SqlText(synoptic.X2) + "' , '" + SqlText(synoptic.Y2) + "' , @DisplayHigh " +
                                ",@DisplayLow " + ",'" + SqlText(synoptic.Color) + "' , '" + SqlText(synoptic.UserName) + "') ";
                            cmd.CommandText = query;
                            cmd.Parameters.Add(new SqlParameter("@loopID", synoptic.LoopID));
                            if (synoptic.LoopID == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@DisplayHigh", synoptic.DisplayHigh));
                            if (synoptic.DisplayHigh == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@DisplayLow", synoptic.DisplayLow));
                            if (synoptic.DisplayLow == null)
                                cmd.Parameters[2].Value = DBNull.Value;
                        }
                        break;
                    #endregion
                    #region Program
                    case "Program":
                        Program program = obj as Program;
                        if (databaseName == recipeDatabase)
                        {
                            // Twenty-one values. LoopID1, LoopID2, Input1 to Input4 and Value are
                            // parameters, the rest quoted text with RecipeID last. Quotes inside
                            // ProgramText, Comments or ErrorText are doubled by SqlText, so script
                            // text containing apostrophes keeps them.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(program.ProgramID) +
                              "' , '" + SqlText(program.ProgramViewName) + "' , '" + SqlText(program.Element) + "' ,@LoopID1,@LoopID2, '" +
                              SqlText(program.Param1) + "' , '" + SqlText(program.Param2) + "' , '" + SqlText(program.X1) + "' , '" +
                              SqlText(program.Y1) + "' , '" + SqlText(program.X2) + "' , '" + SqlText(program.Y2) + "' ,@Input1,@Input2,@Input3,@Input4, '" + SqlText(program.Active)
                              + "' ,@Value, '" + SqlText(program.ProgramText) + "' , '" + SqlText(program.Comments) + "' , '" + SqlText(program.ErrorText) +
                              "' , '" + SqlText(program.RecipeID) + "') ";

                            cmd.CommandText = query;
                            // Seven parameters are added in the order they appear in the SQL, so
                            // @LoopID1 is index 0 and @Value is index 6; each null check
                            // immediately follows its own add.
                            cmd.Parameters.Add(new SqlParameter("@LoopID1", program.LoopID1));
                            if (program.LoopID1 == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@LoopID2", program.LoopID2));
                            if (program.LoopID2 == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input1", program.Input1));
                            if (program.Input1 == null)
                                cmd.Parameters[2].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input2", program.Input2));
                            if (program.Input2 == null)
                                cmd.Parameters[3].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input3", program.Input3));
                            if (program.Input3 == null)
                                cmd.Parameters[4].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input4", program.Input4));
                            if (program.Input4 == null)
                                cmd.Parameters[5].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Value", program.Value));
                            if (program.Value == null)
                                cmd.Parameters[6].Value = DBNull.Value;
                        }
                        else
                        {
                            // Twenty values, the recipe shape without RecipeID, with the same
                            // seven parameters at the same indexes.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(program.ProgramID) +
                               "' , '" + SqlText(program.ProgramViewName) + "' , '" + SqlText(program.Element) + "' ,@LoopID1,@LoopID2, '" +
                               SqlText(program.Param1) + "' , '" + SqlText(program.Param2) + "' , '" + SqlText(program.X1) + "' , '" +
                               SqlText(program.Y1) + "' , '" + SqlText(program.X2) + "' , '" + SqlText(program.Y2) + "' ,@Input1,@Input2,@Input3,@Input4, '" + SqlText(program.Active)
                               + "' ,@Value, '" + SqlText(program.ProgramText) + "' , '" + SqlText(program.Comments) + "' , '" + SqlText(program.ErrorText) + "') ";
                            cmd.CommandText = query;
                            cmd.Parameters.Add(new SqlParameter("@LoopID1", program.LoopID1));
                            if (program.LoopID1 == null)
                                cmd.Parameters[0].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@LoopID2", program.LoopID2));
                            if (program.LoopID2 == null)
                                cmd.Parameters[1].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input1", program.Input1));
                            if (program.Input1 == null)
                                cmd.Parameters[2].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input2", program.Input2));
                            if (program.Input2 == null)
                                cmd.Parameters[3].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input3", program.Input3));
                            if (program.Input3 == null)
                                cmd.Parameters[4].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Input4", program.Input4));
                            if (program.Input4 == null)
                                cmd.Parameters[5].Value = DBNull.Value;
                            cmd.Parameters.Add(new SqlParameter("@Value", program.Value));
                            if (program.Value == null)
                                cmd.Parameters[6].Value = DBNull.Value;
                        }
                        break;
                    #endregion 
                    #region Security
                    case "Security":
                        Security security = obj as Security;
                        if (databaseName == recipeDatabase)
                        {
                            // Three values: UserName, AccessLevel and RecipeID.
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(security.UserName) + "' , '" +
                                SqlText(security.AccessLevel) + "' , '" + SqlText(security.RecipeID) + "') ";
                        }
                        else
                        {
                            query = "INSERT INTO " + table + " VALUES ( '" + SqlText(security.UserName) + "' , '" +
                                SqlText(security.AccessLevel) + "') ";
                        }
                        // Neither Security shape uses parameters, so one assignment after the if
                        // serves both branches.
                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region Folder
                    case "Folder":
                        Folder folder = obj as Folder;
                        // Folder has a single shape whichever database is targeted: four quoted
                        // values, so a null ParentFolderID is stored as an empty string, not NULL.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(folder.Name) + "' , '" + SqlText(folder.Description) + "' , '" +
                            SqlText(folder.ParentFolderID) + "' , '" + SqlText(folder.IsBatch) + "') ";

                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region BC Version
                    case "BCVersion":
                        BCVersion bcVersion = obj as BCVersion;
                        // Two quoted values; TimeRemaining is sent as text and converted by the
                        // server to the column type.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(bcVersion.BCVersionName) + "' , '" + SqlText(bcVersion.TimeRemaining) + "') ";
                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region Recipe
                    case "Recipe":
                        Recipe recipe = obj as Recipe;
                        // Six quoted values. DateTime passes through SqlText, so a DateTime value
                        // is written in its sortable form with no fractional seconds.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(recipe.RecipeName) + "' , '" + SqlText(recipe.Description) + "' , '" +
                          SqlText(recipe.UsedInBatch) + "' , '" + SqlText(recipe.Owner) + "' , '" + SqlText(recipe.DateTime) + "' , '" + SqlText(recipe.FolderID) + "') ";

                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region Batch
                    case "Batch":
                        Batch batch = obj as Batch;

                        // Eight values with @DataLogInterval fourth, after RecipeID; Batch has no
                        // recipe-database variant, so RecipeID here is an ordinary column.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(batch.BatchName) + "' , '" + SqlText(batch.Description) +
                            "' , '" + SqlText(batch.RecipeID) + "', @DataLogInterval ,'" + SqlText(batch.Owner) + "' , '" + SqlText(batch.DateTime) + "' , '"
                            + SqlText(batch.DisplayDecimalHours) + "' , '" + SqlText(batch.FolderID) + "') ";

                        cmd.CommandText = query;
                        // DataLogInterval is the only parameter, so a null is replaced at index 0.
                        cmd.Parameters.Add(new SqlParameter("@DataLogInterval", batch.DataLogInterval));
                        if (batch.DataLogInterval == null)
                            cmd.Parameters[0].Value = DBNull.Value;
                        break;
                    #endregion
                    #region RunningBatches
                    case "RunningBatches":
                        RunningBatches running = obj as RunningBatches;
                        // Three quoted values; Running is converted to text, so a bool becomes
                        // True or False, which SQL Server accepts for a bit column.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(running.BatchID) + "' , '" + SqlText(running.BatchName) + "' , '" +
                            SqlText(running.Running) + "') ";

                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region BatchView
                    case "BatchView":
                        BatchView batchView = obj as BatchView;
                        if (databaseName == recipeDatabase)
                        {
                            // Four IDs and RecipeID, all quoted, so any null ID becomes an empty
                            // string.
                            query = "INSERT INTO " + table + " VALUES ('" + SqlText(batchView.ProgramID) + "' , '" + SqlText(batchView.SynopticID) + "' , '" +
                           SqlText(batchView.TrendID) + "' , '" + SqlText(batchView.AlarmID) + "' , '" + SqlText(batchView.RecipeID) + "')";
                        }
                        else
                        {
                            query = "INSERT INTO " + table + " VALUES ('" + SqlText(batchView.ProgramID) + "' , '" + SqlText(batchView.SynopticID) + "' , '" +
                               SqlText(batchView.TrendID) + "' , '" + SqlText(batchView.AlarmID) + "')";

                        }
                        // BatchView uses no parameters, so one assignment after the if serves both
                        // shapes.
                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region EventLog
                    case "EventLog":
                        EventLog eventLog = obj as EventLog;

                        // Five values; Value alone is a parameter so it can be NULL, while
                        // TimeStamp goes through SqlText as sortable text.
                        query = "INSERT INTO " + table + " VALUES ('" + SqlText(eventLog.TimeStamp) + "' , '" + SqlText(eventLog.Description) +
                            "' , @Value , '" + SqlText(eventLog.UserName) + "' , '" + SqlText(eventLog.Comments) + "')";

                        cmd.CommandText = query;
                        // The single parameter sits at index 0.
                        cmd.Parameters.Add(new SqlParameter("@Value", eventLog.Value));
                        if (eventLog.Value == null)
                            cmd.Parameters[0].Value = DBNull.Value;
                        break;
                    #endregion
                    #region User Defined Events
                    case "UserDefinedEventLog":
                        UserDefinedEventLog userDefinedEvent = obj as UserDefinedEventLog;

                        // Three quoted values, with the same shape for every database.
                        query = "INSERT INTO " + table + " VALUES ('" + SqlText(userDefinedEvent.TimeStamp) + "' , '"
                            + SqlText(userDefinedEvent.UserName) + "' , '" + SqlText(userDefinedEvent.Comments) + "')";
                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region Data Log
                    case "DataLog":
                        DataLog dataLog = obj as DataLog;

                        // Twenty values: LoopID, Datetime, Mode and Units are quoted text, the
                        // other sixteen are parameters. The parameters are added below in the
                        // order they appear here, so @SP is index 0 and @Unused5 is index 15.
                        query = "INSERT INTO " + table + " VALUES ('" + SqlText(dataLog.LoopID) + "' , '" + SqlText(dataLog.Datetime) + "' , @SP , @PV , @Output , '"
                            + SqlText(dataLog.Mode) + "' , '" + SqlText(dataLog.Units) + "' , @Proportional , @Integral , @Derivative , @DeadBand , @ControlMode , @Totalizer , @SPL , @SPH , @Unused1 , @Unused2 , @Unused3 , @Unused4 , @Unused5)";

                        cmd.CommandText = query;
                        cmd.Parameters.Add(new SqlParameter("@SP", dataLog.SP));
                        if (dataLog.SP == null)
                            cmd.Parameters[0].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@PV", dataLog.PV));
                        if (dataLog.PV == null)
                            cmd.Parameters[1].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Output", dataLog.Output));
                        if (dataLog.Output == null)
                            cmd.Parameters[2].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Proportional", dataLog.Proportional));
                        if (dataLog.Proportional == null)
                            cmd.Parameters[3].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Integral", dataLog.Integral));
                        if (dataLog.Integral == null)
                            cmd.Parameters[4].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Derivative", dataLog.Derivative));
                        if (dataLog.Derivative == null)
                            cmd.Parameters[5].Value = DBNull.Value;
                        // The property is Deadband while the parameter is @DeadBand; only the
                        // parameter name has to match the SQL text.
                        cmd.Parameters.Add(new SqlParameter("@DeadBand", dataLog.Deadband));
                        if (dataLog.Deadband == null)
                            cmd.Parameters[6].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@ControlMode", dataLog.ControlMode));
                        if (dataLog.ControlMode == null)
                            cmd.Parameters[7].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Totalizer", dataLog.Totalizer));
                        if (dataLog.Totalizer == null)
                            cmd.Parameters[8].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@SPL", dataLog.SPL));
                        if (dataLog.SPL == null)
                            cmd.Parameters[9].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@SPH", dataLog.SPH));
                        if (dataLog.SPH == null)
                            cmd.Parameters[10].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Unused1", dataLog.Unused1));
                        if (dataLog.Unused1 == null)
                            cmd.Parameters[11].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Unused2", dataLog.Unused2));
                        if (dataLog.Unused2 == null)
                            cmd.Parameters[12].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Unused3", dataLog.Unused3));
                        if (dataLog.Unused3 == null)
                            cmd.Parameters[13].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@Unused4", dataLog.Unused4));
                        if (dataLog.Unused4 == null)
                            cmd.Parameters[14].Value = DBNull.Value;
                        // The last of the sixteen DataLog parameters; with the collection empty at
                        // the start, its index is 15.
                        cmd.Parameters.Add(new SqlParameter("@Unused5", dataLog.Unused5));
                        if (dataLog.Unused5 == null)
                            cmd.Parameters[15].Value = DBNull.Value;
                        break;
                    #endregion
                    #region Alarm Log
                    case "AlarmLog":
                        AlarmLog alarmLog = obj as AlarmLog;

                        // Seven quoted values. Value is quoted text here, unlike in EventLog, so a
                        // null Value is stored as an empty string and converted by the server
                        // rather than sent as NULL.
                        query = "INSERT INTO " + table + " VALUES ('" + SqlText(alarmLog.AlarmID) + "' , '" + SqlText(alarmLog.LoopID) + "' , '" + SqlText(alarmLog.Type) + "' , '"
                            + SqlText(alarmLog.Activity) + "' , '" + SqlText(alarmLog.Datetime) + "' , '" + SqlText(alarmLog.Value) + "' , '" + SqlText(alarmLog.AcknowledgeBy) + "')";

                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region Eft
                    case "EFT":
                        EFT eft = obj as EFT;

                        // Three values: the two times as parameters and Assumed as quoted text.
                        query = "INSERT INTO " + table + " VALUES (@StartTime , @EndTime , '" + SqlText(eft.Assumed) + "')";
                        cmd.CommandText = query;
                        // The times are typed SqlDbType.DateTime parameters, so the server
                        // receives a datetime value directly instead of text to parse; their
                        // values are assigned without a DBNull substitution.
                        SqlParameter time1 = new SqlParameter("@StartTime", System.Data.SqlDbType.DateTime);
                        time1.Value = eft.StartTime;
                        cmd.Parameters.Add(time1);
                        SqlParameter time2 = new SqlParameter("@EndTime", System.Data.SqlDbType.DateTime);
                        time2.Value = eft.EndTime;
                        cmd.Parameters.Add(time2);
                        break;
                    #endregion
                    #region SecurityVariables
                    case "SecurityVariables":
                        SecurityVariables securityVariables = obj as SecurityVariables;

                        // Two quoted values: LogOffTime and SecurityEnabled.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(securityVariables.LogOffTime) + "' , '" + SqlText(securityVariables.SecurityEnabled) + "')";

                        cmd.CommandText = query;
                        break;
                    #endregion
                    #region StaticVariables
                    case "StaticVariables":
                        StaticVariables staticVariables = obj as StaticVariables;

                        // Seventeen values: ElementID quoted, then sixteen parameters; @staticN is
                        // added at index N minus 1, so @static10 sits at index 9.
                        query = "INSERT INTO " + table + " VALUES ( '" + SqlText(staticVariables.ElementID) +
                            "',@static1,@static2,@static3,@static4,@static5,@static6,@static7,@static8,@static9,@static10,@static11,@static12,@static13,@static14,@static15,@static16 )";

                        cmd.CommandText = query;
                        // Each add is followed by its own null check against the index just used;
                        // inserting a new parameter in the middle would shift every later index.
                        cmd.Parameters.Add(new SqlParameter("@static1", staticVariables.Static1));
                        if (staticVariables.Static1 == null)
                            cmd.Parameters[0].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static2", staticVariables.Static2));
                        if (staticVariables.Static2 == null)
                            cmd.Parameters[1].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static3", staticVariables.Static3));
                        if (staticVariables.Static3 == null)
                            cmd.Parameters[2].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static4", staticVariables.Static4));
                        if (staticVariables.Static4 == null)
                            cmd.Parameters[3].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static5", staticVariables.Static5));
                        if (staticVariables.Static5 == null)
                            cmd.Parameters[4].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static6", staticVariables.Static6));
                        if (staticVariables.Static6 == null)
                            cmd.Parameters[5].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static7", staticVariables.Static7));
                        if (staticVariables.Static7 == null)
                            cmd.Parameters[6].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static8", staticVariables.Static8));
                        if (staticVariables.Static8 == null)
                            cmd.Parameters[7].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static9", staticVariables.Static9));
                        if (staticVariables.Static9 == null)
                            cmd.Parameters[8].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static10", staticVariables.Static10));
                        if (staticVariables.Static10 == null)
                            cmd.Parameters[9].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static11", staticVariables.Static11));
                        if (staticVariables.Static11 == null)
                            cmd.Parameters[10].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static12", staticVariables.Static12));
                        if (staticVariables.Static12 == null)
                            cmd.Parameters[11].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static13", staticVariables.Static13));
                        if (staticVariables.Static13 == null)
                            cmd.Parameters[12].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static14", staticVariables.Static14));
                        if (staticVariables.Static14 == null)
                            cmd.Parameters[13].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static15", staticVariables.Static15));
                        if (staticVariables.Static15 == null)
                            cmd.Parameters[14].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@static16", staticVariables.Static16));
                        if (staticVariables.Static16 == null)
                            cmd.Parameters[15].Value = DBNull.Value;
                        break;
                    #endregion
                    #region GlobalVariables
                    // GlobalVariables, like StaticVariables and DataLog, has one shape for every
                    // database.
                    case "GlobalVariables":
                        GlobalVariables globalVariables = obj as GlobalVariables;
                        // Sixteen values, all parameters, so any of them can be NULL; @globalN is
                        // at index N minus 1, and @global16 is at index 15.
                        query = "INSERT INTO " + table + " VALUES ( @global1,@global2,@global3,@global4,@global5,@global6,@global7,@global8,@global9,@global10,@global11,@global12,@global13,@global14,@global15,@global16 )";

                        cmd.CommandText = query;
                        cmd.Parameters.Add(new SqlParameter("@global1", globalVariables.Global1));
                        if (globalVariables.Global1 == null)
                            cmd.Parameters[0].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global2", globalVariables.Global2));
                        if (globalVariables.Global2 == null)
                            cmd.Parameters[1].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global3", globalVariables.Global3));
                        if (globalVariables.Global3 == null)
                            cmd.Parameters[2].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global4", globalVariables.Global4));
                        if (globalVariables.Global4 == null)
                            cmd.Parameters[3].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global5", globalVariables.Global5));
                        if (globalVariables.Global5 == null)
                            cmd.Parameters[4].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global6", globalVariables.Global6));
                        if (globalVariables.Global6 == null)
                            cmd.Parameters[5].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global7", globalVariables.Global7));
                        if (globalVariables.Global7 == null)
                            cmd.Parameters[6].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global8", globalVariables.Global8));
                        if (globalVariables.Global8 == null)
                            cmd.Parameters[7].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global9", globalVariables.Global9));
                        if (globalVariables.Global9 == null)
                            cmd.Parameters[8].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global10", globalVariables.Global10));
                        if (globalVariables.Global10 == null)
                            cmd.Parameters[9].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global11", globalVariables.Global11));
                        if (globalVariables.Global11 == null)
                            cmd.Parameters[10].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global12", globalVariables.Global12));
                        if (globalVariables.Global12 == null)
                            cmd.Parameters[11].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global13", globalVariables.Global13));
                        if (globalVariables.Global13 == null)
                            cmd.Parameters[12].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global14", globalVariables.Global14));
                        if (globalVariables.Global14 == null)
                            cmd.Parameters[13].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global15", globalVariables.Global15));
                        if (globalVariables.Global15 == null)
                            cmd.Parameters[14].Value = DBNull.Value;
                        cmd.Parameters.Add(new SqlParameter("@global16", globalVariables.Global16));
                        if (globalVariables.Global16 == null)
                            cmd.Parameters[15].Value = DBNull.Value;
                        break;
                    #endregion
                    default:
                        sqlInformation.SqlError = SqlInformation.SqlExceptionType.TableNotFound; break;


                }
                // Opened only now, after the statement is fully built, so the connection is held
                // only for the ExecuteNonQuery call.
                cn.Open();

                // ExecuteNonQuery returns the affected row count; for the single-row VALUES insert
                // built above this is normally 1.
                sqlInformation.NumberofRowsEffected = cmd.ExecuteNonQuery();

                // Closing here leaves the finally block's State check false on the success path.
                cn.Close();

                // Success is set only once ExecuteNonQuery has returned without throwing.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Success;
                // The finally block still runs after this return.
                return sqlInformation;

            }
            catch (SqlException sqlException)
            {
                // The log line begins with a space and the method taken from frame 1 of sTrace,
                // then names the database and table. Exception.ToString includes the stack trace,
                // so the full detail goes to the log.
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.ErrorConditions, JalbeLia.JalbeLia.LogTargets.Debug, " " + sTrace.GetFrame(1).GetMethod()
                             + " Databasesetup.AddDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + sqlException.ToString());
                // The server error number is passed to getExceptiondetails to choose the SqlError
                // kind.
                sqlInformation.SqlError = getExceptiondetails(sqlException.Number);
                // Only the message, without the stack trace, goes back to the caller.
                sqlInformation.ExceptionMessage = sqlException.Message;

                // Closing before the return frees the connection even though the finally would
                // also check it.
                if (cn.State == System.Data.ConnectionState.Open)
                    cn.Close();

                return sqlInformation;
            }
            catch (Exception ex)
            {
                // Catches everything that is not an SqlException, such as the
                // NullReferenceException raised when obj does not match table, or a failure inside
                // SqlText.
                eventLogger.LogEvent(JalbeLia.JalbeLia.LogType.ErrorConditions, JalbeLia.JalbeLia.LogTargets.Debug, " " + sTrace.GetFrame(1).GetMethod()
                            + " Databasesetup.AddDb  Database Name is " + databaseName + ", Table name is " + table + " -  " + ex.ToString());
                // Any non-SQL failure maps to the single kind Others; the message below is what
                // tells such cases apart.
                sqlInformation.SqlError = SqlInformation.SqlExceptionType.Others;
                sqlInformation.ExceptionMessage = ex.Message;

                // The connection is only open here if the exception came from ExecuteNonQuery or
                // later, so the State check avoids closing a connection that was never opened.
                if (cn.State == System.Data.ConnectionState.Open)
                    cn.Close();

                return sqlInformation;
            }
            finally
            {
                // Runs on every exit from the try, including the returns in both catch blocks; it
                // closes the connection when a catch block itself throws, for example from
                // LogEvent, before reaching its own Close.
                if (cn.State == System.Data.ConnectionState.Open)
                    cn.Close();
            }
        }

        /// <summary>
        /// Convert.ToString returns an empty string for null, so a null field becomes '' in the SQL
        /// rather than NULL. A nullable DateTime that has a value boxes to a plain DateTime and
        /// also takes the sortable form, which drops fractional seconds. Other values are formatted
        /// with the current culture, so a number's decimal separator follows the machine's regional
        /// settings.
        /// </summary>
        private static string SqlText(object value)
        {
            // Each single quote is doubled so that the value stays inside its surrounding quotes.
            // For example, O'Brien becomes O''Brien and is stored as O'Brien. No other character
            // is altered. A date is written in the ISO 8601 form, which the server reads the
            // same way under any date setting.
            return (value is DateTime ? ((DateTime)value).ToString("s") : Convert.ToString(value)).Replace("'", "''");
        }
    }
}
