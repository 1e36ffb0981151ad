/*
 * Shows a batch's logged loop data in one of two grids and keeps an elapsed-time readout in the
 * status bar. The constructor checks whether the DataLog table has the extended column set. On
 * load, DataLogInitialize reads the EFT table to set the time window and the elapsed-time
 * reference, then DisplayAll fills the full log grid. The PV view instead pivots the same rows
 * into one column per loop. Both grids share BindingSource1 and the navigator, and displayModePV
 * records which view Refresh, the one-minute timer and the Settings dialog reload. Timestamps in
 * either grid pass through DatalogDisplayEFT, so switching timeFrmt changes every shown time to
 * calendar time, decimal hours or H:MM:SS since startTimeEFT.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing.Printing;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using DbSetup;
using Microsoft.VisualBasic;
using System.Linq;

namespace DataLog
{
    using JalbeLia;
    public partial class DataLogFrm : Form
    {
        /// <summary>
        /// Database name passed to every GetDb call and shown in the window title.
        /// </summary>
        string databaseName;
        string databaseType;
        /// <summary>
        /// Logger that every catch block here writes to, so failures are logged instead of being
        /// raised to the caller.
        /// </summary>
        JalbeLia errorLogger;
        DatabaseSetup db;
        public event ParentNotifyEventHandler ParentNotify;
        /// <summary>
        /// Start of the logged data: the first row of the EFT table, and the default start of the
        /// query window.
        /// </summary>
        public DateTime startTimeDatalog;

        /// <summary>
        /// Reference instant for all elapsed-time displays, taken from the last row of the EFT
        /// table.
        /// </summary>
        public DateTime startTimeEFT;

        /// <summary>
        /// True while the PV grid is the current view; Refresh, Settings and Timer1 use it to
        /// reload the matching view.
        /// </summary>
        bool displayModePV;
        /// <summary>
        /// Lower bound of the query window, compared exclusively with DataLog.Datetime.
        /// </summary>
        public DateTime UserStartTime;
        /// <summary>
        /// Upper bound of the query window, also exclusive; the 1/1/1753 value turns the bound off.
        /// </summary>
        public DateTime UserEndTime;
        /// <summary>
        /// When non-null, the PV view builds columns only for the loops in this table instead of
        /// loading all of Loops.
        /// </summary>
        public DataTable SelectedLoopsDatatable;
        public DataTable OriginalLoopsDatatable;

        // localization
        CultureInfo cultur;

        public delegate void ParentNotifyEventHandler(object Sender, ChildFormEventArgs e);

        public enum TimeFormat
        {
            DecimalHRS,
            HHMMSS,
            CalendarTime,
        }

        public bool DisplayDecimalHours { get; set; }
        public bool BatchRunning { get; set; }

        private DataTable dataLogDT = new DataTable();
        private DataTable dtPV = new DataTable();

        /// <summary>
        /// Read on every timestamp cell format, so changing it changes how the grids show times at
        /// the next repaint.
        /// </summary>
        public TimeFormat timeFrmt = TimeFormat.CalendarTime;

        /// <summary>
        /// Set once in the constructor; picks the wider column list and the matching display
        /// positions in DisplayAll.
        /// </summary>
        bool extraColumnsPresent = false;

        protected override CreateParams CreateParams
        {
            get
            {
                var cp = base.CreateParams;
                cp.ClassStyle = 520;
                return cp;
            }
        }

        public DataLogFrm(string database, bool batchRunning, bool displayDecimalHours, string type, JalbeLia errorLog, CultureInfo culture)
        {
            try
            {
                // Set before InitializeComponent so the resource manager loads the form's
                // localized resources for this culture.
                Thread.CurrentThread.CurrentUICulture = culture;
                InitializeComponent();
                databaseName = database;
                databaseType = type;
                errorLogger = errorLog;

                db = new DatabaseSetup(errorLogger);
                BatchRunning = batchRunning;
                DisplayDecimalHours = displayDecimalHours;
                cultur = culture;

                // A few rows are read only so their column count shows which DataLog schema this
                // database has.
                DataTable Dt1 = new DataTable();
                string query = "Select * from DataLog where DataLogID < 5";
                db.GetDb(query, Dt1, databaseName);
                // More than nine columns means the PID, deadband and totalizer fields exist and
                // are queried and formatted.
                if (Dt1.Columns.Count > 9) extraColumnsPresent = true;
            }
            catch (Exception ex)
            {
                // Any failure is logged and the form is still created, with extraColumnsPresent
                // left false.
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.new - " + ex.ToString());
            }
        }
        private void DataLogFrm_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Tells the parent which batch database's log window is closing; the float
                // argument is passed as zero.
                ChildFormEventArgs createdModuleEventArgs = new ChildFormEventArgs("DataLogFrm Closing", databaseName, 0.0f);
                if (ParentNotify != null)
                {
                    ParentNotify(this, createdModuleEventArgs);
                }

            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DataLog_FormClosing - " + ex.ToString());
            }
        }

        void DisplayAll()
        {
            try
            {
                // Clearing first makes the reload replace the old rows rather than add to them.
                dataLogDT.Clear();
                string query;
                if (!extraColumnsPresent)
                {
                    // The end time 1/1/1753 means no upper bound, so only the start filter is
                    // applied. The times go into the query in the ISO 8601 form, which the server
                    // reads the same way under any date setting.
                    if (UserEndTime == new DateTime(1753, 1, 1))
                    {
                        query =
                            " Select Loops.AliasName,DataLog.Setpoint,DataLog.PV,DataLog.Output,DataLog.Mode,DataLog.Units,DataLog.DateTime from DataLog,Loops" +
                            " where Loops.LoopID = DataLog.LoopID and DataLog.Datetime > '" + UserStartTime.ToString("s") + "'";
                    }
                    else
                    {
                        query =
                            " Select Loops.AliasName,DataLog.Setpoint,DataLog.PV,DataLog.Output,DataLog.Mode,DataLog.Units,DataLog.DateTime from DataLog,Loops" +
                            " where Loops.LoopID = DataLog.LoopID and DataLog.Datetime < '" + UserEndTime.ToString("s") + "' and DataLog.Datetime > '" + UserStartTime.ToString("s") + "'";
                    }
                }
                else
                {
                    if (UserEndTime == new DateTime(1753, 1, 1))
                    {
                        query =
                            " Select Loops.AliasName,DataLog.Setpoint,DataLog.PV,DataLog.Output,DataLog.Mode,DataLog.Units,DataLog.Proportional,DataLog.Integral,DataLog.Derivative,DataLog.Deadband,DataLog.Totalizer,DataLog.DateTime from DataLog,Loops" +
                            " where Loops.LoopID = DataLog.LoopID and DataLog.Datetime > '" + UserStartTime.ToString("s") + "'";
                    }
                    else
                    {
                        query =
                            " Select Loops.AliasName,DataLog.Setpoint,DataLog.PV,DataLog.Output,DataLog.Mode,DataLog.Units,DataLog.Proportional,DataLog.Integral,DataLog.Derivative,DataLog.Deadband,DataLog.Totalizer,DataLog.DateTime from DataLog,Loops" +
                            " where Loops.LoopID = DataLog.LoopID and DataLog.Datetime < '" + UserEndTime.ToString("s") + "' and DataLog.Datetime > '" + UserStartTime.ToString("s") + "'";
                    }

                }

                // Loads the joined rows, one per logged sample, with the loop's alias name in
                // place of its ID.
                db.GetDb(query, dataLogDT, databaseName);

                // The same BindingSource serves both grids, so the navigator always pages
                // whichever view was bound last.
                BindingSource1.DataSource = dataLogDT;
                dgvDataLog.DataSource = BindingSource1;
                BindingNavigator1.BindingSource = BindingSource1;

                dgvDataLog.RowHeadersWidth = 20;

                int colCount = 0;
                colCount = 0;
                for (colCount = 0; colCount <= dgvDataLog.Columns.Count - 1; colCount++)
                {

                    dgvDataLog.Columns[colCount].Width = 80;
                    dgvDataLog.Columns[colCount].ReadOnly = true;
                    dgvDataLog.Columns[colCount].AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
                }
                // The TimeStamp header text is what dgvDataLog_CellFormatting checks to convert
                // times.
                dgvDataLog.Columns["AliasName"].HeaderText = "LoopName";
                dgvDataLog.Columns["DateTime"].HeaderText = "TimeStamp";
                dgvDataLog.Columns["DateTime"].DefaultCellStyle.Format = "G";
                // Puts the timestamp last: index 6 of 7 columns in the short schema, index 11 of
                // 12 in the extended one.
                if (!extraColumnsPresent) dgvDataLog.Columns["DateTime"].DisplayIndex = 6;
                else dgvDataLog.Columns["DateTime"].DisplayIndex = 11;

                dgvDataLog.Columns["DateTime"].AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
                dgvDataLog.Columns["PV"].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                // Shows at least one and at most four decimals: 5 shows as 5.0 and 1.234567 as
                // 1.2346.
                dgvDataLog.Columns["PV"].DefaultCellStyle.Format = "#####0.0###";
                dgvDataLog.Columns["Output"].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                dgvDataLog.Columns["Output"].DefaultCellStyle.Format = "#####0.0###";
                dgvDataLog.Columns["Setpoint"].DefaultCellStyle.Format = "#####0.0###";
                if (extraColumnsPresent)
                {
                    dgvDataLog.Columns["Proportional"].DefaultCellStyle.Format = "#####0.0###";
                    dgvDataLog.Columns["Integral"].DefaultCellStyle.Format = "#####0.0###";
                    dgvDataLog.Columns["Derivative"].DefaultCellStyle.Format = "#####0.0###";
                    dgvDataLog.Columns["Derivative"].Visible = false;
                    dgvDataLog.Columns["Deadband"].DefaultCellStyle.Format = "#####0.0###";
                    dgvDataLog.Columns["Totalizer"].DefaultCellStyle.Format = "#####0.0###";

                    // Moves Units to just before the timestamp in the extended layout.
                    dgvDataLog.Columns["Units"].DisplayIndex = 10;
                }

                dgvDataLog.Visible = true;
                dgvDataLog.Dock = DockStyle.Fill;
                dgvDisplayPV.Visible = false;

                // Newest samples first.
                dgvDataLog.Sort(dgvDataLog.Columns["DateTime"], ListSortDirection.Descending);
                displayModePV = false;
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DisplayAll - " + ex.ToString());
            }
        }

        private void DataLogFrm_Load(object sender, EventArgs e)
        {
            try
            {
                this.Text = "Batch: " + databaseName + " - " + "DataLog";
                // Must come before DisplayAll, because it sets UserStartTime and UserEndTime,
                // which the queries use.
                DataLogInitialize();
                DisplayAll();
                // The one-minute auto refresh runs only while the batch is running.
                if (BatchRunning) { Timer1.Enabled = true; } else { Timer1.Enabled = false; }
                if (displayModePV) DataLogDiplayPV();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DataLog_Load - " + ex.ToString());
            }
        }

        public void DataLogInitialize()
        {
            try
            {
                DataTable dt = new DataTable();
                // Row 0 column 1 gives the data start; the last row gives the elapsed-time start
                // (column 1) and the window end (column 2). With three rows, the window runs from
                // the first row's start to the third row's end.
                db.GetDb(dt, databaseName, "EFT");
                startTimeDatalog = (DateTime)dt.Rows[0][1];
                startTimeEFT = (DateTime)(dt.Rows[dt.Rows.Count - 1][1]);
                UserStartTime = startTimeDatalog;
                UserEndTime = (DateTime)(dt.Rows[dt.Rows.Count - 1][2]);
            }
            catch (Exception ex)
            {
                // On an empty table the row access throws and the times stay at DateTime.MinValue,
                // which Timer2_Tick later notices and retries.
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DataLogInitialize - " + ex.ToString());
            }
        }

        private void dgvDataLog_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            try
            {
                // Each rebind would otherwise leave a row highlighted.
                dgvDataLog.ClearSelection();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.dgvDataLog_DataBindingComplete -  " + ex.ToString());
            }
        }

        /// <summary>
        /// Runs every minute while the batch runs, so the open view shows the rows the data logger
        /// wrote since, as Refresh does.
        /// </summary>
        private void Timer1_Tick(object sender, EventArgs e)
        {
            toolStripButtonRefresh_Click(sender, e);
        }

        /// <summary>
        /// An empty handler stops the grid from showing its default error dialog for cell values it
        /// cannot show.
        /// </summary>
        private void dgvDataLog_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        void ButtonClose_Click(object sender, EventArgs e)
        {
            try
            {
                this.Close();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.Timer1_Tick - " + ex.ToString());
            }
        }

        /// <summary>
        /// Runs every second and rewrites the EFT status label from startTimeEFT and the current
        /// clock.
        /// </summary>
        private void Timer2_Tick(object sender, EventArgs e)
        {
            try
            {
                string TimeString = null;
                // An unset DateTime means DataLogInitialize did not get a start time.
                if (startTimeDatalog.Date != DateTime.MinValue & (startTimeDatalog.Date.ToString() != null))
                {
                    if (!BatchRunning)
                    {
                        TimeString = "EFT: Batch Ended";
                    }
                    else
                    {
                        if (!DisplayDecimalHours)
                        {
                            // h1 first holds total seconds, then the leftover seconds; m1 holds
                            // minutes and s1 holds hours. For 3725 s: m1 = 62, h1 = 5, s1 = 1, m1
                            // = 2, giving "EFT: 1:02:05".
                            long h1 = 0;
                            long m1 = 0;
                            long s1 = 0;

                            h1 = DateAndTime.DateDiff(DateInterval.Second, startTimeEFT, DateTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);
                            m1 = h1 / 60;
                            h1 = h1 % 60;
                            s1 = m1 / 60;
                            m1 = m1 % 60;
                            TimeString = "EFT: " + Strings.Format(s1, "###0") + ":" + Strings.Format(m1, "00") + ":" + Strings.Format(h1, "00");
                        }
                        else
                        {
                            long h1 = 0;
                            h1 = DateAndTime.DateDiff(DateInterval.Second, startTimeEFT, DateTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);
                            // Total seconds over 3600: 5400 s shows as "EFT: 1.500 Hrs".
                            float h2 = h1 / 3600f;
                            TimeString = "EFT: " + Strings.Format(h2, "###0.000") + " Hrs";
                        }
                    }
                }
                else
                {
                    // This branch only reloads the times, so TimeString stays null and the label
                    // is hidden until the next tick.
                    DataTable dt = new DataTable();
                    db.GetDb(dt, databaseName, "EFT");
                    // Sets startTimeDatalog and the elapsed-time reference startTimeEFT.
                    startTimeDatalog = (DateTime)(dt.Rows[dt.Rows.Count - 1][1]);
                    startTimeEFT = (DateTime)(dt.Rows[dt.Rows.Count - 1][1]);
                }

                if (TimeString != null)
                {
                    ToolStripStatusLabelEFT.Text = TimeString;
                    ToolStripStatusLabelEFT.Visible = true;
                }
                else
                {
                    // Hidden rather than cleared, so an old text does not stay visible while the
                    // start time is unknown.
                    ToolStripStatusLabelEFT.Visible = false;
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.Timer2_tick - " + ex.ToString());
            }
        }

        /// <summary>
        /// Builds a table with one row per distinct timestamp and one PV column per loop, and hands
        /// it back through the ref parameter.
        /// </summary>
        public void DisplayPV(string batchName, ref DataTable dtPV)
        {
            try
            {
                DataTable loopsDT = new DataTable();
                DataTable dataLogDT1 = new DataTable();
                string query;
                // Same window rules as DisplayAll, but all DataLog columns are read and no Loops
                // join is done, since loops are matched by LoopID below.
                if (UserEndTime == new DateTime(1753, 1, 1))
                {
                    query =
                        " Select * from DataLog" +
                        " where DataLog.Datetime > '" + UserStartTime.ToString("s") + "'";
                }
                else
                {
                    query =
                        " Select * from DataLog" +
                        " where DataLog.Datetime < '" + UserEndTime.ToString("s") + "' and DataLog.Datetime > '" + UserStartTime.ToString("s") + "'";
                }

                db.GetDb(query, dataLogDT1, batchName);
                // One row per distinct DateTime, in ascending order, taken from the loaded
                // samples.
                DataTable distinctTable = (DataTable)SelectDistinct("TimeStamp", dataLogDT1, "DateTime");
                // Because the caller passes its dtPV field by ref, this replaces the field's table
                // with the new one.
                dtPV = distinctTable.Copy();
                // Keying on DateTime makes each sample time unique in the table, one row per time.
                dtPV.PrimaryKey = new[] { dtPV.Columns["DateTime"] };
                if (SelectedLoopsDatatable == null) { db.GetDb(loopsDT, batchName, "Loops"); }
                else { loopsDT = SelectedLoopsDatatable; }
                int columnNumber = 0;
                dgvDisplayPV.RowHeadersWidth = 20;
                columnNumber = 0;
                var dataLogEnum= distinctTable.AsEnumerable();
                // Loops column 0 is read as the decimal LoopID and column 3 as the name given to
                // that loop's PV column.
                foreach (DataRow drLoops in loopsDT.Rows)
                {
                    columnNumber += 1;
                    var columnName = drLoops[3].ToString();
                    // Pairs each sample of this loop with its timestamp row, yielding the time and
                    // the PV value.
                    var colValues = (from a in dataLogDT1.AsEnumerable()
                                     join b in dataLogEnum on a.Field<DateTime>("DateTime")
                                         equals b.Field<DateTime>("DateTime")
                                     where a.Field<decimal>("LoopID") == (decimal)drLoops[0]
                                     select new
                                     {
                                         c = b.Field<DateTime>("DateTime"),
                                         d = a.Field<double>("PV")
                                     });

                    CustomLINQtoDataSetMethods.CopyToDataTable(colValues, dtPV, LoadOption.OverwriteChanges);
                    // Renames the column at position columnNumber: 1 for the first loop, 2 for the
                    // second, and so on, with DateTime at 0.
                    dtPV.Columns[columnNumber].ColumnName = columnName;
                }

                columnNumber = 0;
                // Sets width, read-only and auto-size on the columns the PV grid holds at this
                // point.
                while (columnNumber <= dgvDisplayPV.Columns.Count - 1)
                {
                    dgvDisplayPV.Columns[columnNumber].Width = 80;
                    dgvDisplayPV.Columns[columnNumber].ReadOnly = true;
                    dgvDisplayPV.Columns[columnNumber].AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
                    columnNumber += 1;
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DisplayPV - " + ex.ToString());
            }
        }

        /// <summary>
        /// Returns a boxed bool; on an exception it returns null, which the cast in SelectDistinct
        /// then fails on.
        /// </summary>
        object ColumnEqual(object A, object B)
        {
            try
            {
                //Compares two values to see if they are equal.  Also compares DBNULL.Value.
                //Note: If your DataTable contains object fields, you must extend this
                //function to handle them in a meaningful way if you intend to group on them.

                if ((A == null & B == null)) { return true; }
                // Exactly one side null means the values differ; DBNull values are not null here,
                // so they compare through Equals.
                if (A == null || B == null) { return false; }
                return A.Equals(B);
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.ColumnEqual - " + ex.ToString());
                return null;
            }
        }

        // Return a table consisting of distinct values.  This is similar
        // to select distinct in SQL.
        public object SelectDistinct(string TableName, DataTable SourceTable, string FieldName)
        {
            try
            {
                DataTable dt = new DataTable(TableName);

                dt.Columns.Add(FieldName, SourceTable.Columns[FieldName].DataType);

                object lastValue = null;
                // An empty filter with FieldName as the sort returns every row in order, so equal
                // values are adjacent and one comparison with the previous kept value is enough.
                // Times 10:00, 10:00, 10:01 give rows 10:00 and 10:01.
                foreach (DataRow dr in SourceTable.Select("", FieldName))
                {
                    // The null check lets the first row always be added.
                    if (lastValue == null || !(bool) (ColumnEqual(lastValue, dr[FieldName])))
                    {
                        lastValue = dr[FieldName];
                        dt.Rows.Add(new object[] { lastValue });
                    }
                }

                return dt;
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.SelectDistinct - " + ex.ToString());
                // A null result makes the caller's cast and copy fail, which its own catch logs.
                return null;
            }
        }

        void DataLogDiplayPV()
        {
            try
            {
                // Clears the old table before DisplayPV rebuilds and replaces it through the ref
                // parameter.
                dtPV.Clear();
                DisplayPV(databaseName, ref dtPV);
                BindingSource1.DataSource = dtPV;
                // Unbinding first makes the grid build its columns anew from the new table.
                dgvDisplayPV.DataSource = null;
                dgvDisplayPV.DataSource = BindingSource1;
                BindingNavigator1.BindingSource = BindingSource1;
                // Column 0 is the DateTime key, so this sorts newest first.
                dgvDisplayPV.Sort(dgvDisplayPV.Columns[0], ListSortDirection.Descending);

                dgvDisplayPV.Columns[0].DefaultCellStyle.Format = "G";
                dgvDisplayPV.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
                // Columns from index 1 on are loop PVs and get the same one-to-four-decimal format
                // as the full log.
                for (var colCount = 1; colCount <= dgvDisplayPV.Columns.Count - 1; colCount++)
                {
                    dgvDisplayPV.Columns[colCount].DefaultCellStyle.Format = "#####0.0###";
                }
                dgvDisplayPV.Visible = true;
                dgvDisplayPV.Dock = DockStyle.Fill;
                dgvDataLog.Visible = false;
                displayModePV = true;
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DataLodDiplayPV - " + ex.ToString());
            }
        }

        private void DisplayPVToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                messagefrm msg;
                msg = new messagefrm("Please wait while data log is being loaded...");
                msg.StartPosition = FormStartPosition.CenterParent;
                // Update paints the message now, because the load below runs on the UI thread and
                // blocks painting until it ends.
                msg.Show();
                msg.Update();
                DataLogDiplayPV();
                // DataLogDiplayPV logs its own errors, so the message is closed even when the load
                // fails.
                msg.Close();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DisplayPVToolStripMenuItem_Click - " + ex.ToString());
            }

        }

        private void DisplToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                DisplayAll();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DisplToolStripMenuItem_Click - " + ex.ToString());
            }
        }

        /// <summary>
        /// Empty so the PV grid does not show its default error dialog.
        /// </summary>
        private void dgvDisplayPV_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        private void DataLogFrm_Resize(object sender, EventArgs e)
        {
            try
            {
                // Keeps the close button 140 pixels in from the form's right edge, measured on the
                // full window width.
                ButtonClose.Left = this.Width - 140;
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.DataLogFrm_Resize - " + ex.ToString());
            }
        }

        /// <summary>
        /// Also called by Timer1 every minute while the batch runs.
        /// </summary>
        private void toolStripButtonRefresh_Click(object sender, EventArgs e)
        {
            try
            {
                if (displayModePV)
                    DataLogDiplayPV();
                else
                    DisplayAll();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.toolStripButtonRefresh_Click - " + ex.ToString());
            }
        }

        private void dgvDisplayPV_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            try
            {
                // The PV grid's time column is named DateTime, and the grid takes its header text
                // from that name.
                if (dgvDisplayPV.Columns[e.ColumnIndex].HeaderText == "DateTime")
                {
                    // A DBNull value makes this cast throw; the error is logged and the cell shows
                    // its value unconverted.
                    DateTime dtValue = (DateTime)e.Value;
                    e.Value = DatalogDisplayEFT(dtValue);
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.dgvDisplayPV_CellFormatting - " + ex.ToString());
            }
        }

        private void dgvDataLog_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            try
            {
                // Matches the header text DisplayAll gives the DateTime column.
                if (dgvDataLog.Columns[e.ColumnIndex].HeaderText == "TimeStamp")
                {
                    DateTime dtValue = (DateTime)e.Value;
                    e.Value = DatalogDisplayEFT(dtValue);
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.dgvDataLog_CellFormatting - " + ex.ToString());
            }
        }

        private void toolStripButtonSettings_Click(object sender, EventArgs e)
        {
            try
            {
                // The dialog receives this form; the view is reloaded after it closes so the grid
                // shows the public fields as they then stand.
                var settings = new SettingsFrm(databaseName, this, errorLogger);
                settings.StartPosition = FormStartPosition.CenterParent;
                settings.ShowDialog();
                if (displayModePV)
                    DataLogDiplayPV();
                else
                    DisplayAll();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database, "DataLog.toolStripButtonSettings_Click - " + ex.ToString());
            }
        }

        /// <summary>
        /// Converts one timestamp to text in the current timeFrmt, counting from startTimeEFT; an
        /// exception gives an empty string.
        /// </summary>
        public string DatalogDisplayEFT(DateTime Timevalue)
        {
            string retVal;
            try
            {
                switch (timeFrmt)
                {
                    case TimeFormat.DecimalHRS:
                    {
                        // Seconds between startTimeEFT and the value, negative for earlier times;
                        // 5400 s shows as "1.500".
                        double realHrsinSec = DateAndTime.DateDiff(DateInterval.Second, startTimeEFT, Timevalue,
                            FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1);
                        var realHrs = realHrsinSec/3600;
                        var retVal1 = Strings.Format(realHrs, "###0.000");
                        retVal = retVal1;
                            break;
                    }
                    case TimeFormat.HHMMSS:
                    {
                        long h1 = 0;
                        long m1 = 0;
                        long s1 = 0;

                        // Same split as the status bar: 3725 s becomes hours 1, minutes 2, seconds
                        // 5, shown as "1:02:05".
                        h1 = DateAndTime.DateDiff(DateInterval.Second, startTimeEFT, Timevalue, FirstDayOfWeek.Sunday,
                            FirstWeekOfYear.Jan1);
                        m1 = h1/60;
                        h1 = h1 % 60;
                        s1 = m1/60;
                        m1 = m1 % 60;
                        var retVal1 = Strings.Format(s1, "###0") + ":" + Strings.Format(m1, "00") + ":" +
                                      Strings.Format(h1, "00");
                        retVal = retVal1;
                            break;
                    }
                    case TimeFormat.CalendarTime:
                        // Uses the current culture's default date and time text.
                        retVal = Timevalue.ToString();
                        break;
                    default:
                        retVal = "";
                        break;
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database,
                    "DataLog.DatalogDisplayEFT - " + ex.ToString());
                retVal = "";
            }

            return retVal;
        }
        /// <summary>
        /// Converts text in the given format back into a DateTime, the reverse of
        /// DatalogDisplayEFT, and reports through success whether parsing worked.
        /// </summary>
        public DateTime DatalogDisplayCalendar(string Timevalue, DataLogFrm.TimeFormat timeFmt, ref bool success)
        {
            // Starts at startTimeEFT, so a failed relative parse returns the reference time
            // itself.
            var retVal = startTimeEFT;
            try
            {
                switch (timeFmt)
                {
                    case TimeFormat.DecimalHRS:
                    {
                        double sec;
                        // The parsed number is added as hours: "1.5" gives startTimeEFT plus 90
                        // minutes. If parsing fails, it adds zero and success is false.
                        success = double.TryParse(Timevalue, out sec);
                        retVal = startTimeEFT.AddHours(sec);
                        break;
                    }
                    case TimeFormat.HHMMSS:
                    {
                        double h1 = 0;
                        double m1 = 0;
                        double s1 = 0;
                        // Text with fewer than two colons makes the index access throw, which sets
                        // success to false and returns startTimeEFT.
                        var split = Timevalue.Split(':');
                        // Parses hours, minutes and seconds in that order, stopping at the first
                        // failure; whatever was parsed is still added. "2:30:15" gives
                        // startTimeEFT plus 2 h 30 min 15 s.
                        if (success = double.TryParse(split[0], out s1))
                            if (success = double.TryParse(split[1], out m1))
                                success = double.TryParse(split[2], out h1);
                        
                        retVal = startTimeEFT.AddHours(s1);
                        retVal = retVal.AddMinutes(m1);
                        retVal = retVal.AddSeconds(h1);
                        break;
                    }
                    case TimeFormat.CalendarTime:
                        // Parsed with the current culture; on failure retVal becomes
                        // DateTime.MinValue.
                        success = DateTime.TryParse(Timevalue, out retVal);
                        break;
                    default:
                        // An unknown format leaves success as the caller passed it and returns
                        // startTimeEFT.
                        break;
                }
            }
            catch (Exception ex)
            {
                success = false;
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.Database,
                    "DataLog.DatalogDisplayCalendar - " + ex.ToString());
            }
            return retVal;
        }

    }
}
