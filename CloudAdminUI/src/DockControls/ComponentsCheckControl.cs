/*
 * Gathers component check results and shows them in a read-only grid, one row per result with
 * category, status, details and, where a result offers one, a fix button. RefreshData builds the
 * list from the display checks first, then from each plug-in that implements
 * IPlugInComponentCheck; an exception a plug-in throws becomes an Error row for that plug-in. The
 * list is kept in Results, which the text copy reads, and each grid row carries its result in Tag
 * for the fix button. RefreshData runs on load, when the check button is pressed and after a fix
 * has run.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CommonUIHelper.MultiMonitor;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// The components check: the display setup and each plug-in's checks (IPlugInComponentCheck)
    /// with their result; a check that offers a fix shows its button. The list can be copied as
    /// text or as a picture.
    /// </summary>
    public class ComponentsCheckControl : UserControl, IFloatExtension
    {
        /// <summary>
        /// AutoGenerateColumns is off: the four columns are added in the constructor, and
        /// RefreshData fills rows by position in that column order.
        /// </summary>
        private readonly DataGridViewX m_Grid = new DataGridViewX { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false, AutoGenerateColumns = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect };

        public ComponentsCheckControl()
        {
            FlowLayoutPanel toolbar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            ButtonX check = new ButtonX { Text = Properties.Resources.ButtonExecuteComponentsCheck.Replace("_", string.Empty), AutoSize = true };
            ButtonX copyText = new ButtonX { Text = Properties.Resources.ButtonCopyComponentCheckText.Replace("_", string.Empty), AutoSize = true };
            ButtonX copyImage = new ButtonX { Text = Properties.Resources.ButtonCopyComponentCheckImage.Replace("_", string.Empty), AutoSize = true };
            toolbar.Controls.Add(check);
            toolbar.Controls.Add(copyText);
            toolbar.Controls.Add(copyImage);
            // Column names matter: Grid_CellContentClick recognises the fix column by its name
            // "Fix".
            m_Grid.Columns.Add(new DataGridViewTextBoxColumn { Name = "Category", HeaderText = Properties.Resources.ComponentsCheck_MainCategory, Width = 180 });
            m_Grid.Columns.Add(new DataGridViewTextBoxColumn { Name = "Result", HeaderText = Properties.Resources.SecurityLog_ColumnStatus, Width = 70 });
            m_Grid.Columns.Add(new DataGridViewTextBoxColumn { Name = "Text", HeaderText = Properties.Resources.Logbook_Details, AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill });
            // A button column; rows without a fix get empty button text.
            m_Grid.Columns.Add(new DataGridViewButtonColumn { Name = "Fix", HeaderText = string.Empty, Width = 120 });
            // The fill grid is added before the top toolbar, so the toolbar is docked first and
            // the grid takes the remaining space.
            Controls.Add(m_Grid);
            Controls.Add(toolbar);

            check.Click += (s, e) => RefreshData();
            // Copies Results rather than the grid cells, one tab-separated line per result.
            copyText.Click += (s, e) => Clipboard.SetText(ResultText());
            copyImage.Click += (s, e) =>
            {
                // Width and height are kept at 1 or more because a Bitmap cannot be created with a
                // zero size, for example before the grid has been laid out.
                using (Bitmap picture = new Bitmap(Math.Max(m_Grid.Width, 1), Math.Max(m_Grid.Height, 1)))
                {
                    // Draws the grid as it appears at its current size, so rows scrolled out of
                    // view are not in the picture.
                    m_Grid.DrawToBitmap(picture, new Rectangle(Point.Empty, picture.Size));
                    Clipboard.SetImage(picture);
                }
            };
            m_Grid.CellContentClick += Grid_CellContentClick;
        }

        public Icon FloatWindowIcon { get; set; }

        /// <summary>The results of the last check.</summary>
        public List<ComponentCheckData> Results { get; private set; } = new List<ComponentCheckData>();

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // The first check runs when the control loads, not in the constructor.
            RefreshData();
        }

        /// <summary>Runs every check again and lists the results.</summary>
        public void RefreshData()
        {
            // The wait cursor covers the whole run, because the plug-in checks execute
            // synchronously on the calling thread.
            Cursor = Cursors.WaitCursor;
            // The display rows come first, and the list they return is extended in place.
            List<ComponentCheckData> results = DisplayChecks();
            foreach (IPlugIn plugIn in PlugInAccessor.PlugIns)
            {
                IPlugInComponentCheck check = plugIn as IPlugInComponentCheck;
                if (check == null)
                    continue;
                try
                {
                    // A null return from a check counts as no results.
                    results.AddRange(check.ExecuteCheck() ?? new List<ComponentCheckData>());
                }
                catch (Exception ex)
                {
                    // A failing check becomes one Error row, under the plug-in's name and with the
                    // exception message, and the remaining plug-ins still run.
                    results.Add(new ComponentCheckData { Category = plugIn.GetPlugInName, Result = ComponentCheckResult.Error, Text = ex.Message });
                }
            }
            // Results is replaced as a whole before the grid is refilled, so the text copy matches
            // the rows shown.
            Results = results;

            m_Grid.Rows.Clear();
            foreach (ComponentCheckData data in results)
            {
                // Values go in column order; the fix column gets FixButtonText only when
                // ShowFixButton is set.
                int row = m_Grid.Rows.Add(data.Category, data.Result.ToString(), data.Text, data.ShowFixButton ? data.FixButtonText : string.Empty);
                // Tag keeps the result so the fix handler can reach its FixButtonClick.
                m_Grid.Rows[row].Tag = data;
                // Error rows are dark red, Warning rows dark orange, and any other result black.
                m_Grid.Rows[row].DefaultCellStyle.ForeColor = data.Result == ComponentCheckResult.Error ? Color.DarkRed : data.Result == ComponentCheckResult.Warning ? Color.DarkOrange : Color.Black;
            }
            Cursor = Cursors.Default;
        }

        /// <summary>The monitors and whether a connection can span them.</summary>
        private static List<ComponentCheckData> DisplayChecks()
        {
            string category = Properties.Resources.ComponentsCheck_DisplaySetup;
            List<ComponentCheckData> results = new List<ComponentCheckData>();
            Rectangle overall = Rectangle.Empty;
            foreach (Screen screen in Screen.AllScreens)
            {
                // The first screen's bounds replace the empty rectangle and each later screen is
                // united in. Example: two 1920x1080 screens side by side at (0,0) and (1920,0)
                // give 3840x1080 at (0,0).
                overall = overall.IsEmpty ? screen.Bounds : Rectangle.Union(overall, screen.Bounds);
                results.Add(new ComponentCheckData
                {
                    Category = category,
                    Result = ComponentCheckResult.OK,
                    Text = string.Format("{0}: {1}: {2}x{3}, {4}: {5}, {6}: {7} bit, {8}: {9}",
                        screen.DeviceName,
                        Properties.Resources.ComponentsCheck_Display_MonitorResolution, screen.Bounds.Width, screen.Bounds.Height,
                        Properties.Resources.ComponentsCheck_Display_MonitorWorkArea, screen.WorkingArea,
                        Properties.Resources.ComponentsCheck_Display_MonitorColorDepth, screen.BitsPerPixel,
                        Properties.Resources.ComponentsCheck_Display_MonitorIsPrimary, screen.Primary ? Properties.Resources.ComponentsCheck_Display_Yes : Properties.Resources.ComponentsCheck_Display_No)
                });
            }
            bool symmetric = MonitorTools.SymetricMonitorSetup();
            // The summary row is inserted at index 0, so it heads the per-monitor rows; its result
            // is Warning when the monitor setup is not symmetric.
            results.Insert(0, new ComponentCheckData
            {
                Category = category,
                Result = symmetric ? ComponentCheckResult.OK : ComponentCheckResult.Warning,
                Text = string.Format("{0}: {1}, {2}: {3}, {4}: {5}",
                    Properties.Resources.ComponentsCheck_Display_TotalMonitors, MonitorTools.GetMonitorCount(),
                    Properties.Resources.ComponentsCheck_Display_OverallBounds, overall,
                    Properties.Resources.ComponentsCheck_Display_SymetricMonitorSetup, symmetric ? Properties.Resources.ComponentsCheck_Display_Yes : Properties.Resources.ComponentsCheck_Display_No)
            });
            return results;
        }

        private string ResultText()
        {
            StringBuilder text = new StringBuilder();
            foreach (ComponentCheckData data in Results)
                text.AppendLine(data.Category + "\t" + data.Result + "\t" + data.Text);
            return text.ToString();
        }

        private void Grid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // Ignores header clicks (row index -1) and clicks in any column other than the fix
            // column.
            if (e.RowIndex < 0 || m_Grid.Columns[e.ColumnIndex].Name != "Fix")
                return;
            ComponentCheckData data = (ComponentCheckData)m_Grid.Rows[e.RowIndex].Tag;
            // A row without a fix or without a handler does nothing when clicked.
            if (data.ShowFixButton && data.FixButtonClick != null)
            {
                // the checks tell their fixes apart by the text of the button that was pressed
                using (ButtonX button = new ButtonX { Text = data.FixButtonText })
                    data.FixButtonClick(button, EventArgs.Empty);
                // Runs every check again, so the grid shows the state after the fix.
                RefreshData();
            }
        }
    }
}
