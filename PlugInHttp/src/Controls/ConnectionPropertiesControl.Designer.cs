namespace PlugInHttp.Controls
{
    partial class ConnectionPropertiesControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelXFormBasedAssignments = new DevComponents.DotNetBar.LabelX();
            this.checkBoxSubmit = new System.Windows.Forms.CheckBox();
            this.comboBoxExAuthentication = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelAuthentication = new System.Windows.Forms.Label();
            this.checkBoxIgnoreSecurityCert = new System.Windows.Forms.CheckBox();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.checkBoxStandardBrowser = new System.Windows.Forms.CheckBox();
            this.labelCustomBrowser = new System.Windows.Forms.Label();
            this.comboBoxExBrowser = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelAssignedFields = new System.Windows.Forms.Label();
            this.buttonParseDoc = new System.Windows.Forms.Button();
            this.labelReadDoc = new System.Windows.Forms.Label();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.toolStripMenuItemAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemRemove = new System.Windows.Forms.ToolStripMenuItem();
            this.tableLayoutPanel1.SuspendLayout();
            this.contextMenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 195F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelXFormBasedAssignments, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSubmit, 1, 9);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExAuthentication, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelAuthentication, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxIgnoreSecurityCert, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxStandardBrowser, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelCustomBrowser, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExBrowser, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelAssignedFields, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.buttonParseDoc, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.labelReadDoc, 2, 8);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 11;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(618, 415);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 16;
            this.checkBoxX4.Tag = "MultiEdit:HttpIgnoreCert";
            this.checkBoxX4.Visible = false;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 92);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 15;
            this.checkBoxX3.Tag = "MultiEdit:HttpAuth";
            this.checkBoxX3.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 14;
            this.checkBoxX1.Tag = "MultiEdit:HttpCustomBrowser";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 13;
            this.checkBoxX2.Tag = "MultiEdit:HttpUseStandardBrowser";
            this.checkBoxX2.Visible = false;
            // 
            // labelXFormBasedAssignments
            // 
            this.labelXFormBasedAssignments.BackgroundStyle.Class = "";
            this.labelXFormBasedAssignments.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXFormBasedAssignments, 3);
            this.labelXFormBasedAssignments.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXFormBasedAssignments.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXFormBasedAssignments.Location = new System.Drawing.Point(3, 146);
            this.labelXFormBasedAssignments.Name = "labelXFormBasedAssignments";
            this.labelXFormBasedAssignments.Size = new System.Drawing.Size(582, 29);
            this.labelXFormBasedAssignments.TabIndex = 10;
            this.labelXFormBasedAssignments.Text = "Form Based Assignments";
            // 
            // checkBoxSubmit
            // 
            this.checkBoxSubmit.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxSubmit, 2);
            this.checkBoxSubmit.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSubmit.Location = new System.Drawing.Point(28, 335);
            this.checkBoxSubmit.Name = "checkBoxSubmit";
            this.checkBoxSubmit.Size = new System.Drawing.Size(557, 21);
            this.checkBoxSubmit.TabIndex = 6;
            this.checkBoxSubmit.Text = "Auto Submit username/password input";
            this.checkBoxSubmit.UseVisualStyleBackColor = true;
            // 
            // comboBoxExAuthentication
            // 
            this.comboBoxExAuthentication.DisplayMember = "Value";
            this.comboBoxExAuthentication.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExAuthentication.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExAuthentication.FormattingEnabled = true;
            this.comboBoxExAuthentication.ItemHeight = 14;
            this.comboBoxExAuthentication.Location = new System.Drawing.Point(223, 92);
            this.comboBoxExAuthentication.Name = "comboBoxExAuthentication";
            this.comboBoxExAuthentication.Size = new System.Drawing.Size(362, 20);
            this.comboBoxExAuthentication.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExAuthentication.TabIndex = 5;
            this.comboBoxExAuthentication.ValueMember = "Key";
            // 
            // labelAuthentication
            // 
            this.labelAuthentication.AutoSize = true;
            this.labelAuthentication.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelAuthentication.Location = new System.Drawing.Point(28, 89);
            this.labelAuthentication.Name = "labelAuthentication";
            this.labelAuthentication.Size = new System.Drawing.Size(189, 27);
            this.labelAuthentication.TabIndex = 4;
            this.labelAuthentication.Text = "Authentication";
            this.labelAuthentication.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxIgnoreSecurityCert
            // 
            this.checkBoxIgnoreSecurityCert.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxIgnoreSecurityCert, 3);
            this.checkBoxIgnoreSecurityCert.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxIgnoreSecurityCert.Location = new System.Drawing.Point(28, 119);
            this.checkBoxIgnoreSecurityCert.Name = "checkBoxIgnoreSecurityCert";
            this.checkBoxIgnoreSecurityCert.Size = new System.Drawing.Size(587, 21);
            this.checkBoxIgnoreSecurityCert.TabIndex = 9;
            this.checkBoxIgnoreSecurityCert.Text = "Ignore \'Security certificate problems\' with GeckoFX";
            this.checkBoxIgnoreSecurityCert.UseVisualStyleBackColor = true;
            // 
            // labelXGeneral
            // 
            this.labelXGeneral.BackgroundStyle.Class = "";
            this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 3);
            this.labelXGeneral.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXGeneral.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXGeneral.Location = new System.Drawing.Point(3, 3);
            this.labelXGeneral.Name = "labelXGeneral";
            this.labelXGeneral.Size = new System.Drawing.Size(582, 29);
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // checkBoxStandardBrowser
            // 
            this.checkBoxStandardBrowser.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxStandardBrowser, 2);
            this.checkBoxStandardBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxStandardBrowser.Location = new System.Drawing.Point(28, 38);
            this.checkBoxStandardBrowser.Name = "checkBoxStandardBrowser";
            this.checkBoxStandardBrowser.Size = new System.Drawing.Size(557, 21);
            this.checkBoxStandardBrowser.TabIndex = 1;
            this.checkBoxStandardBrowser.Text = "Use browser defined in application settings";
            this.checkBoxStandardBrowser.UseVisualStyleBackColor = true;
            this.checkBoxStandardBrowser.CheckedChanged += new System.EventHandler(this.checkBoxStandardBrowser_CheckedChanged);
            // 
            // labelCustomBrowser
            // 
            this.labelCustomBrowser.AutoSize = true;
            this.labelCustomBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCustomBrowser.Location = new System.Drawing.Point(28, 62);
            this.labelCustomBrowser.Name = "labelCustomBrowser";
            this.labelCustomBrowser.Size = new System.Drawing.Size(189, 27);
            this.labelCustomBrowser.TabIndex = 2;
            this.labelCustomBrowser.Text = "Custom browser control";
            this.labelCustomBrowser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExBrowser
            // 
            this.comboBoxExBrowser.DisplayMember = "Value";
            this.comboBoxExBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExBrowser.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExBrowser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExBrowser.FormattingEnabled = true;
            this.comboBoxExBrowser.ItemHeight = 14;
            this.comboBoxExBrowser.Location = new System.Drawing.Point(223, 65);
            this.comboBoxExBrowser.Name = "comboBoxExBrowser";
            this.comboBoxExBrowser.Size = new System.Drawing.Size(362, 20);
            this.comboBoxExBrowser.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExBrowser.TabIndex = 3;
            this.comboBoxExBrowser.ValueMember = "Key";
            // 
            // labelAssignedFields
            // 
            this.labelAssignedFields.AutoSize = true;
            this.labelAssignedFields.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelAssignedFields.Location = new System.Drawing.Point(28, 178);
            this.labelAssignedFields.Name = "labelAssignedFields";
            this.labelAssignedFields.Size = new System.Drawing.Size(189, 27);
            this.labelAssignedFields.TabIndex = 7;
            this.labelAssignedFields.Text = "Assigned fields";
            this.labelAssignedFields.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // buttonParseDoc
            // 
            this.buttonParseDoc.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonParseDoc.Location = new System.Drawing.Point(28, 308);
            this.buttonParseDoc.Name = "buttonParseDoc";
            this.buttonParseDoc.Size = new System.Drawing.Size(189, 21);
            this.buttonParseDoc.TabIndex = 11;
            this.buttonParseDoc.Text = "Parse doc";
            this.buttonParseDoc.UseVisualStyleBackColor = true;
            this.buttonParseDoc.Click += new System.EventHandler(this.ButtonParseDoc_Click);
            // 
            // labelReadDoc
            // 
            this.labelReadDoc.AutoSize = true;
            this.labelReadDoc.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelReadDoc.Location = new System.Drawing.Point(223, 305);
            this.labelReadDoc.Name = "labelReadDoc";
            this.labelReadDoc.Size = new System.Drawing.Size(362, 27);
            this.labelReadDoc.TabIndex = 12;
            this.labelReadDoc.Text = "labelReadDoc";
            this.labelReadDoc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelReadDoc.Visible = false;
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripMenuItemAdd,
            this.toolStripMenuItemRemove});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(118, 48);
            // 
            // toolStripMenuItemAdd
            // 
            this.toolStripMenuItemAdd.Name = "toolStripMenuItemAdd";
            this.toolStripMenuItemAdd.Size = new System.Drawing.Size(117, 22);
            this.toolStripMenuItemAdd.Text = "Add";
            // 
            // toolStripMenuItemRemove
            // 
            this.toolStripMenuItemRemove.Name = "toolStripMenuItemRemove";
            this.toolStripMenuItemRemove.Size = new System.Drawing.Size(117, 22);
            this.toolStripMenuItemRemove.Text = "Remove";
            // 
            // ConnectionPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ConnectionPropertiesControl";
            this.Size = new System.Drawing.Size(618, 415);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.contextMenuStrip1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private System.Windows.Forms.CheckBox checkBoxStandardBrowser;
        private System.Windows.Forms.Label labelCustomBrowser;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExBrowser;
        private System.Windows.Forms.CheckBox checkBoxIgnoreSecurityCert;
        private System.Windows.Forms.CheckBox checkBoxSubmit;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExAuthentication;
        private System.Windows.Forms.Label labelAuthentication;
        private System.Windows.Forms.Label labelAssignedFields;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemAdd;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemRemove;
        private DevComponents.DotNetBar.LabelX labelXFormBasedAssignments;
        private System.Windows.Forms.Button buttonParseDoc;
        private System.Windows.Forms.Label labelReadDoc;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
    }
}
