namespace PlugInTeldedex.Controls
{
    partial class FolderSyncTeldedexControl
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
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.checkBoxSyncPrivate = new System.Windows.Forms.CheckBox();
            this.checkBoxRotatingPwd = new System.Windows.Forms.CheckBox();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxSyncPublic = new System.Windows.Forms.CheckBox();
            this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxFlat = new System.Windows.Forms.CheckBox();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelDeleteObjects = new System.Windows.Forms.Label();
            this.comboBoxExDeleteObjects = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelXOptions = new DevComponents.DotNetBar.LabelX();
            this.labelLastSync = new System.Windows.Forms.Label();
            this.buttonXSync = new DevComponents.DotNetBar.ButtonX();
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
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSyncPrivate, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxRotatingPwd, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSyncPublic, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxFlat, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelDeleteObjects, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExDeleteObjects, 2, 5);
            this.tableLayoutPanel1.Controls.Add(this.labelXOptions, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelLastSync, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.buttonXSync, 1, 6);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 9;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(806, 476);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // checkBoxSyncPrivate
            // 
            this.checkBoxSyncPrivate.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxSyncPrivate, 4);
            this.checkBoxSyncPrivate.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSyncPrivate.Enabled = false;
            this.checkBoxSyncPrivate.Location = new System.Drawing.Point(28, 65);
            this.checkBoxSyncPrivate.Name = "checkBoxSyncPrivate";
            this.checkBoxSyncPrivate.Size = new System.Drawing.Size(745, 21);
            this.checkBoxSyncPrivate.TabIndex = 4;
            this.checkBoxSyncPrivate.Text = "Sync personal folders and credentials";
            this.checkBoxSyncPrivate.UseVisualStyleBackColor = true;
            // 
            // checkBoxRotatingPwd
            // 
            this.checkBoxRotatingPwd.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxRotatingPwd, 4);
            this.checkBoxRotatingPwd.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxRotatingPwd.Enabled = false;
            this.checkBoxRotatingPwd.Location = new System.Drawing.Point(28, 92);
            this.checkBoxRotatingPwd.Name = "checkBoxRotatingPwd";
            this.checkBoxRotatingPwd.Size = new System.Drawing.Size(745, 21);
            this.checkBoxRotatingPwd.TabIndex = 6;
            this.checkBoxRotatingPwd.Text = "Sync rotating password";
            this.checkBoxRotatingPwd.UseVisualStyleBackColor = true;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 3;
            this.checkBoxX2.Tag = "MultiEdit:";
            this.checkBoxX2.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 92);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 5;
            this.checkBoxX1.Tag = "MultiEdit:";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxSyncPublic
            // 
            this.checkBoxSyncPublic.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxSyncPublic, 4);
            this.checkBoxSyncPublic.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSyncPublic.Enabled = false;
            this.checkBoxSyncPublic.Location = new System.Drawing.Point(28, 38);
            this.checkBoxSyncPublic.Name = "checkBoxSyncPublic";
            this.checkBoxSyncPublic.Size = new System.Drawing.Size(745, 21);
            this.checkBoxSyncPublic.TabIndex = 2;
            this.checkBoxSyncPublic.Text = "Sync public folders and credentials";
            this.checkBoxSyncPublic.UseVisualStyleBackColor = true;
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX5.TabIndex = 1;
            this.checkBoxX5.Tag = "MultiEdit:";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 146);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.TabIndex = 9;
            this.checkBoxX6.Tag = "MultiEdit:";
            this.checkBoxX6.Visible = false;
            // 
            // checkBoxFlat
            // 
            this.checkBoxFlat.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxFlat, 4);
            this.checkBoxFlat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxFlat.Enabled = false;
            this.checkBoxFlat.Location = new System.Drawing.Point(28, 119);
            this.checkBoxFlat.Name = "checkBoxFlat";
            this.checkBoxFlat.Size = new System.Drawing.Size(745, 21);
            this.checkBoxFlat.TabIndex = 8;
            this.checkBoxFlat.Text = "Sync all objects to this folder (flat sync)";
            this.checkBoxFlat.UseVisualStyleBackColor = true;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 7;
            this.checkBoxX3.Tag = "MultiEdit:";
            this.checkBoxX3.Visible = false;
            // 
            // labelDeleteObjects
            // 
            this.labelDeleteObjects.AutoSize = true;
            this.labelDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDeleteObjects.Location = new System.Drawing.Point(28, 143);
            this.labelDeleteObjects.Name = "labelDeleteObjects";
            this.labelDeleteObjects.Size = new System.Drawing.Size(144, 27);
            this.labelDeleteObjects.TabIndex = 10;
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
            this.comboBoxExDeleteObjects.Location = new System.Drawing.Point(178, 146);
            this.comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
            this.comboBoxExDeleteObjects.Size = new System.Drawing.Size(595, 20);
            this.comboBoxExDeleteObjects.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExDeleteObjects.TabIndex = 11;
            // 
            // labelXOptions
            // 
            // 
            // 
            // 
            this.labelXOptions.BackgroundStyle.Class = "";
            this.labelXOptions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXOptions, 5);
            this.labelXOptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXOptions.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.labelXOptions.Location = new System.Drawing.Point(3, 3);
            this.labelXOptions.Name = "labelXOptions";
            this.labelXOptions.Size = new System.Drawing.Size(770, 29);
            this.labelXOptions.TabIndex = 0;
            this.labelXOptions.Text = "Options";
            // 
            // labelLastSync
            // 
            this.labelLastSync.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelLastSync, 2);
            this.labelLastSync.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelLastSync.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic);
            this.labelLastSync.Location = new System.Drawing.Point(178, 170);
            this.labelLastSync.Name = "labelLastSync";
            this.labelLastSync.Size = new System.Drawing.Size(565, 27);
            this.labelLastSync.TabIndex = 13;
            this.labelLastSync.Text = "Last sync:";
            this.labelLastSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // buttonXSync
            // 
            this.buttonXSync.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXSync.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXSync.Location = new System.Drawing.Point(28, 173);
            this.buttonXSync.Name = "buttonXSync";
            this.buttonXSync.Size = new System.Drawing.Size(120, 21);
            this.buttonXSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXSync.TabIndex = 12;
            this.buttonXSync.Text = "Sync";
            this.buttonXSync.Click += new System.EventHandler(this.buttonXSync_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.RestoreDirectory = true;
            // 
            // FolderSyncTeldedexControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "FolderSyncTeldedexControl";
            this.Size = new System.Drawing.Size(806, 476);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.ButtonX buttonXSync;
        private System.Windows.Forms.Label labelLastSync;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private DevComponents.DotNetBar.LabelX labelXOptions;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private System.Windows.Forms.Label labelDeleteObjects;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExDeleteObjects;
        private System.Windows.Forms.CheckBox checkBoxFlat;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private System.Windows.Forms.CheckBox checkBoxSyncPrivate;
        private System.Windows.Forms.CheckBox checkBoxRotatingPwd;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private System.Windows.Forms.CheckBox checkBoxSyncPublic;
    }
}
