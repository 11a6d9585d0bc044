namespace PlugInRDP.Controls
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
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.labelLoadBalancerInfo = new System.Windows.Forms.Label();
            this.checkBoxX11 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxRestrictedAdmin = new System.Windows.Forms.CheckBox();
            this.checkBoxX10 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxUsePluginDlls = new System.Windows.Forms.CheckBox();
            this.checkBoxX9 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX8 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX7 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.checkBoxUseMultimon = new System.Windows.Forms.CheckBox();
            this.labelXGeneral = new DevComponents.DotNetBar.LabelX();
            this.labelPort = new System.Windows.Forms.Label();
            this.txtPort = new System.Windows.Forms.MaskedTextBox();
            this.checkBoxConsole = new System.Windows.Forms.CheckBox();
            this.checkBoxReconnect = new System.Windows.Forms.CheckBox();
            this.labelAuthenticationVerification = new System.Windows.Forms.Label();
            this.labelXAuthentication = new DevComponents.DotNetBar.LabelX();
            this.checkBoxCompression = new System.Windows.Forms.CheckBox();
            this.comboBoxExAuthentication = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.checkBoxDisableCredSSP = new System.Windows.Forms.CheckBox();
            this.labelClientProtocolSpec = new System.Windows.Forms.Label();
            this.comboBoxExClientProtocolSpec = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.textBoxLoadBalancerInfo = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 145F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.labelLoadBalancerInfo, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX11, 0, 8);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxRestrictedAdmin, 1, 13);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX10, 0, 13);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUsePluginDlls, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX9, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX8, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX6, 0, 12);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX5, 0, 11);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX7, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX4, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX3, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX2, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxX1, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUseMultimon, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.labelXGeneral, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelPort, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.txtPort, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxConsole, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxReconnect, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.labelAuthenticationVerification, 1, 10);
            this.tableLayoutPanel1.Controls.Add(this.labelXAuthentication, 0, 9);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxCompression, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExAuthentication, 1, 11);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxDisableCredSSP, 1, 12);
            this.tableLayoutPanel1.Controls.Add(this.labelClientProtocolSpec, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExClientProtocolSpec, 3, 7);
            this.tableLayoutPanel1.Controls.Add(this.textBoxLoadBalancerInfo, 3, 8);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 15;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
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
            this.tableLayoutPanel1.Size = new System.Drawing.Size(657, 445);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // labelLoadBalancerInfo
            // 
            this.labelLoadBalancerInfo.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelLoadBalancerInfo, 2);
            this.labelLoadBalancerInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelLoadBalancerInfo.Location = new System.Drawing.Point(28, 224);
            this.labelLoadBalancerInfo.Name = "labelLoadBalancerInfo";
            this.labelLoadBalancerInfo.Size = new System.Drawing.Size(259, 27);
            this.labelLoadBalancerInfo.TabIndex = 18;
            this.labelLoadBalancerInfo.Text = "Load Balancer Info";
            this.labelLoadBalancerInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxX11
            // 
            this.checkBoxX11.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX11.BackgroundStyle.Class = "";
            this.checkBoxX11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX11.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX11.Location = new System.Drawing.Point(3, 227);
            this.checkBoxX11.Name = "checkBoxX11";
            this.checkBoxX11.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX11.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX11.TabIndex = 17;
            this.checkBoxX11.Tag = "MultiEdit:RdpLoadBalancerInfo";
            this.checkBoxX11.Visible = false;
            // 
            // checkBoxRestrictedAdmin
            // 
            this.checkBoxRestrictedAdmin.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxRestrictedAdmin, 3);
            this.checkBoxRestrictedAdmin.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxRestrictedAdmin.Location = new System.Drawing.Point(28, 370);
            this.checkBoxRestrictedAdmin.Name = "checkBoxRestrictedAdmin";
            this.checkBoxRestrictedAdmin.Size = new System.Drawing.Size(596, 21);
            this.checkBoxRestrictedAdmin.TabIndex = 27;
            this.checkBoxRestrictedAdmin.Text = "RestrictedAdmin mode";
            this.checkBoxRestrictedAdmin.UseVisualStyleBackColor = true;
            // 
            // checkBoxX10
            // 
            this.checkBoxX10.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX10.BackgroundStyle.Class = "";
            this.checkBoxX10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX10.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX10.Location = new System.Drawing.Point(3, 370);
            this.checkBoxX10.Name = "checkBoxX10";
            this.checkBoxX10.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX10.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX10.TabIndex = 26;
            this.checkBoxX10.Tag = "MultiEdit:RdpRestrictedAdmin";
            this.checkBoxX10.Visible = false;
            // 
            // checkBoxUsePluginDlls
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUsePluginDlls, 3);
            this.checkBoxUsePluginDlls.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUsePluginDlls.Location = new System.Drawing.Point(28, 173);
            this.checkBoxUsePluginDlls.Name = "checkBoxUsePluginDlls";
            this.checkBoxUsePluginDlls.Size = new System.Drawing.Size(596, 21);
            this.checkBoxUsePluginDlls.TabIndex = 13;
            this.checkBoxUsePluginDlls.Text = "Use PluginDlls";
            this.checkBoxUsePluginDlls.UseVisualStyleBackColor = true;
            // 
            // checkBoxX9
            // 
            this.checkBoxX9.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX9.BackgroundStyle.Class = "";
            this.checkBoxX9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX9.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX9.Location = new System.Drawing.Point(3, 173);
            this.checkBoxX9.Name = "checkBoxX9";
            this.checkBoxX9.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX9.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX9.TabIndex = 12;
            this.checkBoxX9.Tag = "MultiEdit:RdpPluginDlls";
            this.checkBoxX9.Visible = false;
            // 
            // checkBoxX8
            // 
            this.checkBoxX8.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX8.BackgroundStyle.Class = "";
            this.checkBoxX8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX8.Location = new System.Drawing.Point(3, 200);
            this.checkBoxX8.Name = "checkBoxX8";
            this.checkBoxX8.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX8.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX8.TabIndex = 14;
            this.checkBoxX8.Tag = "MultiEdit:RdpClientProtocolSpec";
            this.checkBoxX8.Visible = false;
            // 
            // checkBoxX6
            // 
            this.checkBoxX6.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX6.BackgroundStyle.Class = "";
            this.checkBoxX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX6.Location = new System.Drawing.Point(3, 343);
            this.checkBoxX6.Name = "checkBoxX6";
            this.checkBoxX6.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX6.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX6.TabIndex = 24;
            this.checkBoxX6.Tag = "MultiEdit:RdpDisableCredSSP";
            this.checkBoxX6.Visible = false;
            // 
            // checkBoxX5
            // 
            this.checkBoxX5.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX5.BackgroundStyle.Class = "";
            this.checkBoxX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX5.Location = new System.Drawing.Point(3, 316);
            this.checkBoxX5.Name = "checkBoxX5";
            this.checkBoxX5.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX5.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX5.TabIndex = 22;
            this.checkBoxX5.Tag = "MultiEdit:RdpAuthentication";
            this.checkBoxX5.Visible = false;
            // 
            // checkBoxX7
            // 
            this.checkBoxX7.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX7.BackgroundStyle.Class = "";
            this.checkBoxX7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX7.Location = new System.Drawing.Point(3, 119);
            this.checkBoxX7.Name = "checkBoxX7";
            this.checkBoxX7.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX7.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX7.TabIndex = 8;
            this.checkBoxX7.Tag = "MultiEdit:RdpCompression";
            this.checkBoxX7.Visible = false;
            // 
            // checkBoxX4
            // 
            this.checkBoxX4.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX4.BackgroundStyle.Class = "";
            this.checkBoxX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX4.Location = new System.Drawing.Point(3, 146);
            this.checkBoxX4.Name = "checkBoxX4";
            this.checkBoxX4.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX4.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX4.TabIndex = 10;
            this.checkBoxX4.Tag = "MultiEdit:RdpMultiMonitor";
            this.checkBoxX4.Visible = false;
            // 
            // checkBoxX3
            // 
            this.checkBoxX3.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX3.BackgroundStyle.Class = "";
            this.checkBoxX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX3.Location = new System.Drawing.Point(3, 38);
            this.checkBoxX3.Name = "checkBoxX3";
            this.checkBoxX3.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX3.TabIndex = 1;
            this.checkBoxX3.Tag = "MultiEdit:RdpPort";
            this.checkBoxX3.Visible = false;
            // 
            // checkBoxX2
            // 
            this.checkBoxX2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(128)))));
            this.checkBoxX2.BackgroundStyle.Class = "";
            this.checkBoxX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.checkBoxX2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxX2.Location = new System.Drawing.Point(3, 92);
            this.checkBoxX2.Name = "checkBoxX2";
            this.checkBoxX2.Size = new System.Drawing.Size(19, 21);
            this.checkBoxX2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.checkBoxX2.TabIndex = 6;
            this.checkBoxX2.Tag = "MultiEdit:RdpReconnect";
            this.checkBoxX2.Visible = false;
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
            this.checkBoxX1.TabIndex = 4;
            this.checkBoxX1.Tag = "MultiEdit:RdpConnectConsole";
            this.checkBoxX1.Visible = false;
            // 
            // checkBoxUseMultimon
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUseMultimon, 3);
            this.checkBoxUseMultimon.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUseMultimon.Location = new System.Drawing.Point(28, 146);
            this.checkBoxUseMultimon.Name = "checkBoxUseMultimon";
            this.checkBoxUseMultimon.Size = new System.Drawing.Size(596, 21);
            this.checkBoxUseMultimon.TabIndex = 11;
            this.checkBoxUseMultimon.Text = "Use MultiMonitor";
            this.checkBoxUseMultimon.UseVisualStyleBackColor = true;
            // 
            // labelXGeneral
            // 
            this.labelXGeneral.BackgroundStyle.Class = "";
            this.labelXGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXGeneral, 4);
            this.labelXGeneral.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXGeneral.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXGeneral.Location = new System.Drawing.Point(3, 3);
            this.labelXGeneral.Name = "labelXGeneral";
            this.labelXGeneral.Size = new System.Drawing.Size(621, 29);
            this.labelXGeneral.TabIndex = 0;
            this.labelXGeneral.Text = "General";
            // 
            // labelPort
            // 
            this.labelPort.AutoSize = true;
            this.labelPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelPort.Location = new System.Drawing.Point(28, 35);
            this.labelPort.Name = "labelPort";
            this.labelPort.Size = new System.Drawing.Size(139, 27);
            this.labelPort.TabIndex = 2;
            this.labelPort.Text = "RDP Port:";
            this.labelPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPort
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.txtPort, 2);
            this.txtPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtPort.HidePromptOnLeave = true;
            this.txtPort.Location = new System.Drawing.Point(173, 38);
            this.txtPort.Mask = "09999";
            this.txtPort.Name = "txtPort";
            this.txtPort.ResetOnPrompt = false;
            this.txtPort.ResetOnSpace = false;
            this.txtPort.Size = new System.Drawing.Size(451, 20);
            this.txtPort.TabIndex = 3;
            this.txtPort.Text = "3389";
            // 
            // checkBoxConsole
            // 
            this.checkBoxConsole.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxConsole, 3);
            this.checkBoxConsole.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxConsole.Location = new System.Drawing.Point(28, 65);
            this.checkBoxConsole.Name = "checkBoxConsole";
            this.checkBoxConsole.Size = new System.Drawing.Size(596, 21);
            this.checkBoxConsole.TabIndex = 5;
            this.checkBoxConsole.Text = "Connect to console";
            // 
            // checkBoxReconnect
            // 
            this.checkBoxReconnect.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxReconnect, 3);
            this.checkBoxReconnect.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxReconnect.Location = new System.Drawing.Point(28, 92);
            this.checkBoxReconnect.Name = "checkBoxReconnect";
            this.checkBoxReconnect.Size = new System.Drawing.Size(596, 21);
            this.checkBoxReconnect.TabIndex = 7;
            this.checkBoxReconnect.Text = "Reconnect if the connection is dropped";
            // 
            // labelAuthenticationVerification
            // 
            this.labelAuthenticationVerification.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelAuthenticationVerification, 3);
            this.labelAuthenticationVerification.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelAuthenticationVerification.Location = new System.Drawing.Point(28, 286);
            this.labelAuthenticationVerification.Name = "labelAuthenticationVerification";
            this.labelAuthenticationVerification.Size = new System.Drawing.Size(596, 27);
            this.labelAuthenticationVerification.TabIndex = 21;
            this.labelAuthenticationVerification.Text = "Authentication:";
            this.labelAuthenticationVerification.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelXAuthentication
            // 
            this.labelXAuthentication.BackgroundStyle.Class = "";
            this.labelXAuthentication.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXAuthentication, 4);
            this.labelXAuthentication.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXAuthentication.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXAuthentication.Location = new System.Drawing.Point(3, 254);
            this.labelXAuthentication.Name = "labelXAuthentication";
            this.labelXAuthentication.Size = new System.Drawing.Size(621, 29);
            this.labelXAuthentication.TabIndex = 20;
            this.labelXAuthentication.Text = "Server Authentication";
            // 
            // checkBoxCompression
            // 
            this.checkBoxCompression.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxCompression, 3);
            this.checkBoxCompression.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxCompression.Location = new System.Drawing.Point(28, 119);
            this.checkBoxCompression.Name = "checkBoxCompression";
            this.checkBoxCompression.Size = new System.Drawing.Size(596, 21);
            this.checkBoxCompression.TabIndex = 9;
            this.checkBoxCompression.Text = "Compression";
            this.checkBoxCompression.UseVisualStyleBackColor = true;
            // 
            // comboBoxExAuthentication
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.comboBoxExAuthentication, 3);
            this.comboBoxExAuthentication.DisplayMember = "Value";
            this.comboBoxExAuthentication.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExAuthentication.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExAuthentication.FormattingEnabled = true;
            this.comboBoxExAuthentication.ItemHeight = 14;
            this.comboBoxExAuthentication.Location = new System.Drawing.Point(28, 316);
            this.comboBoxExAuthentication.Name = "comboBoxExAuthentication";
            this.comboBoxExAuthentication.Size = new System.Drawing.Size(596, 20);
            this.comboBoxExAuthentication.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExAuthentication.TabIndex = 23;
            this.comboBoxExAuthentication.ValueMember = "Key";
            // 
            // checkBoxDisableCredSSP
            // 
            this.checkBoxDisableCredSSP.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxDisableCredSSP, 3);
            this.checkBoxDisableCredSSP.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxDisableCredSSP.Location = new System.Drawing.Point(28, 343);
            this.checkBoxDisableCredSSP.Name = "checkBoxDisableCredSSP";
            this.checkBoxDisableCredSSP.Size = new System.Drawing.Size(596, 21);
            this.checkBoxDisableCredSSP.TabIndex = 25;
            this.checkBoxDisableCredSSP.Text = "Disable Cred SSP";
            this.checkBoxDisableCredSSP.UseVisualStyleBackColor = true;
            // 
            // labelClientProtocolSpec
            // 
            this.labelClientProtocolSpec.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.labelClientProtocolSpec, 2);
            this.labelClientProtocolSpec.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelClientProtocolSpec.Location = new System.Drawing.Point(28, 197);
            this.labelClientProtocolSpec.Name = "labelClientProtocolSpec";
            this.labelClientProtocolSpec.Size = new System.Drawing.Size(259, 27);
            this.labelClientProtocolSpec.TabIndex = 15;
            this.labelClientProtocolSpec.Text = "Client Cache Mode";
            this.labelClientProtocolSpec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExClientProtocolSpec
            // 
            this.comboBoxExClientProtocolSpec.DisplayMember = "Value";
            this.comboBoxExClientProtocolSpec.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExClientProtocolSpec.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExClientProtocolSpec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExClientProtocolSpec.FormattingEnabled = true;
            this.comboBoxExClientProtocolSpec.ItemHeight = 14;
            this.comboBoxExClientProtocolSpec.Location = new System.Drawing.Point(293, 200);
            this.comboBoxExClientProtocolSpec.Name = "comboBoxExClientProtocolSpec";
            this.comboBoxExClientProtocolSpec.Size = new System.Drawing.Size(331, 20);
            this.comboBoxExClientProtocolSpec.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExClientProtocolSpec.TabIndex = 16;
            this.comboBoxExClientProtocolSpec.ValueMember = "Key";
            // 
            // textBoxLoadBalancerInfo
            // 
            this.textBoxLoadBalancerInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxLoadBalancerInfo.Location = new System.Drawing.Point(293, 227);
            this.textBoxLoadBalancerInfo.Name = "textBoxLoadBalancerInfo";
            this.textBoxLoadBalancerInfo.Size = new System.Drawing.Size(331, 20);
            this.textBoxLoadBalancerInfo.TabIndex = 19;
            // 
            // ConnectionPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ConnectionPropertiesControl";
            this.Size = new System.Drawing.Size(657, 445);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.CheckBox checkBoxUseMultimon;
		private DevComponents.DotNetBar.LabelX labelXGeneral;
		private System.Windows.Forms.Label labelPort;
		private System.Windows.Forms.MaskedTextBox txtPort;
		private System.Windows.Forms.CheckBox checkBoxConsole;
		private System.Windows.Forms.CheckBox checkBoxReconnect;
        private System.Windows.Forms.Label labelAuthenticationVerification;
		private DevComponents.DotNetBar.LabelX labelXAuthentication;
        private System.Windows.Forms.CheckBox checkBoxCompression;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExAuthentication;
        private System.Windows.Forms.CheckBox checkBoxDisableCredSSP;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX6;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX5;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX7;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX4;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX3;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX2;
		private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX8;
		private System.Windows.Forms.Label labelClientProtocolSpec;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExClientProtocolSpec;
        private System.Windows.Forms.CheckBox checkBoxUsePluginDlls;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX9;
        private System.Windows.Forms.CheckBox checkBoxRestrictedAdmin;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX10;
        private System.Windows.Forms.Label labelLoadBalancerInfo;
        private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX11;
        private System.Windows.Forms.TextBox textBoxLoadBalancerInfo;
	}
}
