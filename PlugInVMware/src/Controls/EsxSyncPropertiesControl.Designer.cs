namespace PlugInVMware.Controls
{
    partial class EsxSyncPropertiesControl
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
            this.comboBoxExProtocol = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelProtocol = new System.Windows.Forms.Label();
            this.checkBoxX12 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.comboBoxExCustom1 = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.comboBoxExCustom3 = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.comboBoxExCustom2 = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelCustom2 = new System.Windows.Forms.Label();
            this.labelCustom3 = new System.Windows.Forms.Label();
            this.labelCustom1 = new System.Windows.Forms.Label();
            this.checkBoxX11 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX10 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX9 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.labelXFieldMapping = new DevComponents.DotNetBar.LabelX();
            this.checkBoxFlat = new System.Windows.Forms.CheckBox();
            this.checkBoxX8 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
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
            this.textBoxEsxHost = new System.Windows.Forms.TextBox();
            this.labelDeleteObjects = new System.Windows.Forms.Label();
            this.labelCompareField = new System.Windows.Forms.Label();
            this.checkBoxStructure = new System.Windows.Forms.CheckBox();
            this.buttonXSync = new DevComponents.DotNetBar.ButtonX();
            this.comboBoxExCompare = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.comboTreeCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
            this.comboBoxExDeleteObjects = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.buttonXCommandLine = new DevComponents.DotNetBar.ButtonX();
            this.labelNameMapping = new System.Windows.Forms.Label();
            this.comboBoxExMapping = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelLastSync = new System.Windows.Forms.Label();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 158F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExProtocol, 2, 5);
            this.tableLayoutPanel1.Controls.Add(this.labelProtocol, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX12, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExCustom1, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExCustom3, 2, 8);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExCustom2, 2, 7);
            this.tableLayoutPanel1.Controls.Add(this.labelCustom2, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.labelCustom3, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.labelCustom1, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX11, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX10, 0, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX9, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.labelXFieldMapping, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxFlat, 2, 13);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX8, 0, 13);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExSyncType, 2, 10);
            this.tableLayoutPanel1.Controls.Add(this.labelSyncType, 1, 10);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 10);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 14);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 12);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 11);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelXOptions, 0, 9);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelHost, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelCredentials, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.textBoxEsxHost, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.labelDeleteObjects, 1, 11);
            this.tableLayoutPanel1.Controls.Add(this.labelCompareField, 1, 12);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxStructure, 2, 14);
            this.tableLayoutPanel1.Controls.Add(this.buttonXSync, 2, 15);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExCompare, 2, 12);
            this.tableLayoutPanel1.Controls.Add(this.comboTreeCredentials, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExDeleteObjects, 2, 11);
            this.tableLayoutPanel1.Controls.Add(this.buttonXCommandLine, 3, 15);
            this.tableLayoutPanel1.Controls.Add(this.labelNameMapping, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExMapping, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.labelLastSync, 2, 16);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 18;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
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
            this.tableLayoutPanel1.Size = new System.Drawing.Size(622, 561);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // comboBoxExProtocol
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExProtocol, 2);
            this.comboBoxExProtocol.DisplayMember = "Value";
            this.comboBoxExProtocol.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExProtocol.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExProtocol.FormattingEnabled = true;
            this.comboBoxExProtocol.ItemHeight = 14;
            this.comboBoxExProtocol.Location = new System.Drawing.Point(186, 154);
            this.comboBoxExProtocol.Name = "comboBoxExProtocol";
            this.comboBoxExProtocol.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExProtocol.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExProtocol.TabIndex = 13;
            this.comboBoxExProtocol.ValueMember = "Key";
            // 
            // labelProtocol
            // 
            this.labelProtocol.AutoSize = true;
            this.labelProtocol.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelProtocol.Location = new System.Drawing.Point(28, 151);
            this.labelProtocol.Name = "labelProtocol";
            this.labelProtocol.Size = new System.Drawing.Size(152, 27);
            this.labelProtocol.TabIndex = 12;
            this.labelProtocol.Text = "Protocol";
            this.labelProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX12
            // 
            // 
            // 
            // 
            this.checkBoxX12.BackgroundStyle.Class = "";
            this.checkBoxX12.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX12.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX12.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX12.Location = new System.Drawing.Point(3, 154);
            this.checkBoxX12.Name = "checkBoxX12";
            this.checkBoxX12.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX12.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX12.TabIndex = 11;
            this.checkBoxX12.Tag = "MultiEdit:VMProtocol";
            this.checkBoxX12.Visible = false;
            // 
            // comboBoxExCustom1
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExCustom1, 2);
            this.comboBoxExCustom1.DisplayMember = "Value";
            this.comboBoxExCustom1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExCustom1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExCustom1.FormattingEnabled = true;
            this.comboBoxExCustom1.ItemHeight = 14;
            this.comboBoxExCustom1.Location = new System.Drawing.Point(186, 181);
            this.comboBoxExCustom1.Name = "comboBoxExCustom1";
            this.comboBoxExCustom1.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExCustom1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExCustom1.TabIndex = 16;
            this.comboBoxExCustom1.ValueMember = "Key";
            // 
            // comboBoxExCustom3
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExCustom3, 2);
            this.comboBoxExCustom3.DisplayMember = "Value";
            this.comboBoxExCustom3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExCustom3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExCustom3.FormattingEnabled = true;
            this.comboBoxExCustom3.ItemHeight = 14;
            this.comboBoxExCustom3.Location = new System.Drawing.Point(186, 235);
            this.comboBoxExCustom3.Name = "comboBoxExCustom3";
            this.comboBoxExCustom3.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExCustom3.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExCustom3.TabIndex = 22;
            this.comboBoxExCustom3.ValueMember = "Key";
            // 
            // comboBoxExCustom2
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExCustom2, 2);
            this.comboBoxExCustom2.DisplayMember = "Value";
            this.comboBoxExCustom2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExCustom2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExCustom2.FormattingEnabled = true;
            this.comboBoxExCustom2.ItemHeight = 14;
            this.comboBoxExCustom2.Location = new System.Drawing.Point(186, 208);
            this.comboBoxExCustom2.Name = "comboBoxExCustom2";
            this.comboBoxExCustom2.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExCustom2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExCustom2.TabIndex = 19;
            this.comboBoxExCustom2.ValueMember = "Key";
            // 
            // labelCustom2
            // 
            this.labelCustom2.AutoSize = true;
            this.labelCustom2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCustom2.Location = new System.Drawing.Point(28, 205);
            this.labelCustom2.Name = "labelCustom2";
            this.labelCustom2.Size = new System.Drawing.Size(152, 27);
            this.labelCustom2.TabIndex = 18;
            this.labelCustom2.Text = "Custom2";
            this.labelCustom2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelCustom3
            // 
            this.labelCustom3.AutoSize = true;
            this.labelCustom3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCustom3.Location = new System.Drawing.Point(28, 232);
            this.labelCustom3.Name = "labelCustom3";
            this.labelCustom3.Size = new System.Drawing.Size(152, 27);
            this.labelCustom3.TabIndex = 21;
            this.labelCustom3.Text = "Custom3";
            this.labelCustom3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelCustom1
            // 
            this.labelCustom1.AutoSize = true;
            this.labelCustom1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCustom1.Location = new System.Drawing.Point(28, 178);
            this.labelCustom1.Name = "labelCustom1";
            this.labelCustom1.Size = new System.Drawing.Size(152, 27);
            this.labelCustom1.TabIndex = 15;
            this.labelCustom1.Text = "Custom1";
            this.labelCustom1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX11
            // 
            // 
            // 
            // 
            this.checkBoxX11.BackgroundStyle.Class = "";
            this.checkBoxX11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX11.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX11.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX11.Location = new System.Drawing.Point(3, 181);
            this.checkBoxX11.Name = "checkBoxX11";
            this.checkBoxX11.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX11.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX11.TabIndex = 14;
            this.checkBoxX11.Tag = "MultiEdit:VMMapping";
            this.checkBoxX11.Visible = false;
            // 
            // checkBoxX10
            // 
            // 
            // 
            // 
            this.checkBoxX10.BackgroundStyle.Class = "";
            this.checkBoxX10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX10.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX10.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX10.Location = new System.Drawing.Point(3, 235);
            this.checkBoxX10.Name = "checkBoxX10";
            this.checkBoxX10.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX10.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX10.TabIndex = 20;
            this.checkBoxX10.Tag = "MultiEdit:VMMapping";
            this.checkBoxX10.Visible = false;
            // 
            // checkBoxX9
            // 
            // 
            // 
            // 
            this.checkBoxX9.BackgroundStyle.Class = "";
            this.checkBoxX9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX9.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX9.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX9.Location = new System.Drawing.Point(3, 208);
            this.checkBoxX9.Name = "checkBoxX9";
            this.checkBoxX9.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX9.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX9.TabIndex = 17;
            this.checkBoxX9.Tag = "MultiEdit:VMMapping";
            this.checkBoxX9.Visible = false;
            // 
            // labelXFieldMapping
            // 
            // 
            // 
            // 
            this.labelXFieldMapping.BackgroundStyle.Class = "";
            this.labelXFieldMapping.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXFieldMapping, 4);
            this.labelXFieldMapping.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXFieldMapping.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXFieldMapping.Location = new System.Drawing.Point(3, 92);
            this.labelXFieldMapping.Name = "labelXFieldMapping";
            this.labelXFieldMapping.Size = new System.Drawing.Size(585, 29);
            this.labelXFieldMapping.TabIndex = 7;
            this.labelXFieldMapping.Text = "Options";
            // 
            // checkBoxFlat
            // 
            this.checkBoxFlat.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxFlat, 2);
            this.checkBoxFlat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxFlat.Location = new System.Drawing.Point(186, 379);
            this.checkBoxFlat.Name = "checkBoxFlat";
            this.checkBoxFlat.Size = new System.Drawing.Size(402, 21);
            this.checkBoxFlat.TabIndex = 34;
            this.checkBoxFlat.Text = "Flat sync";
            this.checkBoxFlat.UseVisualStyleBackColor = true;
            this.checkBoxFlat.CheckedChanged += new System.EventHandler(this.checkBoxFlat_CheckedChanged);
            // 
            // checkBoxX8
            // 
            // 
            // 
            // 
            this.checkBoxX8.BackgroundStyle.Class = "";
            this.checkBoxX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX8.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX8.Location = new System.Drawing.Point(3, 379);
            this.checkBoxX8.Name = "checkBoxX8";
            this.checkBoxX8.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX8.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX8.TabIndex = 33;
            this.checkBoxX8.Tag = "MultiEdit:VMFlatSync";
            this.checkBoxX8.Visible = false;
            // 
            // checkBoxX7
            // 
            // 
            // 
            // 
            this.checkBoxX7.BackgroundStyle.Class = "";
            this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX7.Location = new System.Drawing.Point(3, 127);
            this.checkBoxX7.Name = "checkBoxX7";
            this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX7.TabIndex = 8;
            this.checkBoxX7.Tag = "MultiEdit:VMMapping";
            this.checkBoxX7.Visible = false;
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
            this.comboBoxExSyncType.Location = new System.Drawing.Point(186, 297);
            this.comboBoxExSyncType.Name = "comboBoxExSyncType";
            this.comboBoxExSyncType.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExSyncType.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExSyncType.TabIndex = 26;
            this.comboBoxExSyncType.ValueMember = "Key";
            // 
            // labelSyncType
            // 
            this.labelSyncType.AutoSize = true;
            this.labelSyncType.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelSyncType.Location = new System.Drawing.Point(28, 294);
            this.labelSyncType.Name = "labelSyncType";
            this.labelSyncType.Size = new System.Drawing.Size(152, 27);
            this.labelSyncType.TabIndex = 25;
            this.labelSyncType.Text = "Type";
            this.labelSyncType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX6
            // 
            // 
            // 
            // 
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 297);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX6.TabIndex = 24;
            this.checkBoxX6.Tag = "MultiEdit:VMType";
            this.checkBoxX6.Visible = false;
            // 
            // checkBoxX5
            // 
            // 
            // 
            // 
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 406);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX5.TabIndex = 35;
            this.checkBoxX5.Tag = "MultiEdit:VMIncludeFolderStructure";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX3
            // 
            // 
            // 
            // 
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 351);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 22);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX3.TabIndex = 30;
            this.checkBoxX3.Tag = "MultiEdit:VMCompareField";
            this.checkBoxX3.Visible = false;
            // 
            // checkBoxX2
            // 
            // 
            // 
            // 
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX2.TabIndex = 1;
            this.checkBoxX2.Tag = "MultiEdit:VMEsxHost";
            this.checkBoxX2.Visible = false;
            // 
            // checkBoxX1
            // 
            // 
            // 
            // 
            this.checkBoxX1.BackgroundStyle.Class = "";
            this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX1.Location = new System.Drawing.Point(3, 324);
            this.checkBoxX1.Name = "checkBoxX1";
            this.checkBoxX1.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX1.TabIndex = 27;
            this.checkBoxX1.Tag = "MultiEdit:VMDeleteObjects";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxX4
            // 
            // 
            // 
            // 
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 65);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.checkBoxX4.TabIndex = 4;
            this.checkBoxX4.Tag = "MultiEdit:VMCredentials";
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
            this.labelXOptions.Location = new System.Drawing.Point(3, 262);
            this.labelXOptions.Name = "labelXOptions";
            this.labelXOptions.Size = new System.Drawing.Size(585, 29);
            this.labelXOptions.TabIndex = 23;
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
            this.labelHost.Size = new System.Drawing.Size(152, 27);
            this.labelHost.TabIndex = 2;
            this.labelHost.Text = "ESX-Host";
            this.labelHost.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelCredentials
            // 
            this.labelCredentials.AutoSize = true;
            this.labelCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCredentials.Location = new System.Drawing.Point(28, 62);
            this.labelCredentials.Name = "labelCredentials";
            this.labelCredentials.Size = new System.Drawing.Size(152, 27);
            this.labelCredentials.TabIndex = 5;
            this.labelCredentials.Text = "Credentials";
            this.labelCredentials.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxEsxHost
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.textBoxEsxHost, 2);
            this.textBoxEsxHost.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxEsxHost.Location = new System.Drawing.Point(186, 38);
            this.textBoxEsxHost.Name = "textBoxEsxHost";
            this.textBoxEsxHost.Size = new System.Drawing.Size(402, 20);
            this.textBoxEsxHost.TabIndex = 3;
            // 
            // labelDeleteObjects
            // 
            this.labelDeleteObjects.AutoSize = true;
            this.labelDeleteObjects.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDeleteObjects.Location = new System.Drawing.Point(28, 321);
            this.labelDeleteObjects.Name = "labelDeleteObjects";
            this.labelDeleteObjects.Size = new System.Drawing.Size(152, 27);
            this.labelDeleteObjects.TabIndex = 28;
            this.labelDeleteObjects.Text = "Delete objects";
            this.labelDeleteObjects.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelCompareField
            // 
            this.labelCompareField.AutoSize = true;
            this.labelCompareField.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCompareField.Location = new System.Drawing.Point(28, 348);
            this.labelCompareField.Name = "labelCompareField";
            this.labelCompareField.Size = new System.Drawing.Size(152, 28);
            this.labelCompareField.TabIndex = 31;
            this.labelCompareField.Text = "Compare Field";
            this.labelCompareField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelCompareField.Visible = false;
            // 
            // checkBoxStructure
            // 
            this.checkBoxStructure.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxStructure, 2);
            this.checkBoxStructure.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxStructure.Location = new System.Drawing.Point(186, 406);
            this.checkBoxStructure.Name = "checkBoxStructure";
            this.checkBoxStructure.Size = new System.Drawing.Size(402, 21);
            this.checkBoxStructure.TabIndex = 36;
            this.checkBoxStructure.Text = "Include folder structure";
            this.checkBoxStructure.UseVisualStyleBackColor = true;
            this.checkBoxStructure.Visible = false;
            // 
            // buttonXSync
            // 
            this.buttonXSync.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXSync.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXSync.Location = new System.Drawing.Point(186, 433);
            this.buttonXSync.Name = "buttonXSync";
            this.buttonXSync.Size = new System.Drawing.Size(120, 21);
            this.buttonXSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.buttonXSync.TabIndex = 37;
            this.buttonXSync.Text = "Sync";
            this.buttonXSync.Click += new System.EventHandler(this.buttonXSync_Click);
            // 
            // comboBoxExCompare
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExCompare, 2);
            this.comboBoxExCompare.DisplayMember = "Value";
            this.comboBoxExCompare.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExCompare.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExCompare.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExCompare.FormattingEnabled = true;
            this.comboBoxExCompare.ItemHeight = 16;
            this.comboBoxExCompare.Location = new System.Drawing.Point(186, 351);
            this.comboBoxExCompare.Name = "comboBoxExCompare";
            this.comboBoxExCompare.Size = new System.Drawing.Size(402, 22);
            this.comboBoxExCompare.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExCompare.TabIndex = 32;
            this.comboBoxExCompare.ValueMember = "Key";
            this.comboBoxExCompare.Visible = false;
            // 
            // comboTreeCredentials
            // 
            // 
            // 
            // 
            this.comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
            this.comboTreeCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.comboTreeCredentials.ButtonDropDown.Visible = true;
            this.comboTreeCredentials.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanel1.SetColumnSpan(this.comboTreeCredentials, 2);
            this.comboTreeCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboTreeCredentials.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.comboTreeCredentials.Location = new System.Drawing.Point(186, 65);
            this.comboTreeCredentials.Name = "comboTreeCredentials";
            this.comboTreeCredentials.Size = new System.Drawing.Size(402, 21);
            this.comboTreeCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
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
            this.comboBoxExDeleteObjects.Location = new System.Drawing.Point(186, 324);
            this.comboBoxExDeleteObjects.Name = "comboBoxExDeleteObjects";
            this.comboBoxExDeleteObjects.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExDeleteObjects.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExDeleteObjects.TabIndex = 29;
            this.comboBoxExDeleteObjects.ValueMember = "Key";
            // 
            // buttonXCommandLine
            // 
            this.buttonXCommandLine.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCommandLine.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXCommandLine.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonXCommandLine.Location = new System.Drawing.Point(468, 433);
            this.buttonXCommandLine.Name = "buttonXCommandLine";
            this.buttonXCommandLine.Size = new System.Drawing.Size(120, 21);
            this.buttonXCommandLine.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.buttonXCommandLine.TabIndex = 38;
            this.buttonXCommandLine.Text = "Command line";
            this.buttonXCommandLine.Click += new System.EventHandler(this.buttonXCommandLine_Click);
            // 
            // labelNameMapping
            // 
            this.labelNameMapping.AutoSize = true;
            this.labelNameMapping.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelNameMapping.Location = new System.Drawing.Point(28, 124);
            this.labelNameMapping.Name = "labelNameMapping";
            this.labelNameMapping.Size = new System.Drawing.Size(152, 27);
            this.labelNameMapping.TabIndex = 9;
            this.labelNameMapping.Text = "Name";
            this.labelNameMapping.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExMapping
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExMapping, 2);
            this.comboBoxExMapping.DisplayMember = "Value";
            this.comboBoxExMapping.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExMapping.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExMapping.FormattingEnabled = true;
            this.comboBoxExMapping.ItemHeight = 14;
            this.comboBoxExMapping.Location = new System.Drawing.Point(186, 127);
            this.comboBoxExMapping.Name = "comboBoxExMapping";
            this.comboBoxExMapping.Size = new System.Drawing.Size(402, 20);
            this.comboBoxExMapping.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExMapping.TabIndex = 10;
            this.comboBoxExMapping.ValueMember = "Key";
            // 
            // labelLastSync
            // 
            this.labelLastSync.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelLastSync, 2);
            this.labelLastSync.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelLastSync.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelLastSync.Location = new System.Drawing.Point(186, 457);
            this.labelLastSync.Name = "labelLastSync";
            this.labelLastSync.Size = new System.Drawing.Size(402, 27);
            this.labelLastSync.TabIndex = 39;
            this.labelLastSync.Text = "Last sync:";
            this.labelLastSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // EsxSyncPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "EsxSyncPropertiesControl";
            this.Size = new System.Drawing.Size(622, 561);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXOptions;
        private DevComponents.DotNetBar.LabelX labelXGeneral;
        private System.Windows.Forms.Label labelHost;
        private System.Windows.Forms.Label labelCredentials;
        private System.Windows.Forms.TextBox textBoxEsxHost;
        private System.Windows.Forms.Label labelDeleteObjects;
        private System.Windows.Forms.Label labelCompareField;
        private System.Windows.Forms.CheckBox checkBoxStructure;
        private DevComponents.DotNetBar.ButtonX buttonXSync;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExCompare;
        private DevComponents.DotNetBar.Controls.ComboTree comboTreeCredentials;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExDeleteObjects;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExSyncType;
        private System.Windows.Forms.Label labelSyncType;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
        private DevComponents.DotNetBar.ButtonX buttonXCommandLine;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX7;
        private System.Windows.Forms.Label labelNameMapping;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExMapping;
        private System.Windows.Forms.Label labelLastSync;
        private System.Windows.Forms.CheckBox checkBoxFlat;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX8;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExCustom1;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExCustom3;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExCustom2;
        private System.Windows.Forms.Label labelCustom2;
        private System.Windows.Forms.Label labelCustom3;
        private System.Windows.Forms.Label labelCustom1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX11;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX10;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX9;
        private DevComponents.DotNetBar.LabelX labelXFieldMapping;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExProtocol;
        private System.Windows.Forms.Label labelProtocol;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX12;
    }
}
