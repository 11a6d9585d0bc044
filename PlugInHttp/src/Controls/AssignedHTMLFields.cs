/*
 * AssignedHtmlFields is a WinForms control that edits a list of page fields in a DataGridViewX
 * with five columns: id, an id-capture button, content, a content-edit button and a type combo.
 * SetData converts the list to a DataTable through HtmlRowHelper and copies each table row into
 * grid cells, and GetContentFromDataGrid rebuilds HtmlRowData objects from the cells. The button
 * columns fill a row either from the browser's active element or from an arguments designer
 * dialog. m_ReadOnly is shared by the click handler, the context menu state and the grid's own
 * ReadOnly flag. m_Browser links the grid to the page and must be set before any capture or parse.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using PlugInHttp.DataObjects;
using PlugInHttp.Helper;
using PlugInHttp.Interfaces;
using PlugInHttp.Properties;

namespace PlugInHttp.Controls
{
    /// <summary>
    /// Grid editor for a connection's page fields. SetData loads a list into the grid, and
    /// GetContentFromDataGrid reads it back.
    /// </summary>
    public class AssignedHtmlFields : UserControl
    {
        #region constructor
        /// <summary>
        /// The handlers are attached after InitializeComponent because the grid and menu items are
        /// only created there, and subscribing earlier would dereference null fields.
        /// </summary>
        public AssignedHtmlFields()
        {
            InitializeComponent();
            dataGridViewX1.SelectionChanged += DataGridViewX1_SelectionChanged;
            dataGridViewX1.CellContentClick += DataGridViewX1_CellContentClick;
            toolStripMenuItemAdd.Click += ToolStripMenuItemAdd_Click;
            toolStripMenuItemRemove.Click += ToolStripMenuItemRemove_Click;
        }
        #endregion

        #region Privates
        /// <summary>
        /// This instance is used only for GetDataTable. The username and password id checks are
        /// static calls on HtmlRowHelper.
        /// </summary>
        private readonly HtmlRowHelper htmlRowHelper = new HtmlRowHelper();
        private bool m_ReadOnly;
        /// <summary>
        /// Holds the table built by the last SetData call. In this class it is read only inside
        /// SetData.
        /// </summary>
        private System.Data.DataTable myDataSource;
        /// <summary>
        /// Starts true and is cleared only by SetBrowserControl. No code here sets it back to true.
        /// </summary>
        private bool m_HideCaptureButton = true;
        /// <summary>
        /// Stays null until SetBrowserControl runs. CaptureElement checks it for null, but the id
        /// capture button and ParseDoc call it directly.
        /// </summary>
        private ICustomBrowser m_Browser;

        private System.ComponentModel.IContainer components;
        private DevComponents.DotNetBar.Controls.DataGridViewX dataGridViewX1;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem toolStripMenuItemAdd;
        private ToolStripMenuItem toolStripMenuItemRemove;
        private DataGridViewTextBoxColumn FieldId;
        private DataGridViewButtonColumn CaptureFieldId;
        private DataGridViewTextBoxColumn FieldContent;
        private DataGridViewButtonColumn CaptureFieldValue;
        private DataGridViewComboBoxColumn FieldType;
        #endregion

        #region assignedElementsGrid events
        /// <summary>
        /// For example, if the captured id matches the username list, the row gets that id, the
        /// content %Username% and the element's type. Clicks on text or combo columns do nothing
        /// here.
        /// </summary>
        private void DataGridViewX1_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            DataGridView dgv = (DataGridView)sender;
            // Column indexes follow the AddRange order in InitializeComponent: 1 is CaptureFieldId
            // and 3 is CaptureFieldValue. Reordering the columns there changes which branch runs.
            if (!m_ReadOnly && dgv.Columns[e.ColumnIndex] is DataGridViewButtonColumn)
            {
                // Row index -1 is the header row.
                if (e.RowIndex >= 0)
                {
                    if (e.ColumnIndex == 1)
                    {
                        // SetBrowserControl must have been called first, because m_Browser is null
                        // until then.
                        HtmlRowData newObj = m_Browser.GetActiveElement();
                        if (newObj != null && !string.IsNullOrEmpty(newObj.FieldId))
                        {
                            // The row changes only when the captured element has a non-empty id.
                            // Otherwise all of its cells are left as they were.
                            dgv.Rows[e.RowIndex].Cells["FieldId"].Value = newObj.FieldId;
                            // Both checks run in order, so an id matching both lists ends up with
                            // %Password%. If neither matches, the content is left as it was.
                            if (HtmlRowHelper.IsIdMatchingUsernameIds(newObj.FieldId))
                            {
                                dataGridViewX1.Rows[e.RowIndex].Cells["FieldContent"].Value = "%Username%";
                            }
                            if (HtmlRowHelper.IsIdMatchingPasswordIds(newObj.FieldId))
                            {
                                dataGridViewX1.Rows[e.RowIndex].Cells["FieldContent"].Value = "%Password%";
                            }
                            // The value is stored as the enum name so it matches the combo items
                            // "Input" and "Button".
                            dgv.Rows[e.RowIndex].Cells["FieldType"].Value = newObj.FieldType.ToString();
                        }
                    }
                    else if (e.ColumnIndex == 3)
                    {
                        // An empty cell opens the designer with an empty string.
                        string argStr = string.Empty;
                        if (dgv.Rows[e.RowIndex].Cells["FieldContent"].Value != null)
                        {
                            argStr = dgv.Rows[e.RowIndex].Cells["FieldContent"].Value.ToString();
                        }
                        
                        CloudAdminCommon.Dialogs.ArgumentsDesigner argDialog = new CloudAdminCommon.Dialogs.ArgumentsDesigner(argStr);
                        // If the dialog is cancelled, the cell keeps its previous content.
                        if (argDialog.ShowDialog(this) == DialogResult.OK)
                        {
                            dgv.Rows[e.RowIndex].Cells["FieldContent"].Value = argDialog.Content;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Exposes the inner grid, so callers can change rows and columns without the ReadOnly
        /// checks made in this class.
        /// </summary>
        public DevComponents.DotNetBar.Controls.DataGridViewX DataGrid
        {
            get
            {
                return dataGridViewX1;
            }
        }

        public bool ReadOnly
        {
            get
            {
                return m_ReadOnly;
            }
            set
            {
                m_ReadOnly = value;
                // Refreshes the Add and Remove menu items. It reads ReadOnly, so m_ReadOnly has to
                // be assigned before this call.
                DataGridViewX1_SelectionChanged(null, null);
                // This flag blocks cell editing only. Button clicks are checked against m_ReadOnly
                // separately in the click handler.
                dataGridViewX1.ReadOnly = m_ReadOnly;
            }
        }

        #endregion

        #region assignedElementsGrid and ToolStrip events
        /// <summary>
        /// This handler is also called directly with null arguments from the ReadOnly setter and
        /// from SetData. It reads neither argument.
        /// </summary>
        private void DataGridViewX1_SelectionChanged(object sender, EventArgs e)
        {
            // MultiSelect is off, so at most one row can be selected here.
            toolStripMenuItemRemove.Enabled = !ReadOnly && dataGridViewX1.SelectedRows != null &&
                                              dataGridViewX1.SelectedRows.Count > 0;
            toolStripMenuItemAdd.Enabled = !ReadOnly;
        }

        private void ToolStripMenuItemRemove_Click(object sender, EventArgs e)
        {
            RemoveRow();
        }

        private void ToolStripMenuItemAdd_Click(object sender, EventArgs e)
        {
            AddRow();
        }
        #endregion

        #region public

        /// <summary>
        /// Call this before SetData. SetData hides the capture column only while no browser has
        /// been set.
        /// </summary>
        public void SetBrowserControl(ICustomBrowser browser)
        {
            m_Browser = browser;
            m_HideCaptureButton = false;
        }

        /// <summary>
        /// Replaces every existing row with the given list.
        /// </summary>
        public void SetData(List<HtmlRowData> args)
        {
            // The loop below reads the table's FieldId, FieldContent and FieldType columns by
            // name, so GetDataTable must produce those columns.
            myDataSource = htmlRowHelper.GetDataTable(args);
            // Because the grid was just cleared, index is both the table position and the grid row
            // index. A list of two items fills rows 0 and 1.
            int index = 0;
            dataGridViewX1.Rows.Clear();
            foreach (System.Data.DataRow row in myDataSource.Rows)
            {
                dataGridViewX1.Rows.Add();
                dataGridViewX1.Rows[index].Cells["FieldId"].Value = row["FieldId"];
                dataGridViewX1.Rows[index].Cells["FieldContent"].Value = row["FieldContent"];
                dataGridViewX1.Rows[index].Cells["FieldType"].Value = row["FieldType"];
                // "..." is the caption shown on the button cells.
                dataGridViewX1.Rows[index].Cells["CaptureFieldId"].Value = @"...";
                dataGridViewX1.Rows[index].Cells["CaptureFieldValue"].Value = @"...";
                index += 1;
            }
            // The header texts come from resources and are set again on every call.
            dataGridViewX1.Columns["FieldId"].HeaderText = Resources.Html_FieldId;
            dataGridViewX1.Columns["FieldContent"].HeaderText = Resources.Html_FieldContent;
            dataGridViewX1.Columns["FieldType"].HeaderText = Resources.Html_FieldType;
            // Only the id capture needs the browser. The value button opens the arguments
            // designer, so it stays visible.
            if (m_HideCaptureButton)
            {
                dataGridViewX1.Columns["CaptureFieldId"].Visible = false;
            }
            // Clearing and refilling the rows can change the selection, so the menu state is
            // computed again here.
            DataGridViewX1_SelectionChanged(null, null);
        }

        public void AddRow()
        {
            // A new row has null id, content and type cells until they are edited.
            // GetContentFromDataGrid reads these as empty strings and the default enum type.
            dataGridViewX1.Rows.Add();
            // AllowUserToAddRows is off, so there is no placeholder row and Count - 1 is the row
            // just added.
            dataGridViewX1.Rows[dataGridViewX1.Rows.Count - 1].Cells["CaptureFieldId"].Value = @"...";
            dataGridViewX1.Rows[dataGridViewX1.Rows.Count - 1].Cells["CaptureFieldValue"].Value = @"...";
        }

        public void RemoveRow()
        {
            // When no row is selected, nothing is removed.
            foreach (DataGridViewRow selRow in dataGridViewX1.SelectedRows)
            {
                dataGridViewX1.Rows.RemoveAt(selRow.Index);
            }
        }

        /// <summary>
        /// Returns without any change when no browser has been set or the browser reports no active
        /// element.
        /// </summary>
        public void CaptureElement()
        {
            // The captured id is written only when a TextBox inside this control is active;
            // otherwise it is discarded.
            HtmlRowData activeElement = m_Browser != null ? m_Browser.GetActiveElement() : null;
            if (activeElement == null)
            {
                return;
            }
            string captureFieldId = activeElement.FieldId;
            if (ActiveControl is TextBox)
            {
                ((TextBox)ActiveControl).Text = captureFieldId;
            }
        }

        /// <summary>
        /// Asks the browser for the username and password field ids and the submit button id. It
        /// then reads the ids already in the grid and hands all three to the helper, which fills
        /// the grid. A browser must be set first.
        /// </summary>
        public void ParseDoc()
        {
            List<string> fieldIds = m_Browser.GetUsernamePwdFieldsFromDocument();
            string submitId = m_Browser.GetSubmitButtonFromDocument();

            ParseDocHelper parser = new ParseDocHelper();
            List<string> assignedFields = parser.ReadFieldIdsFromList(dataGridViewX1);
            parser.FillDataGridWithFieldNames(dataGridViewX1, fieldIds, submitId, assignedFields);
        }

        /// <summary>
        /// Builds one entry per grid row in display order. For example, a row with id "user", an
        /// empty content cell and type "Button" gives FieldId "user", FieldContent "" and FieldType
        /// Button.
        /// </summary>
        public List<HtmlRowData> GetContentFromDataGrid()
        {
            List<HtmlRowData> list = new List<HtmlRowData>();
            foreach (DataGridViewRow row in dataGridViewX1.Rows)
            {
                HtmlRowData newData = new HtmlRowData();
                try
                {
                    // An untouched cell has a null Value. The resulting exception is caught and
                    // turned into an empty string.
                    newData.FieldId = row.Cells["FieldId"].Value.ToString();
                }
                catch (Exception)
                {
                    newData.FieldId = string.Empty;
                }
                try
                {
                    newData.FieldContent = row.Cells["FieldContent"].Value.ToString();
                }
                catch (Exception)
                {
                    newData.FieldContent = string.Empty;
                }
                try
                {
                    // A missing or unknown type leaves FieldType at its enum default.
                    newData.FieldType = (HtmlRowType)Enum.Parse(typeof(HtmlRowType), row.Cells["FieldType"].Value.ToString());
                }
                catch (Exception)
                {
                }
                // Each row is added even when all of its cells are empty, so the list count always
                // equals the grid row count.
                list.Add(newData);
            }
            return list;
        }

        #endregion

        #region designer

        /// <summary>
        /// The components container owns the context menu because the menu is constructed with it,
        /// so disposing the container also releases the menu.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the grid, its columns and the Add and Remove context menu. BeginInit/EndInit and
        /// SuspendLayout/ResumeLayout bracket the setup so that layout runs once at the end. The
        /// grid is docked to fill the whole control.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            DataGridViewCellStyle cellStyle = new DataGridViewCellStyle();
            dataGridViewX1 = new DevComponents.DotNetBar.Controls.DataGridViewX();
            FieldId = new DataGridViewTextBoxColumn();
            CaptureFieldId = new DataGridViewButtonColumn();
            FieldContent = new DataGridViewTextBoxColumn();
            CaptureFieldValue = new DataGridViewButtonColumn();
            FieldType = new DataGridViewComboBoxColumn();
            contextMenuStrip1 = new ContextMenuStrip(components);
            toolStripMenuItemAdd = new ToolStripMenuItem();
            toolStripMenuItemRemove = new ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)dataGridViewX1).BeginInit();
            contextMenuStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // dataGridViewX1
            // 
            dataGridViewX1.AllowUserToAddRows = false;
            dataGridViewX1.AllowUserToDeleteRows = false;
            dataGridViewX1.AllowUserToResizeRows = false;
            dataGridViewX1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewX1.Columns.AddRange(new DataGridViewColumn[] { FieldId, CaptureFieldId, FieldContent, CaptureFieldValue, FieldType });
            dataGridViewX1.ContextMenuStrip = contextMenuStrip1;
            cellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            cellStyle.BackColor = SystemColors.Window;
            cellStyle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            cellStyle.ForeColor = SystemColors.ControlText;
            cellStyle.SelectionBackColor = SystemColors.Highlight;
            cellStyle.SelectionForeColor = SystemColors.ControlText;
            cellStyle.WrapMode = DataGridViewTriState.False;
            dataGridViewX1.DefaultCellStyle = cellStyle;
            dataGridViewX1.Dock = DockStyle.Fill;
            dataGridViewX1.GridColor = Color.FromArgb(208, 215, 229);
            dataGridViewX1.HighlightSelectedColumnHeaders = false;
            dataGridViewX1.Location = new Point(0, 0);
            dataGridViewX1.MultiSelect = false;
            dataGridViewX1.Name = "dataGridViewX1";
            dataGridViewX1.RowHeadersWidth = 20;
            dataGridViewX1.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dataGridViewX1.Size = new Size(656, 347);
            dataGridViewX1.TabIndex = 9;
            // 
            // FieldId
            // 
            FieldId.HeaderText = "FieldId";
            FieldId.Name = "FieldId";
            FieldId.Width = 200;
            // 
            // CaptureFieldId
            // 
            CaptureFieldId.HeaderText = "";
            CaptureFieldId.Name = "CaptureFieldId";
            CaptureFieldId.ReadOnly = true;
            CaptureFieldId.Resizable = DataGridViewTriState.False;
            CaptureFieldId.Width = 30;
            // 
            // FieldContent
            // 
            FieldContent.HeaderText = "FieldContent";
            FieldContent.Name = "FieldContent";
            FieldContent.Width = 200;
            // 
            // CaptureFieldValue
            // 
            CaptureFieldValue.HeaderText = "";
            CaptureFieldValue.Name = "CaptureFieldValue";
            CaptureFieldValue.ReadOnly = true;
            CaptureFieldValue.Resizable = DataGridViewTriState.False;
            CaptureFieldValue.Width = 30;
            // 
            // FieldType
            // 
            FieldType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            FieldType.HeaderText = "FieldType";
            FieldType.Items.AddRange(new object[] { "Input", "Button" });
            FieldType.Name = "FieldType";
            FieldType.Resizable = DataGridViewTriState.True;
            // 
            // contextMenuStrip1
            // 
            contextMenuStrip1.Items.AddRange(new ToolStripItem[] { toolStripMenuItemAdd, toolStripMenuItemRemove });
            contextMenuStrip1.Name = "contextMenuStrip1";
            contextMenuStrip1.Size = new Size(118, 48);
            // 
            // toolStripMenuItemAdd
            // 
            toolStripMenuItemAdd.Name = "toolStripMenuItemAdd";
            toolStripMenuItemAdd.Size = new Size(117, 22);
            toolStripMenuItemAdd.Text = "Add";
            // 
            // toolStripMenuItemRemove
            // 
            toolStripMenuItemRemove.Name = "toolStripMenuItemRemove";
            toolStripMenuItemRemove.Size = new Size(117, 22);
            toolStripMenuItemRemove.Text = "Remove";
            // 
            // AssignedHtmlFields
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(dataGridViewX1);
            Name = "AssignedHtmlFields";
            Size = new Size(656, 347);
            ((System.ComponentModel.ISupportInitialize)dataGridViewX1).EndInit();
            contextMenuStrip1.ResumeLayout(false);
            ResumeLayout(false);
        }

        #endregion
    }
}
