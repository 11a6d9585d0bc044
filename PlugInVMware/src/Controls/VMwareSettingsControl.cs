/*
 * A WinForms user control for editing a VMwareSettings object: the browser used for the HTML
 * console, whether certificate warnings are ignored, and whether the HTML client is used. The host
 * assigns settings through Properties. The setter keeps that object as the original and pushes its
 * values into one combo box and two check boxes through SetValues. Reading Properties calls
 * ReadValues, which copies the current control state into a separate instance. ReadOnly switches
 * the input controls between editable and disabled.
 */
using System;
using CommonUIHelper.KeyValue;
using PlugInVMware.DataObjects;
using CommonUIHelper;
using DevComponents.DotNetBar;

namespace PlugInVMware.Controls
{
    /// <summary>
    /// Properties and ReadOnly below make up its IPropertiesControl part.
    /// </summary>
    public class VMwareSettingsControl : System.Windows.Forms.UserControl, CloudAdminAPI.Interfaces.IPropertiesControl
    {
        #region private vars
        /// <summary>
        /// Created on the first read of Properties and filled from the controls by ReadValues.
        /// </summary>
        VMwareSettings m_Properties;
        /// <summary>
        /// The last object handed to the setter, or a fresh default one. It is only used to fill
        /// the controls.
        /// </summary>
        VMwareSettings m_OrgProperties;
        /// <summary>
        /// Holds the last ReadOnly value. The Enabled flags of the input controls are derived from
        /// it.
        /// </summary>
        bool m_ReadOnly;
        #endregion

        #region constructor
        public VMwareSettingsControl()
        {
            // This must run first, because it creates the controls that LocalizeControls writes
            // to.
            this.InitializeComponent();
            LocalizeControls();
        }

         /// <summary>
        /// Fügt alle Übersetzungstexte der Bedienelemente ein
        /// </summary>
        private void LocalizeControls()
        {
            this.labelXConsole.Text = PlugInVMware.Properties.Resources.VMwareSettings_Console;
            this.labelBrowser.Text = PlugInVMware.Properties.Resources.VMwareSettings_Browser;
            this.checkBoxUseHTML5.Text = PlugInVMware.Properties.Resources.VMwareSettings_UseHTML5;
            this.checkBoxIgnoreCertificateWarnings.Text = PlugInVMware.Properties.Resources.VMwareSettings_IgnoreCertWarnings;

            // Clearing first means a second call replaces the two entries instead of adding
            // duplicates.
            this.comboBoxExBrowser.Items.Clear();
            // Each item's Key is the BrowserTypes value cast to int, and its Value is the
            // localized text. This matches the designer's DisplayMember "Value" and ValueMember
            // "Key". For example, the GeckoFx item has Key (int)BrowserTypes.GeckoFx.
            this.comboBoxExBrowser.Items.Add(new KeyValueIntString((int)CloudAdminCommon.DataObjects.BrowserTypes.GeckoFx, CloudAdminResources.Resources.Properties_Browser_GeckoFx));
            this.comboBoxExBrowser.Items.Add(new KeyValueIntString((int)CloudAdminCommon.DataObjects.BrowserTypes.Chromium, CloudAdminResources.Resources.Properties_Browser_Chromium));
        }
        #endregion

        #region IPropertiesControl Members
        public object Properties
        {
            set
            {
                // A null value or any other type falls back to a new VMwareSettings with its
                // defaults, so the controls are always filled.
                if (value != null && value is VMwareSettings)
                {
                    m_OrgProperties = (VMwareSettings)value;
                }
                else
                {
                    m_OrgProperties = new VMwareSettings();
                }
                SetValues(m_OrgProperties);
            }
            // The getter reflects the controls at the moment of the read, not the object last set.
            // For example, if the set had Browser Chromium and the user then picks GeckoFx, get
            // returns GeckoFx while the original still holds Chromium.
            get
            {
                ReadValues();
                return m_Properties;
            }
        }

        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                // The heading label labelXConsole stays enabled; only the input controls and their
                // label follow ReadOnly.
                this.comboBoxExBrowser.Enabled = !m_ReadOnly;
                this.labelBrowser.Enabled = !m_ReadOnly;
                this.checkBoxIgnoreCertificateWarnings.Enabled = !m_ReadOnly;
                this.checkBoxUseHTML5.Enabled = !m_ReadOnly;
            }
        }
        #endregion

        #region private functions
        private void SetValues(VMwareSettings props)
        {
            // The combo is matched on the integer value of Browser, so the items must exist first.
            // LocalizeControls runs in the constructor, before any set.
            this.comboBoxExBrowser.SetComboIndexKeyString((int)props.Browser);
            // The two check boxes map one-to-one onto IgnoreCertificates and UseHTMLClient, with
            // no conversion.
            this.checkBoxIgnoreCertificateWarnings.Checked = props.IgnoreCertificates;
            this.checkBoxUseHTML5.Checked = props.UseHTMLClient;
        }

        private void ReadValues()
        {
            // m_Properties is created once and reused, so every read of Properties returns the
            // same instance. That instance is separate from the object passed to the setter, so
            // the caller's original is never changed.
            if (m_Properties == null)
            {
                m_Properties = new VMwareSettings();
            }
            // SelectedItem must be set here: a null item makes this cast fail. The Key is cast
            // straight to BrowserTypes, which works because LocalizeControls adds the enum values
            // as the keys.
            m_Properties.Browser = (CloudAdminCommon.DataObjects.BrowserTypes)((KeyValueIntString)this.comboBoxExBrowser.SelectedItem).Key;
            m_Properties.IgnoreCertificates = this.checkBoxIgnoreCertificateWarnings.Checked;
            m_Properties.UseHTMLClient = this.checkBoxUseHTML5.Checked;
        }
        #endregion
        #region Component Designer generated code

        private System.ComponentModel.IContainer components;

        
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The component container is released only on an explicit Dispose, not on the
            // finalizer path. The base class is cleaned up in both cases.
            if (disposing)
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows.Forms-Designer generated code
        /// <summary> 
        /// Required method for Designer-support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.labelXConsole = new DevComponents.DotNetBar.LabelX();
            this.labelBrowser = new System.Windows.Forms.Label();
            this.comboBoxExBrowser = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.checkBoxIgnoreCertificateWarnings = new System.Windows.Forms.CheckBox();
            this.checkBoxUseHTML5 = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 275F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.labelXConsole, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelBrowser, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExBrowser, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxIgnoreCertificateWarnings, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUseHTML5, 1, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle()); 
            this.tableLayoutPanel1.Size = new System.Drawing.Size(657, 427);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // labelXConsole
            // 
            this.labelXConsole.BackgroundStyle.Class = "";
            this.labelXConsole.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXConsole, 3);
            this.labelXConsole.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXConsole.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXConsole.Location = new System.Drawing.Point(3, 3);
            this.labelXConsole.Name = "labelXConsole";
            this.labelXConsole.Size = new System.Drawing.Size(621, 29);
            this.labelXConsole.TabIndex = 0;
            this.labelXConsole.Text = "Console settings";
            // 
            // labelBrowser
            // 
            this.labelBrowser.AutoSize = true;
            this.labelBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBrowser.Location = new System.Drawing.Point(28, 35);
            this.labelBrowser.Name = "labelBrowser";
            this.labelBrowser.Size = new System.Drawing.Size(321, 27);
            this.labelBrowser.TabIndex = 1;
            this.labelBrowser.Text = "Browser-Control for HTMLconsole";
            this.labelBrowser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExBrowser
            // 
            this.comboBoxExBrowser.DisplayMember = "Value";
            this.comboBoxExBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExBrowser.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExBrowser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExBrowser.FormattingEnabled = true;
            this.comboBoxExBrowser.ItemHeight = 14;
            this.comboBoxExBrowser.Location = new System.Drawing.Point(355, 38);
            this.comboBoxExBrowser.Name = "comboBoxExBrowser";
            this.comboBoxExBrowser.Size = new System.Drawing.Size(269, 20);
            this.comboBoxExBrowser.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExBrowser.TabIndex = 2;
            this.comboBoxExBrowser.ValueMember = "Key";

            // 
            // checkBoxIgnoreCertificateWarnings
            // 
            this.checkBoxIgnoreCertificateWarnings.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxIgnoreCertificateWarnings, 2);
            this.checkBoxIgnoreCertificateWarnings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxIgnoreCertificateWarnings.Location = new System.Drawing.Point(28, 65);
            this.checkBoxIgnoreCertificateWarnings.Name = "checkBoxIgnoreCertificateWarnings";
            this.checkBoxIgnoreCertificateWarnings.Size = new System.Drawing.Size(596, 21);
            this.checkBoxIgnoreCertificateWarnings.TabIndex = 3;
            this.checkBoxIgnoreCertificateWarnings.Text = "Ignore certificate warnings";
            this.checkBoxIgnoreCertificateWarnings.UseVisualStyleBackColor = true;
            // 
            // checkBoxUseHTML5
            // 
            this.checkBoxUseHTML5.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUseHTML5, 2);
            this.checkBoxUseHTML5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUseHTML5.Location = new System.Drawing.Point(28, 92);
            this.checkBoxUseHTML5.Name = "checkBoxUseHTML5";
            this.checkBoxUseHTML5.Size = new System.Drawing.Size(596, 21);
            this.checkBoxUseHTML5.TabIndex = 4;
            this.checkBoxUseHTML5.Text = "Use HTML5 console client (insteaf of vSphere client)";
            this.checkBoxUseHTML5.UseVisualStyleBackColor = true;
            // 
            // VMwareSettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "VMwareSettingsControl";
            this.Size = new System.Drawing.Size(657, 427);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
        /// <summary>
        /// The layout has four columns: a 25 px indent, a stretching label column, a 275 px column
        /// for the combo, and a 30 px margin. Its rows are 35, 27, 27 and 27 px high, followed by a
        /// filler row. The heading spans three columns and the check boxes span two.
        /// </summary>
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private LabelX labelXConsole;
        private System.Windows.Forms.Label labelBrowser;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExBrowser;
        private System.Windows.Forms.CheckBox checkBoxIgnoreCertificateWarnings;
        private System.Windows.Forms.CheckBox checkBoxUseHTML5;

        #endregion
    }
}
