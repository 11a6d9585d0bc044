namespace PlugInRDP.Controls
{
    partial class RemoteProgramPropertiesControl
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
            this.textBoxStartFolder = new System.Windows.Forms.TextBox();
            this.labelStartFolder = new System.Windows.Forms.Label();
            this.textBoxExecutablePath = new System.Windows.Forms.TextBox();
            this.labelExecutablePath = new System.Windows.Forms.Label();
            this.checkBoxStartProgram = new System.Windows.Forms.CheckBox();
            this.labelXRemoteProgram = new DevComponents.DotNetBar.LabelX();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonXArguments = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // textBoxStartFolder
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxStartFolder, 2);
            this.textBoxStartFolder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxStartFolder.Location = new System.Drawing.Point(213, 92);
            this.textBoxStartFolder.Name = "textBoxStartFolder";
            this.textBoxStartFolder.Size = new System.Drawing.Size(411, 20);
            this.textBoxStartFolder.TabIndex = 9;
            // 
            // labelStartFolder
            // 
            this.labelStartFolder.AutoSize = true;
            this.labelStartFolder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelStartFolder.Location = new System.Drawing.Point(43, 89);
            this.labelStartFolder.Name = "labelStartFolder";
            this.labelStartFolder.Size = new System.Drawing.Size(164, 27);
            this.labelStartFolder.TabIndex = 8;
            this.labelStartFolder.Text = "Start folder:";
            this.labelStartFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxExecutablePath
            // 
            this.textBoxExecutablePath.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxExecutablePath.Location = new System.Drawing.Point(213, 65);
            this.textBoxExecutablePath.Name = "textBoxExecutablePath";
            this.textBoxExecutablePath.Size = new System.Drawing.Size(381, 20);
            this.textBoxExecutablePath.TabIndex = 5;
            // 
            // labelExecutablePath
            // 
            this.labelExecutablePath.AutoSize = true;
            this.labelExecutablePath.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelExecutablePath.Location = new System.Drawing.Point(43, 62);
            this.labelExecutablePath.Name = "labelExecutablePath";
            this.labelExecutablePath.Size = new System.Drawing.Size(164, 27);
            this.labelExecutablePath.TabIndex = 4;
            this.labelExecutablePath.Text = "Executable file path:";
            this.labelExecutablePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxStartProgram
            // 
            this.checkBoxStartProgram.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxStartProgram, 3);
            this.checkBoxStartProgram.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxStartProgram.Location = new System.Drawing.Point(28, 38);
            this.checkBoxStartProgram.Name = "checkBoxStartProgram";
            this.checkBoxStartProgram.Size = new System.Drawing.Size(566, 21);
            this.checkBoxStartProgram.TabIndex = 2;
            this.checkBoxStartProgram.Text = "Start the following program on connection:";
            this.checkBoxStartProgram.UseVisualStyleBackColor = true;
            this.checkBoxStartProgram.CheckedChanged += new System.EventHandler(this.checkBoxStartProgram_CheckedChanged);
            // 
            // labelXRemoteProgram
            // 
            // 
            // 
            // 
            this.labelXRemoteProgram.BackgroundStyle.Class = "";
            this.labelXRemoteProgram.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXRemoteProgram, 5);
            this.labelXRemoteProgram.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXRemoteProgram.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXRemoteProgram.Location = new System.Drawing.Point(3, 3);
            this.labelXRemoteProgram.Name = "labelXRemoteProgram";
            this.labelXRemoteProgram.Size = new System.Drawing.Size(621, 29);
            this.labelXRemoteProgram.TabIndex = 0;
            this.labelXRemoteProgram.Text = "Start a remote program";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.ColumnCount = 6;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.buttonXArguments, 4, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelXRemoteProgram, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxStartProgram, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelExecutablePath, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxExecutablePath, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelStartFolder, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.textBoxStartFolder, 3, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(657, 409);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // buttonXArguments
            // 
            this.buttonXArguments.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXArguments.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXArguments.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXArguments.Location = new System.Drawing.Point(600, 65);
            this.buttonXArguments.Name = "buttonXArguments";
            this.buttonXArguments.Size = new System.Drawing.Size(24, 21);
            this.buttonXArguments.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXArguments.TabIndex = 6;
            this.buttonXArguments.Text = "...";
            this.buttonXArguments.Click += new System.EventHandler(this.buttonXArguments_Click);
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
            this.checkBoxX2.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:RdpStartProgram";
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
            this.checkBoxX1.TabIndex = 7;
            this.checkBoxX1.Tag = "MultiEdit:RdpStartFolder";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            // 
            // 
            // 
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 3;
            this.checkBoxX4.Tag = "MultiEdit:RdpStartFilePath";
            this.checkBoxX4.Visible = false;
            // 
            // RemoteProgramPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "RemoteProgramPropertiesControl";
            this.Size = new System.Drawing.Size(657, 409);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.TextBox textBoxStartFolder;
        private System.Windows.Forms.Label labelStartFolder;
        private System.Windows.Forms.TextBox textBoxExecutablePath;
        private System.Windows.Forms.Label labelExecutablePath;
        private System.Windows.Forms.CheckBox checkBoxStartProgram;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXRemoteProgram;
        private DevComponents.DotNetBar.ButtonX buttonXArguments;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;

    }
}
