// Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine) and its Windows
// Forms viewer (CrystalDecisions.Windows.Forms): only the members 010 MellaViaReports calls, written
// from its calls. A report class declares what its .rpt layout would hold (text objects, formula
// fields, tables, subreports); the viewer shows the report it is given plainly: its texts, then each
// subreport's texts and rows. A subreport's rows come from the DataTable given to it, or, where its
// formula fields name a field as {table.column}, from the rows of that table of the report or of
// its main report.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportObject
    {
        public string Name { get; internal set; }
    }

    public class TextObject : ReportObject
    {
        public string Text { get; set; } = "";
    }

    public class FormulaFieldDefinition
    {
        public string Name { get; internal set; }
        public string Text { get; set; } = "";
    }

    public class Table
    {
        public string Name { get; internal set; }
        internal DataTable Data;

        public void SetDataSource(object val)
        {
            Data = (DataTable)val;
        }
    }

    public class Tables
    {
        internal readonly List<Table> Items = new List<Table>();
        public Table this[int index] => Items[index];
    }

    public class Database
    {
        public Tables Tables { get; } = new Tables();
    }

    public class FormulaFieldDefinitions
    {
        internal readonly List<FormulaFieldDefinition> Items = new List<FormulaFieldDefinition>();
        public int Count => Items.Count;
        public FormulaFieldDefinition this[string name] => Items.FirstOrDefault(f => f.Name == name);
    }

    public class DataDefinition
    {
        public FormulaFieldDefinitions FormulaFields { get; } = new FormulaFieldDefinitions();
    }

    public class ReportObjects
    {
        internal readonly List<ReportObject> Items = new List<ReportObject>();
        public ReportObject this[string name] => Items.FirstOrDefault(o => o.Name == name);
    }

    public class ReportDefinition
    {
        public ReportObjects ReportObjects { get; } = new ReportObjects();
    }

    public class ReportDocument : Component
    {
        internal readonly List<KeyValuePair<string, ReportDocument>> Subreports = new List<KeyValuePair<string, ReportDocument>>();
        internal ReportDocument MainReport;
        internal DataTable Data;

        public Database Database { get; } = new Database();
        public DataDefinition DataDefinition { get; } = new DataDefinition();
        public ReportDefinition ReportDefinition { get; } = new ReportDefinition();

        public ReportDocument OpenSubreport(string subreportName)
        {
            foreach (var sub in Subreports)
                if (sub.Key == subreportName) return sub.Value;
            throw new ArgumentException("Invalid subreport name: " + subreportName);
        }

        public void SetDataSource(DataTable dataTable)
        {
            Data = dataTable;
        }

        // The layout: what a generated report class declares from its .rpt file.
        public void AddTextObjects(params string[] names)
        {
            foreach (string name in names) ReportDefinition.ReportObjects.Items.Add(new TextObject { Name = name });
        }

        public void AddFormulaFields(params string[] names)
        {
            foreach (string name in names) DataDefinition.FormulaFields.Items.Add(new FormulaFieldDefinition { Name = name });
        }

        public void AddTable(string name)
        {
            Database.Tables.Items.Add(new Table { Name = name });
        }

        public ReportDocument AddSubreport(string name)
        {
            var sub = new ReportDocument { MainReport = this };
            Subreports.Add(new KeyValuePair<string, ReportDocument>(name, sub));
            return sub;
        }

        internal DataTable FindTable(string name)
        {
            Table table = Database.Tables.Items.FirstOrDefault(t => t.Name == name);
            if (table != null) return table.Data;
            return MainReport?.FindTable(name);
        }
    }

    public class ReportClass : ReportDocument
    {
    }
}

namespace CrystalDecisions.Windows.Forms
{
    using CrystalDecisions.CrystalReports.Engine;

    public class ViewerEventArgs : EventArgs
    {
    }

    public delegate void RefreshEventHandler(object source, ViewerEventArgs e);

    /// <summary>Shows a report as plain text: texts as "name: text", rows as columns joined by " | ".</summary>
    public class CrystalReportViewer : UserControl
    {
        private static readonly Regex FieldReference = new Regex(@"^\{([^.{}]+)\.([^{}]+)\}$");
        private readonly TextBox page = new TextBox { Multiline = true, ReadOnly = true, WordWrap = false, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 9) };
        private object reportSource;

        public int ActiveViewIndex { get; set; }
        public bool DisplayGroupTree { get; set; }
        public string SelectionFormula { get; set; } = "";
        public string ViewTimeSelectionFormula { get; set; } = "";
        public event RefreshEventHandler ReportRefresh;

        public CrystalReportViewer()
        {
            var bar = new ToolStrip { Dock = DockStyle.Top };
            bar.Items.Add("Refresh", null, (s, e) => ReportRefresh?.Invoke(this, new ViewerEventArgs()));
            Controls.Add(page);
            Controls.Add(bar);
        }

        public object ReportSource
        {
            get { return reportSource; }
            set
            {
                reportSource = value;
                var text = new StringBuilder();
                if (value is ReportDocument report) Render(report, text);
                page.Text = text.ToString();
            }
        }

        private static void Render(ReportDocument report, StringBuilder text)
        {
            foreach (TextObject obj in report.ReportDefinition.ReportObjects.Items.OfType<TextObject>())
                text.Append(obj.Name).Append(": ").Append(obj.Text).Append("\r\n");

            var fields = new List<FormulaFieldDefinition>();
            foreach (FormulaFieldDefinition formula in report.DataDefinition.FormulaFields.Items)
            {
                if (FieldReference.IsMatch(formula.Text)) fields.Add(formula);
                else if (formula.Text != "") text.Append(formula.Name).Append(" = ").Append(formula.Text).Append("\r\n");
            }

            if (fields.Count > 0)
            {
                // One row per row of the table the first field names; each field reads its own table's row.
                var refs = fields.Select(f => FieldReference.Match(f.Text).Groups).ToList();
                int rows = report.FindTable(refs[0][1].Value)?.Rows.Count ?? 0;
                text.Append(string.Join(" | ", fields.Select(f => f.Name))).Append("\r\n");
                for (int i = 0; i < rows; i++)
                    text.Append(string.Join(" | ", refs.Select(g => report.FindTable(g[1].Value).Rows[i][g[2].Value]))).Append("\r\n");
            }
            else if (report.Data != null)
            {
                text.Append(string.Join(" | ", report.Data.Columns.Cast<DataColumn>().Select(c => c.ColumnName))).Append("\r\n");
                foreach (DataRow row in report.Data.Rows)
                    text.Append(string.Join(" | ", row.ItemArray)).Append("\r\n");
            }

            foreach (var sub in report.Subreports)
            {
                text.Append("\r\n[").Append(sub.Key).Append("]\r\n");
                Render(sub.Value, text);
            }
        }
    }
}
