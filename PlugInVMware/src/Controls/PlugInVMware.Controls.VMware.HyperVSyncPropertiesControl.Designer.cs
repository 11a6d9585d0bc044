using CloudAdminAPI.Interfaces;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Dialogs;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Security;
using CommonHelper;
using CommonUIHelper.KeyValue;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using PlugInVMware.DataObjects;
using PlugInVMware.Helper;
using PlugInVMware.Properties;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PlugInVMware.Controls
{
  partial class HyperVSyncPropertiesControl
  {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing) {
      if (disposing && (components != null)) {
        components.Dispose();
      }

      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent() {
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.checkBoxFlat = new System.Windows.Forms.CheckBox();
      this.checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.labelLastSync = new System.Windows.Forms.Label();
      this.comboBoxExSyncType = new DevComponents.DotNetBar.Controls.ComboBoxEx();
      this.labelSyncType = new System.Windows.Forms.Label();
      this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.labelXOptions = new DevComponents.DotNetBar.LabelX();
      this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
      this.labelHost = new System.Windows.Forms.Label();
      this.labelCredentials = new System.Windows.Forms.Label();
      this.textBoxHyperVHost = new System.Windows.Forms.TextBox();
      this.labelDeleteObjects = new System.Windows.Forms.Label();
      this.labelCompareField = new System.Windows.Forms.Label();
      this.checkBoxStructure = new System.Windows.Forms.CheckBox();
      this.buttonXSync = new DevComponents.DotNetBar.ButtonX();
      this.comboBoxExCompare = new DevComponents.DotNetBar.Controls.ComboBoxEx();
      this.comboTreeCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
      this.comboBoxExDeleteObjects = new DevComponents.DotNetBar.Controls.ComboBoxEx();
      this.buttonXCommandLine = new DevComponents.DotNetBar.ButtonX();
      this.tableLayoutPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.AutoScroll = true;
      this.tableLayoutPanel1.ColumnCount = 5;
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
      this.tableLayoutPanel1.Controls.Add(this.checkBoxFlat, 2, 7);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 7);
      this.tableLayoutPanel1.Controls.Add(this.labelLastSync, 2, 10);
      this.tableLayoutPanel1.Controls.Add(this.comboBoxExSyncType, 2, 4);
      this.tableLayoutPanel1.Controls.Add(this.labelSyncType, 1, 4);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 4);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 8);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 6);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 5);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
      this.tableLayoutPanel1.Controls.Add(this.labelXOptions, 0, 3);
      this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
      this.tableLayoutPanel1.Controls.Add(this.labelHost, 1, 1);
      this.tableLayoutPanel1.Controls.Add(this.labelCredentials, 1, 2);
      this.tableLayoutPanel1.Controls.Add(this.textBoxHyperVHost, 2, 1);
      this.tableLayoutPanel1.Controls.Add(this.labelDeleteObjects, 1, 5);
      this.tableLayoutPanel1.Controls.Add(this.labelCompareField, 1, 6);
      this.tableLayoutPanel1.Controls.Add(this.checkBoxStructure, 2, 8);
      this.tableLayoutPanel1.Controls.Add(this.buttonXSync, 2, 9);
      this.tableLayoutPanel1.Controls.Add(this.comboBoxExCompare, 2, 6);
      this.tableLayoutPanel1.Controls.Add(this.comboTreeCredentials, 2, 2);
      this.tableLayoutPanel1.Controls.Add(this.comboBoxExDeleteObjects, 2, 5);
      this.tableLayoutPanel1.Controls.Add(this.buttonXCommandLine, 3, 9);
      this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 12;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.Size = new System.Drawing.Size(622, 420);
      this.tableLayoutPanel1.TabIndex = 0;
      // 
      // checkBoxFlat
      // 
      this.checkBoxFlat.AutoSize = true;
      this.tableLayoutPanel1.SetColumnSpan(this.checkBoxFlat, 2);
      this.checkBoxFlat.Dock = System.Windows.Forms.DockStyle.Fill;
      this.checkBoxFlat.Location = new System.Drawing.Point(148, 209);
      this.checkBoxFlat.Name = "checkBoxFlat";
      this.checkBoxFlat.Size = new System.Drawing.Size(440, 21);
      this.checkBoxFlat.TabIndex = 18;
      this.checkBoxFlat.Text = "Sync flat";
      this.checkBoxFlat.UseVisualStyleBackColor = true;
      this.checkBoxFlat.Visible = false;
      // 
      // checkBoxX7
      // 
      this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
      // 
      // 
      // 
      this.checkBoxX7.BackgroundStyle.Class = "";
      this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.checkBoxX7.Dock = System.Windows.Forms.DockStyle.Fill;
      this.checkBoxX7.Location = new System.Drawing.Point(3, 209);
      this.checkBoxX7.Name = "checkBoxX7";
      this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
      this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX7.TabIndex = 17;
      this.checkBoxX7.Tag = "MultiEdit:";
      this.checkBoxX7.Visible = false;
      // 
      // labelLastSync
      // 
      this.labelLastSync.AutoSize = true;
      this.tableLayoutPanel1.SetColumnSpan(this.labelLastSync, 2);
      this.labelLastSync.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelLastSync.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelLastSync.Location = new System.Drawing.Point(148, 287);
      this.labelLastSync.Name = "labelLastSync";
      this.labelLastSync.Size = new System.Drawing.Size(440, 27);
      this.labelLastSync.TabIndex = 23;
      this.labelLastSync.Text = "Last sync:";
      this.labelLastSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // comboBoxExSyncType
      // 
      this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExSyncType, 2);
      this.comboBoxExSyncType.DisplayMember = "Value";
      this.comboBoxExSyncType.Dock = System.Windows.Forms.DockStyle.Fill;
      this.comboBoxExSyncType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
      this.comboBoxExSyncType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.comboBoxExSyncType.FormattingEnabled = true;
      this.comboBoxExSyncType.ItemHeight = 14;
      this.comboBoxExSyncType.Location = new System.Drawing.Point(148, 127);
      this.comboBoxExSyncType.Name = "comboBoxExSyncType";
      this.comboBoxExSyncType.Size = new System.Drawing.Size(440, 20);
      this.comboBoxExSyncType.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.comboBoxExSyncType.TabIndex = 10;
      this.comboBoxExSyncType.ValueMember = "Key";
      // 
      // labelSyncType
      // 
      this.labelSyncType.AutoSize = true;
      this.labelSyncType.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelSyncType.Location = new System.Drawing.Point(28, 124);
      this.labelSyncType.Name = "labelSyncType";
      this.labelSyncType.Size = new System.Drawing.Size(114, 27);
      this.labelSyncType.TabIndex = 9;
      this.labelSyncType.Text = "Type";
      this.labelSyncType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
      this.checkBoxX6.Location = new System.Drawing.Point(3, 127);
      this.checkBoxX6.Name = "checkBoxX6";
      this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
      this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX6.TabIndex = 8;
      this.checkBoxX6.Tag = "MultiEdit:";
      this.checkBoxX6.Visible = false;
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
      this.checkBoxX5.Location = new System.Drawing.Point(3, 236);
      this.checkBoxX5.Name = "checkBoxX5";
      this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
      this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX5.TabIndex = 19;
      this.checkBoxX5.Tag = "MultiEdit:";
      this.checkBoxX5.Visible = false;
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
      this.checkBoxX3.Location = new System.Drawing.Point(3, 181);
      this.checkBoxX3.Name = "checkBoxX3";
      this.checkBoxX3.Size = new System.Drawing.Size(19, 22);
      this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX3.TabIndex = 14;
      this.checkBoxX3.Tag = "MultiEdit:";
      this.checkBoxX3.Visible = false;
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
      this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX2.TabIndex = 1;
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
      this.checkBoxX1.Location = new System.Drawing.Point(3, 154);
      this.checkBoxX1.Name = "checkBoxX1";
      this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
      this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX1.TabIndex = 11;
      this.checkBoxX1.Tag = "MultiEdit:";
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
      this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.checkBoxX4.TabIndex = 4;
      this.checkBoxX4.Tag = "MultiEdit:";
      this.checkBoxX4.Visible = false;
      // 
      // labelXOptions
      // 
      // 
      // 
      // 
      this.labelXOptions.BackgroundStyle.Class = "";
      this.labelXOptions.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.tableLayoutPanel1.SetColumnSpan(this.labelXOptions, 4);
      this.labelXOptions.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelXOptions.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelXOptions.Location = new System.Drawing.Point(3, 92);
      this.labelXOptions.Name = "labelXOptions";
      this.labelXOptions.Size = new System.Drawing.Size(585, 29);
      this.labelXOptions.TabIndex = 7;
      this.labelXOptions.Text = "Options";
      // 
      // labelXGeneral
      // 
      // 
      // 
      // 
      this.labelXGeneral.BackgroundStyle.Class = "";
      this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 4);
      this.labelXGeneral.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelXGeneral.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelXGeneral.Location = new System.Drawing.Point(3, 3);
      this.labelXGeneral.Name = "labelXGeneral";
      this.labelXGeneral.Size = new System.Drawing.Size(585, 29);
      this.labelXGeneral.TabIndex = 0;
      this.labelXGeneral.Text = "General";
      // 
      // labelHost
      // 
      this.labelHost.AutoSize = true;
      this.labelHost.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelHost.Location = new System.Drawing.Point(28, 35);
      this.labelHost.Name = "labelHost";
      this.labelHost.Size = new System.Drawing.Size(114, 27);
      this.labelHost.TabIndex = 2;
      this.labelHost.Text = "HyperV-Host";
      this.labelHost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // labelCredentials
      // 
      this.labelCredentials.AutoSize = true;
      this.labelCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelCredentials.Location = new System.Drawing.Point(28, 62);
      this.labelCredentials.Name = "labelCredentials";
      this.labelCredentials.Size = new System.Drawing.Size(114, 27);
      this.labelCredentials.TabIndex = 5;
      this.labelCredentials.Text = "Credentials";
      this.labelCredentials.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // textBoxHyperVHost
      // 
      this.tableLayoutPanel1.SetColumnSpan(this.textBoxHyperVHost, 2);
      this.textBoxHyperVHost.Dock = System.Windows.Forms.DockStyle.Fill;
      this.textBoxHyperVHost.Location = new System.Drawing.Point(148, 38);
      this.textBoxHyperVHost.Name = "textBoxHyperVHost";
      this.textBoxHyperVHost.Size = new System.Drawing.Size(440, 20);
      this.textBoxHyperVHost.TabIndex = 3;
      // 
      // labelDeleteObjects
      // 
      this.labelDeleteObjects.AutoSize = true;
      this.labelDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelDeleteObjects.Location = new System.Drawing.Point(28, 151);
      this.labelDeleteObjects.Name = "labelDeleteObjects";
      this.labelDeleteObjects.Size = new System.Drawing.Size(114, 27);
      this.labelDeleteObjects.TabIndex = 12;
      this.labelDeleteObjects.Text = "Delete objects";
      this.labelDeleteObjects.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // labelCompareField
      // 
      this.labelCompareField.AutoSize = true;
      this.labelCompareField.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelCompareField.Location = new System.Drawing.Point(28, 178);
      this.labelCompareField.Name = "labelCompareField";
      this.labelCompareField.Size = new System.Drawing.Size(114, 28);
      this.labelCompareField.TabIndex = 15;
      this.labelCompareField.Text = "Compare Field";
      this.labelCompareField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.labelCompareField.Visible = false;
      // 
      // checkBoxStructure
      // 
      this.checkBoxStructure.AutoSize = true;
      this.tableLayoutPanel1.SetColumnSpan(this.checkBoxStructure, 2);
      this.checkBoxStructure.Dock = System.Windows.Forms.DockStyle.Fill;
      this.checkBoxStructure.Location = new System.Drawing.Point(148, 236);
      this.checkBoxStructure.Name = "checkBoxStructure";
      this.checkBoxStructure.Size = new System.Drawing.Size(440, 21);
      this.checkBoxStructure.TabIndex = 20;
      this.checkBoxStructure.Text = "Include folder structure";
      this.checkBoxStructure.UseVisualStyleBackColor = true;
      this.checkBoxStructure.Visible = false;
      // 
      // buttonXSync
      // 
      this.buttonXSync.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
      this.buttonXSync.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
      this.buttonXSync.Location = new System.Drawing.Point(148, 263);
      this.buttonXSync.Name = "buttonXSync";
      this.buttonXSync.Size = new System.Drawing.Size(120, 21);
      this.buttonXSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.buttonXSync.TabIndex = 21;
      this.buttonXSync.Text = "Sync";
      this.buttonXSync.Click += new System.EventHandler(buttonXSync_Click);
      // 
      // comboBoxExCompare
      // 
      this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExCompare, 2);
      this.comboBoxExCompare.DisplayMember = "Text";
      this.comboBoxExCompare.Dock = System.Windows.Forms.DockStyle.Fill;
      this.comboBoxExCompare.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
      this.comboBoxExCompare.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.comboBoxExCompare.FormattingEnabled = true;
      this.comboBoxExCompare.ItemHeight = 16;
      this.comboBoxExCompare.Location = new System.Drawing.Point(148, 181);
      this.comboBoxExCompare.Name = "comboBoxExCompare";
      this.comboBoxExCompare.Size = new System.Drawing.Size(440, 22);
      this.comboBoxExCompare.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.comboBoxExCompare.TabIndex = 16;
      this.comboBoxExCompare.Visible = false;
      // 
      // comboTreeCredentials
      // 
      this.comboTreeCredentials.BackColor = System.Drawing.SystemColors.Window;
      // 
      // 
      // 
      this.comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
      this.comboTreeCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.comboTreeCredentials.ButtonDropDown.Visible = true;
      this.tableLayoutPanel1.SetColumnSpan(this.comboTreeCredentials, 2);
      this.comboTreeCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
      this.comboTreeCredentials.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.comboTreeCredentials.Location = new System.Drawing.Point(148, 65);
      this.comboTreeCredentials.Name = "comboTreeCredentials";
      this.comboTreeCredentials.Size = new System.Drawing.Size(440, 21);
      this.comboTreeCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.comboTreeCredentials.TabIndex = 6;
      // 
      // comboBoxExDeleteObjects
      // 
      this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExDeleteObjects, 2);
      this.comboBoxExDeleteObjects.DisplayMember = "Value";
      this.comboBoxExDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
      this.comboBoxExDeleteObjects.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
      this.comboBoxExDeleteObjects.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.comboBoxExDeleteObjects.FormattingEnabled = true;
      this.comboBoxExDeleteObjects.ItemHeight = 14;
      this.comboBoxExDeleteObjects.Location = new System.Drawing.Point(148, 154);
      this.comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
      this.comboBoxExDeleteObjects.Size = new System.Drawing.Size(440, 20);
      this.comboBoxExDeleteObjects.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.comboBoxExDeleteObjects.TabIndex = 13;
      this.comboBoxExDeleteObjects.ValueMember = "Key";
      // 
      // buttonXCommandLine
      // 
      this.buttonXCommandLine.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
      this.buttonXCommandLine.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
      this.buttonXCommandLine.Dock = System.Windows.Forms.DockStyle.Right;
      this.buttonXCommandLine.Location = new System.Drawing.Point(468, 263);
      this.buttonXCommandLine.Name = "buttonXCommandLine";
      this.buttonXCommandLine.Size = new System.Drawing.Size(120, 21);
      this.buttonXCommandLine.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
      this.buttonXCommandLine.TabIndex = 22;
      this.buttonXCommandLine.Text = "Command line";
      this.buttonXCommandLine.Click += new System.EventHandler(buttonXCommandLine_Click);
      // 
      // HyperVSyncPropertiesControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.tableLayoutPanel1);
      this.Name = "HyperVSyncPropertiesControl";
      this.Size = new System.Drawing.Size(622, 420);
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();
      this.ResumeLayout(false);

    }

    #endregion private Code

    private TableLayoutPanel tableLayoutPanel1;
    private LabelX labelXOptions;
    private LabelX labelXGeneral;
    private Label labelHost;
    private Label labelCredentials;
    private TextBox textBoxHyperVHost;
    private Label labelDeleteObjects;
    private Label labelCompareField;
    private CheckBox checkBoxStructure;
    private ButtonX buttonXSync;
    private ComboBoxEx comboBoxExCompare;
    private ComboTree comboTreeCredentials;
    private ComboBoxEx comboBoxExDeleteObjects;
    private CheckBoxX checkBoxX5;
    private CheckBoxX checkBoxX3;
    private CheckBoxX checkBoxX2;
    private CheckBoxX checkBoxX1;
    private CheckBoxX checkBoxX4;
    private ComboBoxEx comboBoxExSyncType;
    private Label labelSyncType;
    private CheckBoxX checkBoxX6;
    private ButtonX buttonXCommandLine;
    private Label labelLastSync;
    private CheckBox checkBoxFlat;
    private CheckBoxX checkBoxX7;
  }
}
