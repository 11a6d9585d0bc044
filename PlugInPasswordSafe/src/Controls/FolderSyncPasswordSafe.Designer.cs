namespace PlugInPasswordSafe.Controls
{
    partial class FolderSyncPasswordSafe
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
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.comboTreeCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
            this.textBoxDatabase = new System.Windows.Forms.TextBox();
            this.labelDatabase = new System.Windows.Forms.Label();
            this.checkBoxX8 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelCredentials = new System.Windows.Forms.Label();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.buttonXCommandLine = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxFlat = new System.Windows.Forms.CheckBox();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelDeleteObjects = new System.Windows.Forms.Label();
            this.comboBoxExDeleteObjects = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelXOptions = new DevComponents.DotNetBar.LabelX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.comboBoxExType = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelType = new System.Windows.Forms.Label();
            this.labelLastSync = new System.Windows.Forms.Label();
            this.buttonXSync = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelHostIp = new System.Windows.Forms.Label();
            this.textBoxHostIp = new System.Windows.Forms.TextBox();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 6;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.comboTreeCredentials, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxDatabase, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelDatabase, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX8, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelCredentials, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.buttonXCommandLine, 3, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxFlat, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.labelDeleteObjects, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExDeleteObjects, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.labelXOptions, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExType, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelType, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLastSync, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.buttonXSync, 2, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelHostIp, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxHostIp, 2, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 12;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(806, 476);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // comboTreeCredentials
            // 
            this.comboTreeCredentials.BackColor = System.Drawing.SystemColors.Window;
            this.comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
            this.comboTreeCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.comboTreeCredentials.ButtonDropDown.Visible = true;
            this.tableLayoutPanel1.SetColumnSpan(this.comboTreeCredentials, 3);
            this.comboTreeCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboTreeCredentials.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.comboTreeCredentials.Location = new System.Drawing.Point(178, 65);
            this.comboTreeCredentials.Name = "comboTreeCredentials";
            this.comboTreeCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboTreeCredentials.Size = new System.Drawing.Size(595, 21);
            this.comboTreeCredentials.TabIndex = 6;
            // 
            // textBoxDatabase
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxDatabase, 3);
            this.textBoxDatabase.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxDatabase.Location = new System.Drawing.Point(178, 92);
            this.textBoxDatabase.Name = "textBoxDatabase";
            this.textBoxDatabase.Size = new System.Drawing.Size(595, 20);
            this.textBoxDatabase.TabIndex = 9;
            // 
            // labelDatabase
            // 
            this.labelDatabase.AutoSize = true;
            this.labelDatabase.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDatabase.Location = new System.Drawing.Point(28, 89);
            this.labelDatabase.Name = "labelDatabase";
            this.labelDatabase.Size = new System.Drawing.Size(144, 27);
            this.labelDatabase.TabIndex = 8;
            this.labelDatabase.Text = "Database";
            this.labelDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX8
            // 
            this.checkBoxX8.BackgroundStyle.Class = "";
            this.checkBoxX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX8.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX8.Location = new System.Drawing.Point(3, 92);
            this.checkBoxX8.Name = "checkBoxX8";
            this.checkBoxX8.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX8.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX8.TabIndex = 7;
            this.checkBoxX8.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX8.Visible = false;
            // 
            // labelCredentials
            // 
            this.labelCredentials.AutoSize = true;
            this.labelCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCredentials.Location = new System.Drawing.Point(28, 62);
            this.labelCredentials.Name = "labelCredentials";
            this.labelCredentials.Size = new System.Drawing.Size(144, 27);
            this.labelCredentials.TabIndex = 5;
            this.labelCredentials.Text = "Credentials";
            this.labelCredentials.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 208);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.TabIndex = 17;
            this.checkBoxX6.Tag = "MultiEdit:";
            this.checkBoxX6.Visible = false;
            // 
            // buttonXCommandLine
            // 
            this.buttonXCommandLine.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCommandLine.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel1.SetColumnSpan(this.buttonXCommandLine, 2);
            this.buttonXCommandLine.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonXCommandLine.Location = new System.Drawing.Point(669, 235);
            this.buttonXCommandLine.Name = "buttonXCommandLine";
            this.buttonXCommandLine.Size = new System.Drawing.Size(104, 21);
            this.buttonXCommandLine.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCommandLine.TabIndex = 21;
            this.buttonXCommandLine.Text = "Command line";
            this.buttonXCommandLine.Click += new System.EventHandler(this.buttonXCommandLine_Click);
            // 
            // checkBoxFlat
            // 
            this.checkBoxFlat.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxFlat, 4);
            this.checkBoxFlat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxFlat.Enabled = false;
            this.checkBoxFlat.Location = new System.Drawing.Point(28, 208);
            this.checkBoxFlat.Name = "checkBoxFlat";
            this.checkBoxFlat.Size = new System.Drawing.Size(745, 21);
            this.checkBoxFlat.TabIndex = 18;
            this.checkBoxFlat.Text = "Sync all objects to this folder (flat sync)";
            this.checkBoxFlat.UseVisualStyleBackColor = true;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 181);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.TabIndex = 14;
            this.checkBoxX3.Tag = "MultiEdit:";
            this.checkBoxX3.Visible = false;
            // 
            // labelDeleteObjects
            // 
            this.labelDeleteObjects.AutoSize = true;
            this.labelDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDeleteObjects.Location = new System.Drawing.Point(28, 178);
            this.labelDeleteObjects.Name = "labelDeleteObjects";
            this.labelDeleteObjects.Size = new System.Drawing.Size(144, 27);
            this.labelDeleteObjects.TabIndex = 15;
            this.labelDeleteObjects.Text = "Delete objects";
            this.labelDeleteObjects.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExDeleteObjects
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExDeleteObjects, 3);
            this.comboBoxExDeleteObjects.DisplayMember = "Text";
            this.comboBoxExDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExDeleteObjects.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExDeleteObjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExDeleteObjects.FormattingEnabled = true;
            this.comboBoxExDeleteObjects.ItemHeight = 14;
            this.comboBoxExDeleteObjects.Location = new System.Drawing.Point(178, 181);
            this.comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
            this.comboBoxExDeleteObjects.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExDeleteObjects.Size = new System.Drawing.Size(595, 20);
            this.comboBoxExDeleteObjects.TabIndex = 16;
            // 
            // labelXOptions
            // 
            this.labelXOptions.BackgroundStyle.Class = "";
            this.labelXOptions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXOptions, 5);
            this.labelXOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXOptions.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXOptions.Location = new System.Drawing.Point(3, 146);
            this.labelXOptions.Name = "labelXOptions";
            this.labelXOptions.Size = new System.Drawing.Size(770, 29);
            this.labelXOptions.TabIndex = 13;
            this.labelXOptions.Text = "Options";
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.TabIndex = 10;
            this.checkBoxX1.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX1.Visible = false;
            // 
            // comboBoxExType
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExType, 3);
            this.comboBoxExType.DisplayMember = "Text";
            this.comboBoxExType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExType.DropDownWidth = 300;
            this.comboBoxExType.FormattingEnabled = true;
            this.comboBoxExType.ItemHeight = 16;
            this.comboBoxExType.Location = new System.Drawing.Point(178, 119);
            this.comboBoxExType.Name = "comboBoxExType";
            this.comboBoxExType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExType.Size = new System.Drawing.Size(595, 22);
            this.comboBoxExType.TabIndex = 12;
            // 
            // labelType
            // 
            this.labelType.AutoSize = true;
            this.labelType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelType.Location = new System.Drawing.Point(28, 116);
            this.labelType.Name = "labelType";
            this.labelType.Size = new System.Drawing.Size(144, 27);
            this.labelType.TabIndex = 11;
            this.labelType.Text = "Type";
            this.labelType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelLastSync
            // 
            this.labelLastSync.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelLastSync, 3);
            this.labelLastSync.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelLastSync.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelLastSync.Location = new System.Drawing.Point(178, 259);
            this.labelLastSync.Name = "labelLastSync";
            this.labelLastSync.Size = new System.Drawing.Size(595, 27);
            this.labelLastSync.TabIndex = 20;
            this.labelLastSync.Text = "Last sync:";
            this.labelLastSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // buttonXSync
            // 
            this.buttonXSync.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXSync.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXSync.Location = new System.Drawing.Point(178, 235);
            this.buttonXSync.Name = "buttonXSync";
            this.buttonXSync.Size = new System.Drawing.Size(120, 21);
            this.buttonXSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXSync.TabIndex = 19;
            this.buttonXSync.Text = "Sync";
            this.buttonXSync.Click += new System.EventHandler(this.buttonXSync_Click);
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.TabIndex = 4;
            this.checkBoxX4.Tag = "MultiEdit:IcaFontSizing";
            this.checkBoxX4.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:IcaColorDepth";
            this.checkBoxX2.Visible = false;
            // 
            // labelXGeneral
            // 
            this.labelXGeneral.BackgroundStyle.Class = "";
            this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 5);
            this.labelXGeneral.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXGeneral.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXGeneral.Location = new System.Drawing.Point(3, 3);
            this.labelXGeneral.Name = "labelXGeneral";
            this.labelXGeneral.Size = new System.Drawing.Size(770, 29);
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // labelHostIp
            // 
            this.labelHostIp.AutoSize = true;
            this.labelHostIp.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelHostIp.Location = new System.Drawing.Point(28, 35);
            this.labelHostIp.Name = "labelHostIp";
            this.labelHostIp.Size = new System.Drawing.Size(144, 27);
            this.labelHostIp.TabIndex = 2;
            this.labelHostIp.Text = "Host-IP:Port:";
            this.labelHostIp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxHostIp
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxHostIp, 3);
            this.textBoxHostIp.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxHostIp.Location = new System.Drawing.Point(178, 38);
            this.textBoxHostIp.Name = "textBoxHostIp";
            this.textBoxHostIp.Size = new System.Drawing.Size(595, 20);
            this.textBoxHostIp.TabIndex = 3;
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.RestoreDirectory = true;
            // 
            // FolderSyncPasswordSafe
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "FolderSyncPasswordSafe";
            this.Size = new System.Drawing.Size(806, 476);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private System.Windows.Forms.Label labelHostIp;
        private System.Windows.Forms.TextBox textBoxHostIp;
        private DevComponents.DotNetBar.ButtonX buttonXSync;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExType;
        private System.Windows.Forms.Label labelType;
        private System.Windows.Forms.Label labelLastSync;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private DevComponents.DotNetBar.LabelX labelXOptions;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private System.Windows.Forms.Label labelDeleteObjects;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExDeleteObjects;
        private System.Windows.Forms.CheckBox checkBoxFlat;
        private DevComponents.DotNetBar.ButtonX buttonXCommandLine;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private System.Windows.Forms.Label labelCredentials;
        private System.Windows.Forms.Label labelDatabase;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX8;
        private System.Windows.Forms.TextBox textBoxDatabase;
        private DevComponents.DotNetBar.Controls.ComboTree comboTreeCredentials;
    }
}
