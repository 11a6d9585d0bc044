using System.Windows.Forms;
using CloudAdminCommon;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.DockControls
{
    partial class QuickConnectControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Designer

        private DevComponents.DotNetBar.ButtonX buttonUseConnectionDialog;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxDisplay;
        private System.Windows.Forms.Label labelDisplay;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxProtocol;
        private System.Windows.Forms.Label labelProtocol;
        private DevComponents.DotNetBar.Controls.ComboTree comboBoxCredentials;
        private System.Windows.Forms.Label labelCred;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxServerName;
        private System.Windows.Forms.Label labelServerName;
        private DevComponents.DotNetBar.ButtonX buttonXConnect;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxXCloseAfterConnect;
        private TableLayoutPanel tableLayoutPanel1;
        private CheckBox checkBoxCustomCreds;
        private Label labelCustomUsername;
        private Label labelCustomPassword;
        private TextBox textBoxCustomUsername;
        private TextBox textBoxCustomPassword;
        private DevComponents.DotNetBar.ButtonX buttonXAdd;
        #endregion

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

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.checkBoxXCloseAfterConnect = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.buttonXConnect = new DevComponents.DotNetBar.ButtonX();
            this.buttonUseConnectionDialog = new DevComponents.DotNetBar.ButtonX();
            this.comboBoxDisplay = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelDisplay = new System.Windows.Forms.Label();
            this.comboBoxProtocol = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelProtocol = new System.Windows.Forms.Label();
            this.comboBoxCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
            this.labelCred = new System.Windows.Forms.Label();
            this.comboBoxServerName = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelServerName = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonXAdd = new DevComponents.DotNetBar.ButtonX();
            this.checkBoxCustomCreds = new System.Windows.Forms.CheckBox();
            this.labelCustomUsername = new System.Windows.Forms.Label();
            this.labelCustomPassword = new System.Windows.Forms.Label();
            this.textBoxCustomUsername = new System.Windows.Forms.TextBox();
            this.textBoxCustomPassword = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // checkBoxXCloseAfterConnect
            // 
            this.checkBoxXCloseAfterConnect.AutoSize = true;
            this.checkBoxXCloseAfterConnect.BackgroundStyle.Class = "";
            this.checkBoxXCloseAfterConnect.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxXCloseAfterConnect.Dock = System.Windows.Forms.DockStyle.Left;
            this.checkBoxXCloseAfterConnect.Location = new System.Drawing.Point(3, 192);
            this.checkBoxXCloseAfterConnect.Name = "checkBoxXCloseAfterConnect";
            this.checkBoxXCloseAfterConnect.Size = new System.Drawing.Size(117, 15);
            this.checkBoxXCloseAfterConnect.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.checkBoxXCloseAfterConnect.TabIndex = 15;
            this.checkBoxXCloseAfterConnect.Text = "Close after connect";
            // 
            // buttonXConnect
            // 
            this.buttonXConnect.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXConnect.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel1.SetColumnSpan(this.buttonXConnect, 2);
            this.buttonXConnect.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonXConnect.Location = new System.Drawing.Point(321, 192);
            this.buttonXConnect.Name = "buttonXConnect";
            this.buttonXConnect.Size = new System.Drawing.Size(74, 21);
            this.buttonXConnect.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.buttonXConnect.TabIndex = 16;
            this.buttonXConnect.Text = "Connect";
            this.buttonXConnect.Click += new System.EventHandler(this.buttonXConnect_Click);
            // 
            // buttonUseConnectionDialog
            // 
            this.buttonUseConnectionDialog.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonUseConnectionDialog.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.buttonUseConnectionDialog.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.tableLayoutPanel1.SetColumnSpan(this.buttonUseConnectionDialog, 4);
            this.buttonUseConnectionDialog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonUseConnectionDialog.Location = new System.Drawing.Point(3, 165);
            this.buttonUseConnectionDialog.Name = "buttonUseConnectionDialog";
            this.buttonUseConnectionDialog.Size = new System.Drawing.Size(392, 21);
            this.buttonUseConnectionDialog.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.buttonUseConnectionDialog.TabIndex = 14;
            this.buttonUseConnectionDialog.Text = "Full connection dialog";
            this.buttonUseConnectionDialog.Click += new System.EventHandler(this.buttonUseConnectionDialog_Click);
            // 
            // comboBoxDisplay
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxDisplay, 3);
            this.comboBoxDisplay.DisplayMember = "Text";
            this.comboBoxDisplay.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxDisplay.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxDisplay.FormattingEnabled = true;
            this.comboBoxDisplay.ItemHeight = 14;
            this.comboBoxDisplay.Location = new System.Drawing.Point(88, 138);
            this.comboBoxDisplay.Name = "comboBoxDisplay";
            this.comboBoxDisplay.Size = new System.Drawing.Size(307, 20);
            this.comboBoxDisplay.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.comboBoxDisplay.TabIndex = 13;
            // 
            // labelDisplay
            // 
            this.labelDisplay.AutoSize = true;
            this.labelDisplay.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDisplay.Location = new System.Drawing.Point(3, 135);
            this.labelDisplay.Name = "labelDisplay";
            this.labelDisplay.Size = new System.Drawing.Size(79, 27);
            this.labelDisplay.TabIndex = 12;
            this.labelDisplay.Text = "Display:";
            this.labelDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxProtocol
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxProtocol, 3);
            this.comboBoxProtocol.DisplayMember = "Text";
            this.comboBoxProtocol.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxProtocol.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxProtocol.FormattingEnabled = true;
            this.comboBoxProtocol.ItemHeight = 14;
            this.comboBoxProtocol.Location = new System.Drawing.Point(88, 111);
            this.comboBoxProtocol.Name = "comboBoxProtocol";
            this.comboBoxProtocol.Size = new System.Drawing.Size(307, 20);
            this.comboBoxProtocol.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.comboBoxProtocol.TabIndex = 11;
            // 
            // labelProtocol
            // 
            this.labelProtocol.AutoSize = true;
            this.labelProtocol.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProtocol.Location = new System.Drawing.Point(3, 108);
            this.labelProtocol.Name = "labelProtocol";
            this.labelProtocol.Size = new System.Drawing.Size(79, 27);
            this.labelProtocol.TabIndex = 10;
            this.labelProtocol.Text = "Protocol:";
            this.labelProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxCredentials
            // 
            this.comboBoxCredentials.BackColor = System.Drawing.SystemColors.Window;
            this.comboBoxCredentials.BackgroundStyle.Class = "TextBoxBorder";
            this.comboBoxCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.comboBoxCredentials.ButtonClear.DisplayPosition = 2;
            this.comboBoxCredentials.ButtonClear.Shortcut = DevComponents.DotNetBar.eShortcut.CtrlN;
            this.comboBoxCredentials.ButtonClear.Visible = true;
            this.comboBoxCredentials.ButtonCustom.DisplayPosition = 1;
            this.comboBoxCredentials.ButtonDropDown.Visible = true;
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxCredentials, 3);
            this.comboBoxCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxCredentials.DropDownHeight = 100;
            this.comboBoxCredentials.LicenseKey = "YOUR-COMPONENT-LICENSE-KEY";
            this.comboBoxCredentials.Location = new System.Drawing.Point(88, 30);
            this.comboBoxCredentials.Name = "comboBoxCredentials";
            this.comboBoxCredentials.Size = new System.Drawing.Size(307, 21);
            this.comboBoxCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.comboBoxCredentials.TabIndex = 3;
            // 
            // labelCred
            // 
            this.labelCred.AutoSize = true;
            this.labelCred.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCred.Location = new System.Drawing.Point(3, 27);
            this.labelCred.Name = "labelCred";
            this.labelCred.Size = new System.Drawing.Size(79, 27);
            this.labelCred.TabIndex = 2;
            this.labelCred.Text = "Credentials:";
            this.labelCred.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxServerName
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxServerName, 3);
            this.comboBoxServerName.DisplayMember = "DisplayText";
            this.comboBoxServerName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxServerName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxServerName.FormattingEnabled = true;
            this.comboBoxServerName.ItemHeight = 14;
            this.comboBoxServerName.Location = new System.Drawing.Point(88, 3);
            this.comboBoxServerName.Name = "comboBoxServerName";
            this.comboBoxServerName.Size = new System.Drawing.Size(307, 20);
            this.comboBoxServerName.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.comboBoxServerName.TabIndex = 1;
            // 
            // labelServerName
            // 
            this.labelServerName.AutoSize = true;
            this.labelServerName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelServerName.Location = new System.Drawing.Point(3, 0);
            this.labelServerName.Name = "labelServerName";
            this.labelServerName.Size = new System.Drawing.Size(79, 27);
            this.labelServerName.TabIndex = 0;
            this.labelServerName.Text = "Server Name:";
            this.labelServerName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80F));
            this.tableLayoutPanel1.Controls.Add(this.buttonXAdd, 4, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelServerName, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxServerName, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelCred, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxCredentials, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxXCloseAfterConnect, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.buttonXConnect, 2, 7);
            this.tableLayoutPanel1.Controls.Add(this.buttonUseConnectionDialog, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.labelDisplay, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxDisplay, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxProtocol, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelProtocol, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxCustomCreds, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelCustomUsername, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelCustomPassword, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.textBoxCustomUsername, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxCustomPassword, 2, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 9;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(398, 233);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // buttonXAdd
            // 
            this.buttonXAdd.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXAdd.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXAdd.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonXAdd.Location = new System.Drawing.Point(321, 57);
            this.buttonXAdd.Name = "buttonXAdd";
            this.buttonXAdd.Size = new System.Drawing.Size(74, 21);
            this.buttonXAdd.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2012;
            this.buttonXAdd.TabIndex = 7;
            this.buttonXAdd.Text = "Add...";
            this.buttonXAdd.Click += new System.EventHandler(this.buttonXAdd_Click);
            // 
            // checkBoxCustomCreds
            // 
            this.checkBoxCustomCreds.AutoSize = true;
            this.checkBoxCustomCreds.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxCustomCreds.Location = new System.Drawing.Point(3, 57);
            this.checkBoxCustomCreds.Name = "checkBoxCustomCreds";
            this.checkBoxCustomCreds.Size = new System.Drawing.Size(79, 21);
            this.checkBoxCustomCreds.TabIndex = 4;
            this.checkBoxCustomCreds.Text = "Custom";
            this.checkBoxCustomCreds.UseVisualStyleBackColor = true;
            this.checkBoxCustomCreds.CheckedChanged += new System.EventHandler(this.checkBoxCustomCreds_CheckedChanged);
            // 
            // labelCustomUsername
            // 
            this.labelCustomUsername.AutoSize = true;
            this.labelCustomUsername.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCustomUsername.Location = new System.Drawing.Point(88, 54);
            this.labelCustomUsername.Name = "labelCustomUsername";
            this.labelCustomUsername.Size = new System.Drawing.Size(64, 27);
            this.labelCustomUsername.TabIndex = 5;
            this.labelCustomUsername.Text = "User name:";
            this.labelCustomUsername.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelCustomPassword
            // 
            this.labelCustomPassword.AutoSize = true;
            this.labelCustomPassword.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCustomPassword.Location = new System.Drawing.Point(88, 81);
            this.labelCustomPassword.Name = "labelCustomPassword";
            this.labelCustomPassword.Size = new System.Drawing.Size(64, 27);
            this.labelCustomPassword.TabIndex = 8;
            this.labelCustomPassword.Text = "Password";
            this.labelCustomPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxCustomUsername
            // 
            this.textBoxCustomUsername.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxCustomUsername.Location = new System.Drawing.Point(158, 57);
            this.textBoxCustomUsername.Name = "textBoxCustomUsername";
            this.textBoxCustomUsername.Size = new System.Drawing.Size(157, 20);
            this.textBoxCustomUsername.TabIndex = 6;
            // 
            // textBoxCustomPassword
            // 
            this.textBoxCustomPassword.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxCustomPassword.Location = new System.Drawing.Point(158, 84);
            this.textBoxCustomPassword.Name = "textBoxCustomPassword";
            this.textBoxCustomPassword.Size = new System.Drawing.Size(157, 20);
            this.textBoxCustomPassword.TabIndex = 9;
            this.textBoxCustomPassword.UseSystemPasswordChar = true;
            // 
            // QuickConnectControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "QuickConnectControl";
            this.Size = new System.Drawing.Size(398, 233);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

    }
}
