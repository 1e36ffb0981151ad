/*
 * Implements a settings dialog that sets how the main data log form shows times and what time
 * range it uses. On load it reads the "EFT" table, takes the first row's start and the last row's
 * end as bounds, shows them formatted by the main form and copies them into the main form's user
 * range. The radio buttons write the chosen format into the main form and reload the bounds, so
 * both text boxes redisplay in that format. When a text box loses focus, the main form parses its
 * text in the current format, and the result is stored back only if it is valid and within the
 * cached bounds. Every event handler catches its exceptions and passes them to errorLogger.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using DbSetup;

namespace DataLog
{
    using JalbeLia;
    public partial class SettingsFrm : Form
    {
        /// <summary>
        /// Main form whose time format and user start/end times this dialog reads and writes; it is
        /// shared, not copied, so changes take effect on that form at once.
        /// </summary>
        private DataLogFrm datalogForm = default(DataLogFrm);
        private JalbeLia errorLogger = null;
        private DbSetup.DatabaseSetup db = null;
        private string databaseName = null;
        /// <summary>
        /// Bounds from the first and last "EFT" rows, cached by getStartandEndTime; the Leave
        /// handlers validate typed times against these, not against each other's typed values.
        /// </summary>
        private DateTime startTime;
        private DateTime endTime;
        #region Constructors
        /// <summary>
        /// Only builds the controls; datalogForm, errorLogger and db stay null, so the handlers
        /// need the three-argument constructor to work.
        /// </summary>
        public SettingsFrm()
        {
            InitializeComponent();
        }
        /// <summary>
        /// InitializeComponent runs first so the controls exist; the database helper gets the same
        /// logger as the dialog.
        /// </summary>
        public SettingsFrm(string database, DataLogFrm datalog, JalbeLia errLog)
        {
            InitializeComponent();
            errorLogger = errLog;
            datalogForm = datalog;
            db = new DbSetup.DatabaseSetup(errorLogger);
            databaseName = database;
        }
        #endregion

        #region Buttons
        /// <summary>
        /// The OK button is how the dialog closes, because CreateParams sets the class style that
        /// disables the window's close button; values are already stored as each field is edited,
        /// so nothing is saved here.
        /// </summary>
        private void buttonOK_Click(System.Object sender, System.EventArgs e)
        {
            try
            {
                this.Close();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.buttonOK_Click - " + ex.ToString());
            }
        }
        #endregion

        #region RadioButtons
        /// <summary>
        /// Checked is not tested, so this runs whenever the button's state changes in either
        /// direction; each run writes HHMMSS and re-reads the database to redisplay the bounds.
        /// </summary>
        private void RadioButtonHHMMSS_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            try
            {
                datalogForm.timeFrmt = DataLogFrm.TimeFormat.HHMMSS;
                // Reloading overwrites both text boxes with the database bounds in the new format,
                // but leaves datalogForm.UserStartTime and UserEndTime as they were.
                getStartandEndTime();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.RadioButtonHHMMSS_CheckedChanged - " + ex.ToString());
            }
        }
        private void RadioButtonDecimalHrs_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            try
            {
                datalogForm.timeFrmt = DataLogFrm.TimeFormat.DecimalHRS;
                getStartandEndTime();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.RadioButtonDecimalHrs_CheckedChanged - " + ex.ToString());
            }
        }

        private void radioButtonCalendarTime_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            try
            {
                datalogForm.timeFrmt = DataLogFrm.TimeFormat.CalendarTime;
                getStartandEndTime();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.radioButtonCalendarTime_CheckedChanged - " + ex.ToString());
            }
        }
        #endregion

        #region CreateParams
        /// <summary>
        /// Window-creation parameters for the form's window class.
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                const int CS_DBLCLKS = 0x8;
                const int CP_NOCLOSE_BUTTON = 0x200;

                CreateParams cp = base.CreateParams;
                // Assigns rather than ORs, so any class style from base.CreateParams is replaced
                // by just double-click messages plus the no-close flag.
                cp.ClassStyle = CS_DBLCLKS | CP_NOCLOSE_BUTTON;

                return cp;
            }
        }
        #endregion

        #region Load
        /// <summary>
        /// Order matters: the bounds must be loaded before they are copied to the main form, and an
        /// exception from the database read skips both the copy and the radio selection.
        /// </summary>
        private void SettingsFrm_Load(object sender, EventArgs e)
        {
            try
            {
                //Get min/max start and end times from database
                getStartandEndTime();

                //Assign Start Time and End Time MIN/MAX values to corresponding variables in main form
                datalogForm.UserStartTime = startTime;
                datalogForm.UserEndTime = endTime;

                //Set Radio Buttons with values saved in current datalog.  These radio buttons will display the
                //Time Format in the current data grid.
                //Select the radio button corresponding to the current time format
                switch(datalogForm.timeFrmt)
                {
                    // A format value not listed here leaves the radio buttons as the designer set
                    // them.
                    case DataLogFrm.TimeFormat.DecimalHRS:
                        RadioButtonDecimalHrs.Select();
                        break;
                    case DataLogFrm.TimeFormat.HHMMSS:
                        RadioButtonHHMMSS.Select();
                        break;
                    case DataLogFrm.TimeFormat.CalendarTime:
                        radioButtonCalendarTime.Select();
                        break;
                }

            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.SettingsFrm_Load - " + ex.ToString());
            }

        }
        #endregion

        #region TextBox LeaveHooks
        /// <summary>
        /// Validates the typed start time when focus leaves the box; the three cases differ only in
        /// the format passed to the parser and the message shown.
        /// </summary>
        private void textBoxStartTime_Leave(object sender, EventArgs e)
        {
            try
            {
                // Starts true, so it stays true unless DatalogDisplayCalendar sets it false
                // through the ref parameter.
                bool validTime = true;
                DateTime newStartTime;

                //Check if correct format, ex: '12:01:00'
                //datalogForm.DatalogDisplayCalendar() checks if string is in valid time format
                switch (datalogForm.timeFrmt)
                {
                    // A rejected entry only shows a message box; the text stays in the box and
                    // UserStartTime keeps its previous value.
                    case DataLogFrm.TimeFormat.HHMMSS:
                        newStartTime = datalogForm.DatalogDisplayCalendar(textBoxStartTime.Text, DataLogFrm.TimeFormat.HHMMSS, ref validTime);
                        if(validTime==false)
                        {
                            Interaction.MsgBox("Please enter a valid HH:MM:SS Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else if(newStartTime>endTime)
                        {
                            // Compares with the database end bound, not the typed end time; a
                            // start equal to the end bound is accepted.
                            Interaction.MsgBox("Start Time is greater than End Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else
                        {
                            datalogForm.UserStartTime = newStartTime;
                        }
                        break;
                    case DataLogFrm.TimeFormat.DecimalHRS:
                        newStartTime = datalogForm.DatalogDisplayCalendar(textBoxStartTime.Text, DataLogFrm.TimeFormat.DecimalHRS, ref validTime);
                        if (validTime == false)
                        {
                            Interaction.MsgBox("Please enter a valid Decimal Hours Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else if(newStartTime>endTime)
                        {
                            Interaction.MsgBox("Start Time is greater than End Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else
                        {
                            datalogForm.UserStartTime = newStartTime;
                        }
                        break;
                    case DataLogFrm.TimeFormat.CalendarTime:
                        newStartTime = datalogForm.DatalogDisplayCalendar(textBoxStartTime.Text, DataLogFrm.TimeFormat.CalendarTime, ref validTime);
                        if (validTime == false)
                        {
                            Interaction.MsgBox("Please enter a valid Calendar Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else if(newStartTime>endTime)
                        {
                            Interaction.MsgBox("Start Time is greater than End Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else
                        {
                            datalogForm.UserStartTime = newStartTime;
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.textBoxStartTime_Leave - " + ex.ToString());
            }
        }

        /// <summary>
        /// Mirror of textBoxStartTime_Leave for the end time, with the check reversed to reject
        /// values before the database start bound.
        /// </summary>
        private void textBoxEndTime_Leave(object sender, EventArgs e)
        {
            try
            {
                bool validTime = true;
                DateTime newEndTime;

                //Check if correct format, ex: '12:01:00'
                //datalogForm.DatalogDisplayCalendar() checks if string is in valid time format
                switch (datalogForm.timeFrmt)
                {
                    case DataLogFrm.TimeFormat.HHMMSS:
                        newEndTime = datalogForm.DatalogDisplayCalendar(textBoxEndTime.Text, DataLogFrm.TimeFormat.HHMMSS, ref validTime);
                        if (validTime == false)
                        {
                            Interaction.MsgBox("Please enter a valid HH:MM:SS Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else if(newEndTime<startTime)
                        {
                            // An end time equal to startTime passes, since only strictly earlier
                            // values are rejected.
                            Interaction.MsgBox("End Time is less than Start Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else
                        {
                            datalogForm.UserEndTime = newEndTime;
                        }
                        break;
                    case DataLogFrm.TimeFormat.DecimalHRS:
                        newEndTime = datalogForm.DatalogDisplayCalendar(textBoxEndTime.Text, DataLogFrm.TimeFormat.DecimalHRS, ref validTime);
                        if (validTime == false)
                        {
                            Interaction.MsgBox("Please enter a valid Decimal Hours Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else if(newEndTime< startTime)
                        {
                            Interaction.MsgBox("End Time is less than Start Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else
                        {
                            datalogForm.UserEndTime = newEndTime;
                        }
                        break;
                    case DataLogFrm.TimeFormat.CalendarTime:
                        newEndTime = datalogForm.DatalogDisplayCalendar(textBoxEndTime.Text, DataLogFrm.TimeFormat.CalendarTime, ref validTime);
                        if (validTime == false)
                        {
                            Interaction.MsgBox("Please enter a valid Calendar Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else if(newEndTime<startTime)
                        {
                            Interaction.MsgBox("End Time is less than Start Time", MsgBoxStyle.OkOnly, "Settings");
                        }
                        else
                        {
                            datalogForm.UserEndTime = newEndTime;
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.textBoxEndTime_Leave - " + ex.ToString());
            }
        }

        /// <summary>
        /// Gets first record and last records's end of file times
        /// </summary>
        private void getStartandEndTime()
        {
            // Loads the whole "EFT" table, taking column 1 of the first row as the start and
            // column 2 of the last row as the end. An empty table makes Rows[0] throw, which the
            // calling handler logs.
            int i;

            //Get Start and End Times
            DataTable dt = new DataTable();

            db.GetDb(dt, databaseName, "EFT");

            startTime = (DateTime)dt.Rows[0][1];
            // Index of the last row; for example, 5 rows give i = 4, so endTime comes from row 4.
            i = dt.Rows.Count - 1;
            endTime = (DateTime)dt.Rows[i][2];

            //Format and display start and end times with same format as in datalog
            textBoxStartTime.Text = datalogForm.DatalogDisplayEFT(startTime);

            // When the last row's end holds this sentinel date, the current clock time is used
            // instead; the end text box is filled after this so it shows the replacement.
            if (endTime == new DateTime(1753, 1, 1))
            {
                endTime = System.DateTime.Now;
            }
            textBoxEndTime.Text = datalogForm.DatalogDisplayEFT(endTime);
        }
        #endregion

        /// <summary>
        /// Opens the loop selection dialog with the same database name, main form and logger.
        /// </summary>
        private void buttonSelectLoops_Click(object sender, EventArgs e)
        {
            try
            {
                SelectLoopsFrm selectLoopsForm = new SelectLoopsFrm(databaseName, datalogForm, errorLogger);
                selectLoopsForm.StartPosition = FormStartPosition.CenterParent;
                // Modal: this handler blocks until the loop dialog is closed.
                selectLoopsForm.ShowDialog();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error
                                                , JalbeLia.LogTargets.ErrorDB,
                                                "SettingsFrm.buttonSelectLoops_Click - " + ex.ToString());
            }
        }
    }
}
