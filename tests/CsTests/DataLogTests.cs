using System;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DataLog;
using DbSetup;
using Xunit;

namespace CsTests
{
    /// <summary>003 DataLog's window on a batch database of the SQL Server stand-in, under Xvfb.</summary>
    [Collection("SqlServer")]
    public class DataLogTests
    {
        private static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);
        }

        /// <summary>A batch database with two loops logged three times, as the batch data logger writes them.</summary>
        internal static DateTime MakeBatch(DatabaseSetup db, string name)
        {
            DbSetupTests.EnsureDatabases(db);
            DbSetupTests.Drop(name);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, DbSetupTests.NoDialog(() => db.CreateDb(name, "Batch")).SqlError);
            DateTime now = DateTime.Now, start = new DateTime(now.Year, now.Month, now.Day, now.Hour, now.Minute, 0).AddHours(-2);
            db.AddDb(new EFT { StartTime = start, EndTime = new DateTime(1753, 1, 1) }, name, "EFT");
            db.AddDb(new Loops { LoopName = "Loop1", AliasName = "Temp" }, name, "Loops");
            db.AddDb(new Loops { LoopName = "Loop2", AliasName = "pH" }, name, "Loops");
            for (int minute = 1; minute <= 3; minute++)
                for (int loop = 1; loop <= 2; loop++)
                    db.AddDb(new DbSetup.DataLog { LoopID = loop, Datetime = start.AddMinutes(minute), SP = 5, PV = 10 * minute + loop, Output = 50, Mode = "Auto", Units = "U" }, name, "DataLog");
            return start;
        }

        [Fact]
        public void DataLogWindowShowsTheBatchRowsAllOrAsPVPerLoopAndSettingsChangeFormatAndRange()
        {
            var culture = CultureInfo.GetCultureInfo("en-US");
            Thread.CurrentThread.CurrentCulture = culture;
            DatabaseSetup db = DbSetupTests.NewDatabaseSetup();
            string name = "DataLogTest" + DbSetupTests.Run;
            DateTime start = MakeBatch(db, name);

            var form = new DataLogFrm(name, true, false, "Batch", new JalbeLia.JalbeLia(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "CsTests-DataLog.log"), "CsTests", true), culture);
            form.Show();
            Application.DoEvents();
            var all = Field<DataGridView>(form, "dgvDataLog");
            Assert.Equal(6, all.Rows.Count);
            Assert.Equal(3, all.Rows.Cast<DataGridViewRow>().Count(r => (string)r.Cells["AliasName"].Value == "pH"));
            Assert.Equal(start.AddMinutes(3).ToString(), all.Rows[0].Cells["DateTime"].FormattedValue);

            // Display PV: one row per time, one PV column per loop, named after the loop.
            Field<ToolStripMenuItem>(form, "DisplayPVToolStripMenuItem").PerformClick();
            var pv = Field<DataGridView>(form, "dgvDisplayPV");
            Assert.True(pv.Visible);
            Assert.Equal(new[] { "DateTime", "Temp", "pH" }, pv.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText));
            Assert.Equal(3, pv.Rows.Count);
            Assert.Equal(31.0, Convert.ToDouble(pv.Rows[0].Cells["Temp"].Value));
            Assert.Equal(32.0, Convert.ToDouble(pv.Rows[0].Cells["pH"].Value));

            // Back to Display All, then Settings: elapsed h:mm:ss and a start 1.5 minutes into the batch.
            Field<ToolStripMenuItem>(form, "DisplToolStripMenuItem").PerformClick();
            var timer = new System.Windows.Forms.Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                SettingsFrm settings = Application.OpenForms.OfType<SettingsFrm>().FirstOrDefault();
                if (settings == null) return;
                timer.Stop();
                Field<RadioButton>(settings, "RadioButtonHHMMSS").Checked = true;
                var startBox = Field<TextBox>(settings, "textBoxStartTime");
                startBox.Text = "0:01:30";
                typeof(Control).GetMethod("OnLeave", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(startBox, new object[] { EventArgs.Empty });
                Field<Button>(settings, "buttonOK").PerformClick();
            };
            timer.Start();
            Field<ToolStripButton>(form, "toolStripButtonSettings").PerformClick();

            Assert.Equal(DataLogFrm.TimeFormat.HHMMSS, form.timeFrmt);
            Assert.Equal(start.AddSeconds(90), form.UserStartTime);
            Assert.Equal(4, all.Rows.Count);
            Assert.Equal("0:03:00", all.Rows[0].Cells["DateTime"].FormattedValue);
            form.Close();
            DbSetupTests.Drop(name);
        }

        [Fact]
        public void UnderADayFirstCultureTheWindowShowsTheRowsAndTimesAnEFTWrittenAfterItOpened()
        {
            var culture = CultureInfo.GetCultureInfo("en-GB");
            Thread.CurrentThread.CurrentCulture = culture;
            try
            {
                DatabaseSetup db = DbSetupTests.NewDatabaseSetup();
                string name = "DataLogTestGB" + DbSetupTests.Run;
                DateTime start = MakeBatch(db, name);
                var log = new JalbeLia.JalbeLia(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "CsTests-DataLog.log"), "CsTests", true);
                var form = new DataLogFrm(name, true, false, "Batch", log, culture);
                form.Show();
                Application.DoEvents();
                Assert.Equal(6, Field<DataGridView>(form, "dgvDataLog").Rows.Count);
                form.Close();

                // A batch database whose EFT row comes after the window opened: the elapsed time counts from that row.
                DbSetupTests.Drop(name);
                Assert.Equal(SqlInformation.SqlExceptionType.Success, DbSetupTests.NoDialog(() => db.CreateDb(name, "Batch")).SqlError);
                form = new DataLogFrm(name, true, false, "Batch", log, culture);
                form.Show();
                db.AddDb(new EFT { StartTime = start, EndTime = new DateTime(1753, 1, 1) }, name, "EFT");
                var label = Field<ToolStripStatusLabel>(form, "ToolStripStatusLabelEFT");
                for (DateTime until = DateTime.Now.AddSeconds(10); !label.Text.StartsWith("EFT:") && DateTime.Now < until; Thread.Sleep(50))
                    Application.DoEvents();
                Assert.StartsWith("EFT: 2:0", label.Text);
                form.Close();
                DbSetupTests.Drop(name);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US");
            }
        }
    }
}
