// Stand-in for the Crystal Reports WinForms viewer (CrystalDecisions.Windows.Forms): shows the report's
// title and the data source's rows under the report's field headings, read-only.
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;

namespace CrystalDecisions.Windows.Forms
{
    /// <summary>
    /// Only None exists here; the Crystal Reports enum also has GroupTree and ParameterPanel.
    /// </summary>
    public enum ToolPanelViewType { None }

    public class CrystalReportViewer : UserControl
    {
        readonly Label title = new Label { Dock = DockStyle.Top, Height = 36, Padding = new Padding(6, 0, 0, 0), TextAlign = ContentAlignment.MiddleLeft };
        readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, AutoGenerateColumns = false, RowHeadersVisible = false, BackgroundColor = SystemColors.Window, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells };
        object source;

        public CrystalReportViewer()
        {
            title.Font = new Font(Font.FontFamily, 14f, FontStyle.Bold);
            Controls.Add(grid);
            Controls.Add(title);
        }

        /// <summary>
        /// These are stored and not used here, whereas the Crystal Reports viewer uses them to pick
        /// the view and show its toolbar buttons.
        /// </summary>
        public int ActiveViewIndex { get; set; }
        public bool ShowGroupTreeButton { get; set; }
        public bool ShowParameterPanelButton { get; set; }
        public ToolPanelViewType ToolPanelView { get; set; }

        public object ReportSource
        {
            get => source;
            set { source = value; ShowReport(); }
        }

        public override void Refresh()
        {
            ShowReport();
            base.Refresh();
        }

        void ShowReport()
        {
            var report = source as ReportDocument;
            grid.DataSource = null;
            grid.Columns.Clear();
            title.Text = report?.Title;
            if (report?.Table == null) return;
            foreach (var f in report.Fields)
            {
                var column = new DataGridViewTextBoxColumn { Name = f[0], DataPropertyName = f[0], HeaderText = f.Length > 1 ? f[1] : f[0] };
                if (f.Length > 2) column.DefaultCellStyle.Format = f[2];
                grid.Columns.Add(column);
            }
            grid.DataSource = new DataView(report.Table) { Sort = report.Sort };
        }
    }
}
