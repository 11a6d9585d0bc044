namespace PlugInRDP.Controls
{
    partial class LogonSendKeysPropertiesControl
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
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.labelXRemoteProgram = new DevComponents.DotNetBar.LabelX();
            this.checkBoxUseSendKeys = new System.Windows.Forms.CheckBox();
            this.labelWaitForSendKeys = new System.Windows.Forms.Label();
            this.textBoxWaitForSendKeys = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.textBoxCustomKeys = new System.Windows.Forms.TextBox();
            this.checkBoxUseCustomKeys = new System.Windows.Forms.CheckBox();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.buttonRecordKeystrokes = new System.Windows.Forms.Button();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // labelXRemoteProgram
            // 
            this.labelXRemoteProgram.BackgroundStyle.Class = "";
            this.labelXRemoteProgram.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXRemoteProgram, 4);
            this.labelXRemoteProgram.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXRemoteProgram.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXRemoteProgram.Location = new System.Drawing.Point(3, 3);
            this.labelXRemoteProgram.Name = "labelXRemoteProgram";
            this.labelXRemoteProgram.Size = new System.Drawing.Size(690, 29);
            this.labelXRemoteProgram.TabIndex = 0;
            this.labelXRemoteProgram.Text = "Send keys to logon message";
            // 
            // checkBoxUseSendKeys
            // 
            this.checkBoxUseSendKeys.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUseSendKeys, 3);
            this.checkBoxUseSendKeys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUseSendKeys.Location = new System.Drawing.Point(28, 38);
            this.checkBoxUseSendKeys.Name = "checkBoxUseSendKeys";
            this.checkBoxUseSendKeys.Size = new System.Drawing.Size(665, 21);
            this.checkBoxUseSendKeys.TabIndex = 2;
            this.checkBoxUseSendKeys.Text = "Use SendKeys Return";
            this.checkBoxUseSendKeys.UseVisualStyleBackColor = true;
            // 
            // labelWaitForSendKeys
            // 
            this.labelWaitForSendKeys.AutoSize = true;
            this.labelWaitForSendKeys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelWaitForSendKeys.Location = new System.Drawing.Point(43, 62);
            this.labelWaitForSendKeys.Name = "labelWaitForSendKeys";
            this.labelWaitForSendKeys.Size = new System.Drawing.Size(164, 27);
            this.labelWaitForSendKeys.TabIndex = 4;
            this.labelWaitForSendKeys.Text = "Wait in sec before send";
            this.labelWaitForSendKeys.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxWaitForSendKeys
            // 
            this.textBoxWaitForSendKeys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxWaitForSendKeys.Location = new System.Drawing.Point(213, 65);
            this.textBoxWaitForSendKeys.Name = "textBoxWaitForSendKeys";
            this.textBoxWaitForSendKeys.Size = new System.Drawing.Size(480, 20);
            this.textBoxWaitForSendKeys.TabIndex = 5;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.textBoxCustomKeys, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUseCustomKeys, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelXRemoteProgram, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUseSendKeys, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelWaitForSendKeys, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxWaitForSendKeys, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.buttonRecordKeystrokes, 2, 5);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 7;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(726, 393);
            this.tableLayoutPanel1.TabIndex = 0;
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
            this.checkBoxX3.TabIndex = 6;
            this.checkBoxX3.Tag = "MultiEdit:RdpUseCustomKeys";
            this.checkBoxX3.Visible = false;
            // 
            // checkBoxX1
            // 
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX1.TabIndex = 8;
            this.checkBoxX1.Tag = "MultiEdit:RdpCustomKeys";
            this.checkBoxX1.Visible = false;
            // 
            // textBoxCustomKeys
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxCustomKeys, 2);
            this.textBoxCustomKeys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxCustomKeys.Location = new System.Drawing.Point(43, 119);
            this.textBoxCustomKeys.Name = "textBoxCustomKeys";
            this.textBoxCustomKeys.Size = new System.Drawing.Size(650, 20);
            this.textBoxCustomKeys.TabIndex = 9;
            // 
            // checkBoxUseCustomKeys
            // 
            this.checkBoxUseCustomKeys.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUseCustomKeys, 3);
            this.checkBoxUseCustomKeys.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUseCustomKeys.Location = new System.Drawing.Point(28, 92);
            this.checkBoxUseCustomKeys.Name = "checkBoxUseCustomKeys";
            this.checkBoxUseCustomKeys.Size = new System.Drawing.Size(665, 21);
            this.checkBoxUseCustomKeys.TabIndex = 7;
            this.checkBoxUseCustomKeys.Text = "Use custom keys";
            this.checkBoxUseCustomKeys.UseVisualStyleBackColor = true;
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
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:RdpUseSendKeys";
            this.checkBoxX2.Visible = false;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 3;
            this.checkBoxX4.Tag = "MultiEdit:RdpSendAfterSec";
            this.checkBoxX4.Visible = false;
            // 
            // buttonRecordKeystrokes
            // 
            this.buttonRecordKeystrokes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonRecordKeystrokes.Location = new System.Drawing.Point(43, 146);
            this.buttonRecordKeystrokes.Name = "buttonRecordKeystrokes";
            this.buttonRecordKeystrokes.Size = new System.Drawing.Size(164, 21);
            this.buttonRecordKeystrokes.TabIndex = 10;
            this.buttonRecordKeystrokes.Text = "Record keystrokes";
            this.buttonRecordKeystrokes.UseVisualStyleBackColor = true;
            this.buttonRecordKeystrokes.Click += new System.EventHandler(this.button1_Click);
            // 
            // LogonSendKeysPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "LogonSendKeysPropertiesControl";
            this.Size = new System.Drawing.Size(726, 393);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.LabelX labelXRemoteProgram;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private System.Windows.Forms.CheckBox checkBoxUseSendKeys;
        private System.Windows.Forms.Label labelWaitForSendKeys;
        private System.Windows.Forms.TextBox textBoxWaitForSendKeys;
        private System.Windows.Forms.TextBox textBoxCustomKeys;
        private System.Windows.Forms.CheckBox checkBoxUseCustomKeys;
        private System.Windows.Forms.Button buttonRecordKeystrokes;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
    }
}
