namespace CloudAdminUI.DockControls
{
    partial class ComputerLogControl
    {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.buttonXUpdateLog = new DevComponents.DotNetBar.ButtonX();
            this.buttonXAddLog = new DevComponents.DotNetBar.ButtonX();
            this.textBoxLogText = new System.Windows.Forms.TextBox();
            this.labelLogText = new System.Windows.Forms.Label();
            this.dataGridViewX1 = new DevComponents.DotNetBar.Controls.DataGridViewX();
            this.bar1 = new DevComponents.DotNetBar.Bar();
            this.labelItemCurrentItem = new DevComponents.DotNetBar.LabelItem();
            this.textBoxItemCurrent = new DevComponents.DotNetBar.TextBoxItem();
            this.buttonItemFilter = new DevComponents.DotNetBar.ButtonItem();
            this.commandFilter = new DevComponents.DotNetBar.Command(this.components);
            this.buttonItemSaveFilter = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemRefresh = new DevComponents.DotNetBar.ButtonItem();
            this.commandRefresh = new DevComponents.DotNetBar.Command(this.components);
            this.buttonItemDeleteSelected = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemDeleteAll = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItemExport = new DevComponents.DotNetBar.ButtonItem();
            this.panelEx2 = new DevComponents.DotNetBar.PanelEx();
            this.checkBoxXTo = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxXFrom = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelUser = new System.Windows.Forms.Label();
            this.labelDetails = new System.Windows.Forms.Label();
            this.dateTimePickerTo = new System.Windows.Forms.DateTimePicker();
            this.dateTimePickerFrom = new System.Windows.Forms.DateTimePicker();
            this.textBoxDetails = new System.Windows.Forms.TextBox();
            this.textBoxUser = new System.Windows.Forms.TextBox();
            this.panelEx1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewX1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).BeginInit();
            this.panelEx2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.buttonXUpdateLog);
            this.panelEx1.Controls.Add(this.buttonXAddLog);
            this.panelEx1.Controls.Add(this.textBoxLogText);
            this.panelEx1.Controls.Add(this.labelLogText);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelEx1.Location = new System.Drawing.Point(0, 82);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(664, 73);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 1;
            // 
            // buttonXUpdateLog
            // 
            this.buttonXUpdateLog.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXUpdateLog.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue;
            this.buttonXUpdateLog.Location = new System.Drawing.Point(542, 44);
            this.buttonXUpdateLog.Name = "buttonXUpdateLog";
            this.buttonXUpdateLog.Size = new System.Drawing.Size(100, 23);
            this.buttonXUpdateLog.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.buttonXUpdateLog.TabIndex = 3;
            this.buttonXUpdateLog.Text = "Update log";
            this.buttonXUpdateLog.Click += new System.EventHandler(this.buttonXUpdateLog_Click);
            // 
            // buttonXAddLog
            // 
            this.buttonXAddLog.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXAddLog.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue;
            this.buttonXAddLog.Location = new System.Drawing.Point(541, 8);
            this.buttonXAddLog.Name = "buttonXAddLog";
            this.buttonXAddLog.Size = new System.Drawing.Size(100, 23);
            this.buttonXAddLog.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.buttonXAddLog.TabIndex = 2;
            this.buttonXAddLog.Text = "Add log";
            this.buttonXAddLog.Click += new System.EventHandler(this.buttonXAddLog_Click);
            // 
            // textBoxLogText
            // 
            this.textBoxLogText.Location = new System.Drawing.Point(117, 9);
            this.textBoxLogText.Multiline = true;
            this.textBoxLogText.Name = "textBoxLogText";
            this.textBoxLogText.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxLogText.Size = new System.Drawing.Size(418, 58);
            this.textBoxLogText.TabIndex = 1;
            this.textBoxLogText.TextChanged += new System.EventHandler(this.textBoxLogText_TextChanged);
            // 
            // labelLogText
            // 
            this.labelLogText.AutoSize = true;
            this.labelLogText.Location = new System.Drawing.Point(4, 12);
            this.labelLogText.Name = "labelLogText";
            this.labelLogText.Size = new System.Drawing.Size(66, 13);
            this.labelLogText.TabIndex = 0;
            this.labelLogText.Text = "New log text";
            // 
            // dataGridViewX1
            // 
            this.dataGridViewX1.AllowUserToAddRows = false;
            this.dataGridViewX1.AllowUserToDeleteRows = false;
            this.dataGridViewX1.AllowUserToOrderColumns = true;
            this.dataGridViewX1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewX1.DefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridViewX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridViewX1.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(170)))), ((int)(((byte)(170)))), ((int)(((byte)(170)))));
            this.dataGridViewX1.HighlightSelectedColumnHeaders = false;
            this.dataGridViewX1.Location = new System.Drawing.Point(0, 155);
            this.dataGridViewX1.Name = "dataGridViewX1";
            this.dataGridViewX1.ReadOnly = true;
            this.dataGridViewX1.RowHeadersWidth = 20;
            this.dataGridViewX1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridViewX1.Size = new System.Drawing.Size(664, 223);
            this.dataGridViewX1.TabIndex = 2;
            // 
            // bar1
            // 
            this.bar1.AntiAlias = true;
            this.bar1.Dock = System.Windows.Forms.DockStyle.Top;
            this.bar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.labelItemCurrentItem,
            this.textBoxItemCurrent,
            this.buttonItemFilter,
            this.buttonItemRefresh,
            this.buttonItemDeleteSelected,
            this.buttonItemDeleteAll,
            this.buttonItemExport});
            this.bar1.Location = new System.Drawing.Point(0, 0);
            this.bar1.Name = "bar1";
            this.bar1.Size = new System.Drawing.Size(664, 25);
            this.bar1.Stretch = true;
            this.bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.bar1.TabIndex = 7;
            this.bar1.TabStop = false;
            this.bar1.Text = "bar1";
            // 
            // labelItemCurrentItem
            // 
            this.labelItemCurrentItem.Name = "labelItemCurrentItem";
            this.labelItemCurrentItem.Text = "Current Item";
            // 
            // textBoxItemCurrent
            // 
            this.textBoxItemCurrent.Enabled = false;
            this.textBoxItemCurrent.Name = "textBoxItemCurrent";
            this.textBoxItemCurrent.TextBoxWidth = 180;
            this.textBoxItemCurrent.WatermarkColor = System.Drawing.SystemColors.GrayText;
            // 
            // buttonItemFilter
            // 
            this.buttonItemFilter.BeginGroup = true;
            this.buttonItemFilter.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.buttonItemFilter.Command = this.commandFilter;
            this.buttonItemFilter.Name = "buttonItemFilter";
            this.buttonItemFilter.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemSaveFilter});
            this.buttonItemFilter.Text = "Filter";
            // 
            // commandFilter
            // 
            this.commandFilter.Name = "commandFilter";
            this.commandFilter.Executed += new System.EventHandler(this.commandFilter_Executed);
            // 
            // buttonItemSaveFilter
            // 
            this.buttonItemSaveFilter.AutoCheckOnClick = true;
            this.buttonItemSaveFilter.Name = "buttonItemSaveFilter";
            this.buttonItemSaveFilter.Text = "Save Filter";
            // 
            // buttonItemRefresh
            // 
            this.buttonItemRefresh.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.buttonItemRefresh.Command = this.commandRefresh;
            this.buttonItemRefresh.Name = "buttonItemRefresh";
            this.buttonItemRefresh.Text = "Refresh";
            // 
            // commandRefresh
            // 
            this.commandRefresh.Name = "commandRefresh";
            this.commandRefresh.Executed += new System.EventHandler(this.commandRefresh_Executed);
            // 
            // buttonItemDeleteSelected
            // 
            this.buttonItemDeleteSelected.BeginGroup = true;
            this.buttonItemDeleteSelected.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.buttonItemDeleteSelected.Name = "buttonItemDeleteSelected";
            this.buttonItemDeleteSelected.Text = "Delete selected";
            this.buttonItemDeleteSelected.Click += new System.EventHandler(this.buttonItemDeleteSelected_Click);
            // 
            // buttonItemDeleteAll
            // 
            this.buttonItemDeleteAll.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.buttonItemDeleteAll.Name = "buttonItemDeleteAll";
            this.buttonItemDeleteAll.Text = "Delete all";
            this.buttonItemDeleteAll.Click += new System.EventHandler(this.buttonItemDeleteAll_Click);
            // 
            // buttonItemExport
            // 
            this.buttonItemExport.BeginGroup = true;
            this.buttonItemExport.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.buttonItemExport.Name = "buttonItemExport";
            this.buttonItemExport.Text = "Export";
            this.buttonItemExport.Click += new System.EventHandler(this.buttonItemExport_Click);
            // 
            // panelEx2
            // 
            this.panelEx2.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx2.Controls.Add(this.checkBoxXTo);
            this.panelEx2.Controls.Add(this.checkBoxXFrom);
            this.panelEx2.Controls.Add(this.labelUser);
            this.panelEx2.Controls.Add(this.labelDetails);
            this.panelEx2.Controls.Add(this.dateTimePickerTo);
            this.panelEx2.Controls.Add(this.dateTimePickerFrom);
            this.panelEx2.Controls.Add(this.textBoxDetails);
            this.panelEx2.Controls.Add(this.textBoxUser);
            this.panelEx2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelEx2.Location = new System.Drawing.Point(0, 25);
            this.panelEx2.Name = "panelEx2";
            this.panelEx2.Size = new System.Drawing.Size(664, 57);
            this.panelEx2.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx2.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx2.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx2.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx2.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx2.Style.GradientAngle = 90;
            this.panelEx2.TabIndex = 0;
            // 
            // checkBoxXTo
            // 
            this.checkBoxXTo.AutoSize = true;
            // 
            // 
            // 
            this.checkBoxXTo.BackgroundStyle.Class = "";
            this.checkBoxXTo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXTo.Location = new System.Drawing.Point(7, 32);
            this.checkBoxXTo.Name = "checkBoxXTo";
            this.checkBoxXTo.Size = new System.Drawing.Size(35, 15);
            this.checkBoxXTo.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.checkBoxXTo.TabIndex = 2;
            this.checkBoxXTo.Text = "To";
            this.checkBoxXTo.CheckedChanged += new System.EventHandler(this.checkBoxXTo_CheckedChanged);
            // 
            // checkBoxXFrom
            // 
            this.checkBoxXFrom.AutoSize = true;
            // 
            // 
            // 
            this.checkBoxXFrom.BackgroundStyle.Class = "";
            this.checkBoxXFrom.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXFrom.Location = new System.Drawing.Point(6, 9);
            this.checkBoxXFrom.Name = "checkBoxXFrom";
            this.checkBoxXFrom.Size = new System.Drawing.Size(48, 15);
            this.checkBoxXFrom.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.checkBoxXFrom.TabIndex = 0;
            this.checkBoxXFrom.Text = "From";
            this.checkBoxXFrom.CheckedChanged += new System.EventHandler(this.checkBoxXFrom_CheckedChanged);
            // 
            // labelUser
            // 
            this.labelUser.AutoSize = true;
            this.labelUser.Location = new System.Drawing.Point(182, 11);
            this.labelUser.Name = "labelUser";
            this.labelUser.Size = new System.Drawing.Size(29, 13);
            this.labelUser.TabIndex = 4;
            this.labelUser.Text = "User";
            // 
            // labelDetails
            // 
            this.labelDetails.AutoSize = true;
            this.labelDetails.Location = new System.Drawing.Point(182, 34);
            this.labelDetails.Name = "labelDetails";
            this.labelDetails.Size = new System.Drawing.Size(39, 13);
            this.labelDetails.TabIndex = 6;
            this.labelDetails.Text = "Details";
            // 
            // dateTimePickerTo
            // 
            this.dateTimePickerTo.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dateTimePickerTo.Location = new System.Drawing.Point(68, 31);
            this.dateTimePickerTo.Name = "dateTimePickerTo";
            this.dateTimePickerTo.Size = new System.Drawing.Size(96, 20);
            this.dateTimePickerTo.TabIndex = 3;
            this.dateTimePickerTo.ValueChanged += new System.EventHandler(this.dateTimePickerTo_ValueChanged);
            // 
            // dateTimePickerFrom
            // 
            this.dateTimePickerFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dateTimePickerFrom.Location = new System.Drawing.Point(68, 7);
            this.dateTimePickerFrom.Name = "dateTimePickerFrom";
            this.dateTimePickerFrom.Size = new System.Drawing.Size(96, 20);
            this.dateTimePickerFrom.TabIndex = 1;
            this.dateTimePickerFrom.ValueChanged += new System.EventHandler(this.dateTimePickerFrom_ValueChanged);
            // 
            // textBoxDetails
            // 
            this.textBoxDetails.Location = new System.Drawing.Point(274, 31);
            this.textBoxDetails.Name = "textBoxDetails";
            this.textBoxDetails.Size = new System.Drawing.Size(259, 20);
            this.textBoxDetails.TabIndex = 7;
            this.textBoxDetails.TextChanged += new System.EventHandler(this.textBoxDetails_TextChanged);
            // 
            // textBoxUser
            // 
            this.textBoxUser.Location = new System.Drawing.Point(274, 7);
            this.textBoxUser.Name = "textBoxUser";
            this.textBoxUser.Size = new System.Drawing.Size(259, 20);
            this.textBoxUser.TabIndex = 5;
            this.textBoxUser.TextChanged += new System.EventHandler(this.textBoxUser_TextChanged);
            // 
            // ComputerLogControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dataGridViewX1);
            this.Controls.Add(this.panelEx1);
            this.Controls.Add(this.panelEx2);
            this.Controls.Add(this.bar1);
            this.Name = "ComputerLogControl";
            this.Size = new System.Drawing.Size(664, 378);
            this.panelEx1.ResumeLayout(false);
            this.panelEx1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewX1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bar1)).EndInit();
            this.panelEx2.ResumeLayout(false);
            this.panelEx2.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.PanelEx panelEx1;
        private DevComponents.DotNetBar.Controls.DataGridViewX dataGridViewX1;
        private DevComponents.DotNetBar.ButtonX buttonXAddLog;
        private System.Windows.Forms.TextBox textBoxLogText;
        private System.Windows.Forms.Label labelLogText;
        private DevComponents.DotNetBar.Bar bar1;
        private DevComponents.DotNetBar.LabelItem labelItemCurrentItem;
        private DevComponents.DotNetBar.TextBoxItem textBoxItemCurrent;
        private DevComponents.DotNetBar.ButtonItem buttonItemDeleteSelected;
        private DevComponents.DotNetBar.ButtonItem buttonItemDeleteAll;
        private DevComponents.DotNetBar.ButtonX buttonXUpdateLog;
        private DevComponents.DotNetBar.ButtonItem buttonItemExport;
        private DevComponents.DotNetBar.ButtonItem buttonItemFilter;
        private DevComponents.DotNetBar.ButtonItem buttonItemRefresh;
        private DevComponents.DotNetBar.PanelEx panelEx2;
        private System.Windows.Forms.Label labelUser;
        private System.Windows.Forms.Label labelDetails;
        private System.Windows.Forms.DateTimePicker dateTimePickerTo;
        private System.Windows.Forms.DateTimePicker dateTimePickerFrom;
        private System.Windows.Forms.TextBox textBoxDetails;
        private System.Windows.Forms.TextBox textBoxUser;
        private DevComponents.DotNetBar.Command commandFilter;
        private DevComponents.DotNetBar.Command commandRefresh;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXTo;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXFrom;
        private DevComponents.DotNetBar.ButtonItem buttonItemSaveFilter;

    }
}
