using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DbSetup;

namespace DataLog
{
    using JalbeLia;

    /// <summary>
    /// Modal list of the batch's loops; OK hands the checked Loops rows to the DataLog window
    /// (SelectedLoopsDatatable), which then shows only those loops in the PV view.
    /// </summary>
    public class SelectLoopsFrm : Form
    {
        private readonly DataLogFrm datalogForm;
        private readonly JalbeLia errorLogger;
        private readonly DataTable loopsDT = new DataTable();
        private readonly CheckedListBox listLoops = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };

        public SelectLoopsFrm(string database, DataLogFrm datalog, JalbeLia errLog)
        {
            datalogForm = datalog;
            errorLogger = errLog;
            Text = "Select Loops";
            ClientSize = new Size(260, 300);
            Button buttonOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            buttonOK.Click += buttonOK_Click;
            Controls.Add(listLoops);
            Controls.Add(buttonOK);
            AcceptButton = buttonOK;
            new DatabaseSetup(errLog).GetDb(loopsDT, database, "Loops");
            foreach (DataRow dr in loopsDT.Rows)
            {
                bool selected = datalog.SelectedLoopsDatatable == null
                    || datalog.SelectedLoopsDatatable.Select("LoopID = " + dr[0]).Length > 0;
                listLoops.Items.Add(dr[3].ToString(), selected);
            }
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            try
            {
                DataTable selected = loopsDT.Clone();
                foreach (int index in listLoops.CheckedIndices)
                {
                    selected.ImportRow(loopsDT.Rows[index]);
                }
                datalogForm.SelectedLoopsDatatable = selected;
                Close();
            }
            catch (Exception ex)
            {
                errorLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.ErrorDB, "SelectLoopsFrm.buttonOK_Click - " + ex.ToString());
            }
        }
    }
}
