namespace CloudAdminUI.DockControls
{
	partial class ConnectionStateControl
	{
		private System.ComponentModel.IContainer components;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			this.buttonItemProperties = new DevComponents.DotNetBar.ButtonItem();
			this.buttonItemGoto = new DevComponents.DotNetBar.ButtonItem();
			this.buttonItemContextMenu = new DevComponents.DotNetBar.ButtonItem();
			this.buttonItemCopy = new DevComponents.DotNetBar.ButtonItem();
			this.contextMenuBar1 = new DevComponents.DotNetBar.ContextMenuBar();
			this.dataGridViewX1 = new DevComponents.DotNetBar.Controls.DataGridViewX();
			this.columnHeaderImage = new System.Windows.Forms.DataGridViewImageColumn();
			this.Id = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.BaseItem = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.columnHeaderName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.columnHeaderDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.columnHeaderType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.columnHeaderPath = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.NodeType = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.columnHeaderDestination = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.columnHeaderIpAddress = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.buttonXStart = new DevComponents.DotNetBar.ButtonX();
			this.buttonXConnect = new DevComponents.DotNetBar.ButtonX();
			this.buttonXGoto = new DevComponents.DotNetBar.ButtonX();
			this.comboBoxExIn = new DevComponents.DotNetBar.Controls.ComboBoxEx();
			this.labelXIn = new DevComponents.DotNetBar.LabelX();
			this.comboBoxExAttribute = new DevComponents.DotNetBar.Controls.ComboBoxEx();
			this.labelXAttribute = new DevComponents.DotNetBar.LabelX();
			this.textBoxFind = new System.Windows.Forms.TextBox();
			this.labelXFind = new DevComponents.DotNetBar.LabelX();
			this.buttonXRefresh = new DevComponents.DotNetBar.ButtonX();
			this.panelExFilter = new DevComponents.DotNetBar.PanelEx();
			((System.ComponentModel.ISupportInitialize)(this.contextMenuBar1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataGridViewX1)).BeginInit();
			this.panelExFilter.SuspendLayout();
			this.SuspendLayout();
			// 
			// buttonItemProperties
			// 
			this.buttonItemProperties.Name = "buttonItemProperties";
			this.buttonItemProperties.Text = "buttonItemProperties";
			// 
			// buttonItemGoto
			// 
			this.buttonItemGoto.Name = "buttonItemGoto";
			this.buttonItemGoto.Text = "buttonItemGoto";
			// 
			// buttonItemContextMenu
			// 
			this.buttonItemContextMenu.AutoExpandOnClick = true;
			this.buttonItemContextMenu.Name = "buttonItemContextMenu";
			this.buttonItemContextMenu.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.buttonItemGoto,
			this.buttonItemCopy,
			this.buttonItemProperties});
			this.buttonItemContextMenu.Text = "buttonItem1";
			// 
			// buttonItemCopy
			// 
			this.buttonItemCopy.Name = "buttonItemCopy";
			this.buttonItemCopy.Text = "buttonItemCopy";
			// 
			// contextMenuBar1
			// 
			this.contextMenuBar1.AntiAlias = true;
			this.contextMenuBar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.buttonItemContextMenu});
			this.contextMenuBar1.Location = new System.Drawing.Point(8, 81);
			this.contextMenuBar1.Name = "contextMenuBar1";
			this.contextMenuBar1.Size = new System.Drawing.Size(75, 25);
			this.contextMenuBar1.Stretch = true;
			this.contextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.contextMenuBar1.TabIndex = 5;
			this.contextMenuBar1.TabStop = false;
			this.contextMenuBar1.Text = "contextMenuBar1";
			// 
			// dataGridViewX1
			// 
			this.dataGridViewX1.AllowUserToAddRows = false;
			this.dataGridViewX1.AllowUserToDeleteRows = false;
			this.dataGridViewX1.AllowUserToOrderColumns = true;
			this.dataGridViewX1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dataGridViewX1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
			this.columnHeaderImage,
			this.Id,
			this.BaseItem,
			this.columnHeaderName,
			this.columnHeaderDescription,
			this.columnHeaderType,
			this.columnHeaderPath,
			this.NodeType,
			this.columnHeaderDestination,
			this.columnHeaderIpAddress});
			this.contextMenuBar1.SetContextMenuEx(this.dataGridViewX1, this.buttonItemContextMenu);
			this.dataGridViewX1.ContextMenuStrip = this.contextMenuStrip1;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
			this.dataGridViewX1.DefaultCellStyle = dataGridViewCellStyle1;
			this.dataGridViewX1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGridViewX1.GridColor = System.Drawing.Color.FromArgb(((int)(((byte)(208)))), ((int)(((byte)(215)))), ((int)(((byte)(229)))));
			this.dataGridViewX1.HighlightSelectedColumnHeaders = false;
			this.dataGridViewX1.Location = new System.Drawing.Point(0, 37);
			this.dataGridViewX1.Name = "dataGridViewX1";
			this.dataGridViewX1.ReadOnly = true;
			this.dataGridViewX1.RowHeadersWidth = 25;
			this.dataGridViewX1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dataGridViewX1.Size = new System.Drawing.Size(950, 480);
			this.dataGridViewX1.TabIndex = 4;
			// 
			// columnHeaderImage
			// 
			this.columnHeaderImage.DataPropertyName = "TypeImage";
			this.columnHeaderImage.HeaderText = "";
			this.columnHeaderImage.Name = "columnHeaderImage";
			this.columnHeaderImage.ReadOnly = true;
			this.columnHeaderImage.Width = 30;
			// 
			// Id
			// 
			this.Id.DataPropertyName = "Id";
			this.Id.HeaderText = "Id";
			this.Id.Name = "Id";
			this.Id.ReadOnly = true;
			this.Id.Visible = false;
			// 
			// BaseItem
			// 
			this.BaseItem.DataPropertyName = "BaseItem";
			this.BaseItem.HeaderText = "BaseItem";
			this.BaseItem.Name = "BaseItem";
			this.BaseItem.ReadOnly = true;
			this.BaseItem.Visible = false;
			// 
			// columnHeaderName
			// 
			this.columnHeaderName.DataPropertyName = "DisplayName";
			this.columnHeaderName.HeaderText = "Name";
			this.columnHeaderName.MinimumWidth = 50;
			this.columnHeaderName.Name = "columnHeaderName";
			this.columnHeaderName.ReadOnly = true;
			this.columnHeaderName.Width = 150;
			// 
			// columnHeaderDescription
			// 
			this.columnHeaderDescription.DataPropertyName = "Description";
			this.columnHeaderDescription.HeaderText = "Description";
			this.columnHeaderDescription.MinimumWidth = 50;
			this.columnHeaderDescription.Name = "columnHeaderDescription";
			this.columnHeaderDescription.ReadOnly = true;
			this.columnHeaderDescription.Width = 150;
			// 
			// columnHeaderType
			// 
			this.columnHeaderType.DataPropertyName = "TypeText";
			this.columnHeaderType.HeaderText = "Type";
			this.columnHeaderType.MinimumWidth = 50;
			this.columnHeaderType.Name = "columnHeaderType";
			this.columnHeaderType.ReadOnly = true;
			// 
			// columnHeaderPath
			// 
			this.columnHeaderPath.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
			this.columnHeaderPath.DataPropertyName = "DisplayPath";
			this.columnHeaderPath.HeaderText = "Path";
			this.columnHeaderPath.MinimumWidth = 50;
			this.columnHeaderPath.Name = "columnHeaderPath";
			this.columnHeaderPath.ReadOnly = true;
			// 
			// NodeType
			// 
			this.NodeType.DataPropertyName = "NodeType";
			this.NodeType.HeaderText = "NodeType";
			this.NodeType.Name = "NodeType";
			this.NodeType.ReadOnly = true;
			this.NodeType.Visible = false;
			// 
			// columnHeaderDestination
			// 
			this.columnHeaderDestination.DataPropertyName = "Destination";
			this.columnHeaderDestination.HeaderText = "Destination";
			this.columnHeaderDestination.Name = "columnHeaderDestination";
			this.columnHeaderDestination.ReadOnly = true;
			// 
			// columnHeaderIpAddress
			// 
			this.columnHeaderIpAddress.DataPropertyName = "IpAddress";
			this.columnHeaderIpAddress.HeaderText = "IP address";
			this.columnHeaderIpAddress.Name = "columnHeaderIpAddress";
			this.columnHeaderIpAddress.ReadOnly = true;
			// 
			// contextMenuStrip1
			// 
			this.contextMenuStrip1.Name = "contextMenuStrip1";
			this.contextMenuStrip1.Size = new System.Drawing.Size(61, 4);
			// 
			// buttonXStart
			// 
			this.buttonXStart.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXStart.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXStart.Dock = System.Windows.Forms.DockStyle.Left;
			this.buttonXStart.Location = new System.Drawing.Point(810, 8);
			this.buttonXStart.Name = "buttonXStart";
			this.buttonXStart.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F6);
			this.buttonXStart.Size = new System.Drawing.Size(100, 21);
			this.buttonXStart.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXStart.TabIndex = 9;
			this.buttonXStart.Text = "Start";
			// 
			// buttonXConnect
			// 
			this.buttonXConnect.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXConnect.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXConnect.Dock = System.Windows.Forms.DockStyle.Left;
			this.buttonXConnect.Location = new System.Drawing.Point(710, 8);
			this.buttonXConnect.Name = "buttonXConnect";
			this.buttonXConnect.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F4);
			this.buttonXConnect.Size = new System.Drawing.Size(100, 21);
			this.buttonXConnect.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXConnect.TabIndex = 8;
			this.buttonXConnect.Text = "Connect";
			// 
			// buttonXGoto
			// 
			this.buttonXGoto.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXGoto.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXGoto.Dock = System.Windows.Forms.DockStyle.Left;
			this.buttonXGoto.Location = new System.Drawing.Point(610, 8);
			this.buttonXGoto.Name = "buttonXGoto";
			this.buttonXGoto.Size = new System.Drawing.Size(100, 21);
			this.buttonXGoto.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXGoto.TabIndex = 7;
			this.buttonXGoto.Text = "Goto";
			// 
			// comboBoxExIn
			// 
			this.comboBoxExIn.DisplayMember = "Text";
			this.comboBoxExIn.Dock = System.Windows.Forms.DockStyle.Left;
			this.comboBoxExIn.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.comboBoxExIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxExIn.FormattingEnabled = true;
			this.comboBoxExIn.ItemHeight = 14;
			this.comboBoxExIn.Location = new System.Drawing.Point(489, 8);
			this.comboBoxExIn.Name = "comboBoxExIn";
			this.comboBoxExIn.Size = new System.Drawing.Size(121, 20);
			this.comboBoxExIn.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.comboBoxExIn.TabIndex = 5;
			// 
			// labelXIn
			// 
			this.labelXIn.BackgroundStyle.Class = "";
			this.labelXIn.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.labelXIn.Dock = System.Windows.Forms.DockStyle.Left;
			this.labelXIn.Location = new System.Drawing.Point(453, 8);
			this.labelXIn.Name = "labelXIn";
			this.labelXIn.PaddingLeft = 5;
			this.labelXIn.Size = new System.Drawing.Size(36, 21);
			this.labelXIn.TabIndex = 4;
			this.labelXIn.Text = "in";
			// 
			// comboBoxExAttribute
			// 
			this.comboBoxExAttribute.DisplayMember = "Value";
			this.comboBoxExAttribute.Dock = System.Windows.Forms.DockStyle.Left;
			this.comboBoxExAttribute.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.comboBoxExAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxExAttribute.FormattingEnabled = true;
			this.comboBoxExAttribute.ItemHeight = 14;
			this.comboBoxExAttribute.Location = new System.Drawing.Point(323, 8);
			this.comboBoxExAttribute.Name = "comboBoxExAttribute";
			this.comboBoxExAttribute.Size = new System.Drawing.Size(130, 20);
			this.comboBoxExAttribute.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.comboBoxExAttribute.TabIndex = 3;
			this.comboBoxExAttribute.ValueMember = "Key";
			// 
			// labelXAttribute
			// 
			this.labelXAttribute.BackgroundStyle.Class = "";
			this.labelXAttribute.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.labelXAttribute.Dock = System.Windows.Forms.DockStyle.Left;
			this.labelXAttribute.Location = new System.Drawing.Point(248, 8);
			this.labelXAttribute.Name = "labelXAttribute";
			this.labelXAttribute.PaddingLeft = 5;
			this.labelXAttribute.Size = new System.Drawing.Size(75, 21);
			this.labelXAttribute.TabIndex = 2;
			this.labelXAttribute.Text = "Attribute";
			// 
			// textBoxFind
			// 
			this.textBoxFind.Dock = System.Windows.Forms.DockStyle.Left;
			this.textBoxFind.Location = new System.Drawing.Point(148, 8);
			this.textBoxFind.Name = "textBoxFind";
			this.textBoxFind.Size = new System.Drawing.Size(100, 20);
			this.textBoxFind.TabIndex = 1;
			// 
			// labelXFind
			// 
			this.labelXFind.BackgroundStyle.Class = "";
			this.labelXFind.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.labelXFind.Dock = System.Windows.Forms.DockStyle.Left;
			this.labelXFind.Location = new System.Drawing.Point(88, 8);
			this.labelXFind.Name = "labelXFind";
			this.labelXFind.PaddingLeft = 5;
			this.labelXFind.Size = new System.Drawing.Size(60, 21);
			this.labelXFind.TabIndex = 0;
			this.labelXFind.Text = "Find";
			// 
			// buttonXRefresh
			// 
			this.buttonXRefresh.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXRefresh.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXRefresh.Dock = System.Windows.Forms.DockStyle.Left;
			this.buttonXRefresh.Location = new System.Drawing.Point(8, 8);
			this.buttonXRefresh.Name = "buttonXRefresh";
			this.buttonXRefresh.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F5);
			this.buttonXRefresh.Size = new System.Drawing.Size(80, 21);
			this.buttonXRefresh.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXRefresh.TabIndex = 10;
			this.buttonXRefresh.Text = "Refresh";
			// 
			// panelExFilter
			// 
			this.panelExFilter.CanvasColor = System.Drawing.SystemColors.Control;
			this.panelExFilter.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.panelExFilter.Controls.Add(this.buttonXStart);
			this.panelExFilter.Controls.Add(this.buttonXConnect);
			this.panelExFilter.Controls.Add(this.buttonXGoto);
			this.panelExFilter.Controls.Add(this.comboBoxExIn);
			this.panelExFilter.Controls.Add(this.labelXIn);
			this.panelExFilter.Controls.Add(this.comboBoxExAttribute);
			this.panelExFilter.Controls.Add(this.labelXAttribute);
			this.panelExFilter.Controls.Add(this.textBoxFind);
			this.panelExFilter.Controls.Add(this.labelXFind);
			this.panelExFilter.Controls.Add(this.buttonXRefresh);
			this.panelExFilter.Dock = System.Windows.Forms.DockStyle.Top;
			this.panelExFilter.Location = new System.Drawing.Point(0, 0);
			this.panelExFilter.Name = "panelExFilter";
			this.panelExFilter.Padding = new System.Windows.Forms.Padding(8);
			this.panelExFilter.Size = new System.Drawing.Size(950, 37);
			this.panelExFilter.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.panelExFilter.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.panelExFilter.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
			this.panelExFilter.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.panelExFilter.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.panelExFilter.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.panelExFilter.Style.GradientAngle = 90;
			this.panelExFilter.TabIndex = 3;
			// 
			// ConnectionStateControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.contextMenuBar1);
			this.Controls.Add(this.dataGridViewX1);
			this.Controls.Add(this.panelExFilter);
			this.Name = "ConnectionStateControl";
			this.Size = new System.Drawing.Size(950, 517);
			((System.ComponentModel.ISupportInitialize)(this.contextMenuBar1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataGridViewX1)).EndInit();
			this.panelExFilter.ResumeLayout(false);
			this.panelExFilter.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion

		private DevComponents.DotNetBar.ButtonItem buttonItemProperties;
		private DevComponents.DotNetBar.ButtonItem buttonItemGoto;
		private DevComponents.DotNetBar.ButtonItem buttonItemContextMenu;
		private DevComponents.DotNetBar.ButtonItem buttonItemCopy;
		private DevComponents.DotNetBar.ContextMenuBar contextMenuBar1;
		private DevComponents.DotNetBar.Controls.DataGridViewX dataGridViewX1;
		private System.Windows.Forms.DataGridViewImageColumn columnHeaderImage;
		private System.Windows.Forms.DataGridViewTextBoxColumn Id;
		private System.Windows.Forms.DataGridViewTextBoxColumn BaseItem;
		private System.Windows.Forms.DataGridViewTextBoxColumn columnHeaderName;
		private System.Windows.Forms.DataGridViewTextBoxColumn columnHeaderDescription;
		private System.Windows.Forms.DataGridViewTextBoxColumn columnHeaderType;
		private System.Windows.Forms.DataGridViewTextBoxColumn columnHeaderPath;
		private System.Windows.Forms.DataGridViewTextBoxColumn NodeType;
		private System.Windows.Forms.DataGridViewTextBoxColumn columnHeaderDestination;
		private System.Windows.Forms.DataGridViewTextBoxColumn columnHeaderIpAddress;
		private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
		private DevComponents.DotNetBar.ButtonX buttonXStart;
		private DevComponents.DotNetBar.ButtonX buttonXConnect;
		private DevComponents.DotNetBar.ButtonX buttonXGoto;
		private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExIn;
		private DevComponents.DotNetBar.LabelX labelXIn;
		private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExAttribute;
		private DevComponents.DotNetBar.LabelX labelXAttribute;
		private System.Windows.Forms.TextBox textBoxFind;
		private DevComponents.DotNetBar.LabelX labelXFind;
		private DevComponents.DotNetBar.ButtonX buttonXRefresh;
		private DevComponents.DotNetBar.PanelEx panelExFilter;
	}
}
