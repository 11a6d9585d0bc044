/*
 * Shows and edits one KeePass path setting for a host that works through IPropertiesControl. The
 * host assigns Properties with a KeePassSettings object, and the control copies that object's path
 * into the text box. Reading Properties copies the text box back into a separate object, so the
 * assigned object is not written to here. ReadOnly disables the path editor, and the constructor
 * replaces the design-time label text with resource strings.
 */
namespace PlugInKeePass.Settings
{
    #region Using Directives

    using System.Windows.Forms;
    using CloudAdminAPI.Interfaces;
    using global::PlugInKeePass.DataObjects;

    #endregion

    /// <summary>
    /// Control to set KeePass preferences that are accessed from all users in all schema.
    /// </summary>
    public class KeePassSettingsControl : UserControl, IPropertiesControl
    {
        /// <summary>
        /// Object returned by the Properties getter. It is created on the first read and reused
        /// after that, so every read returns the same instance, refreshed from the text box.
        /// </summary>
        private KeePassSettings m_Properties = null;
        /// <summary>
        /// Last object assigned through Properties, or the default created in its place. Its values
        /// are only copied into the controls and are never read back into it.
        /// </summary>
        private KeePassSettings m_OrgProperties = null;
        /// <summary>
        /// Stored by the ReadOnly setter, which uses the new value directly to set the Enabled
        /// flags.
        /// </summary>
        private bool m_ReadOnly = false;

        private System.ComponentModel.IContainer components = null;
        private TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXUseOfKeePass;
        private Label labelKeePassPath;
        private TextBox textBoxPath;
        
        //**************************************************************************
        /// <summary>
        /// Constructor.
        /// </summary>
        //**************************************************************************
        public KeePassSettingsControl()
        {
            this.InitializeComponent();
            // Must run after InitializeComponent, because the labels only exist once that method
            // has run. Their resource text then overwrites the literal text set there.
            this.LocalizeControls();
        }

        //**************************************************************************
        /// <summary>
        /// Localize controls on the control.
        /// </summary>
        //**************************************************************************
        private void LocalizeControls()
        {
            labelXUseOfKeePass.Text = global::PlugInKeePass.Properties.Resources.KeePassSettings_UseOf;
            labelKeePassPath.Text = global::PlugInKeePass.Properties.Resources.KeePassSettings_Path;
        }

        //**************************************************************************
        /// <summary>
        /// Properties object for the control.
        /// </summary>
        //**************************************************************************
        public object Properties
        {
            get
            {
                // Syncs the current text into m_Properties first, so the caller gets what is typed
                // now, not what was assigned.
                this.ReadValues();
                return m_Properties;
            }
            set
            {
                // A null value or a value of any other type falls back to fresh default settings,
                // so SetValues never receives null.
                if (value != null && value is KeePassSettings)
                {
                    m_OrgProperties = (KeePassSettings)value;
                }
                else
                {
                    m_OrgProperties = new KeePassSettings();
                }

                this.SetValues(m_OrgProperties);
            }
        }

        //**************************************************************************
        /// <summary>
        /// Control as readonly
        /// </summary>
        //**************************************************************************
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                // Only the path box and its label are disabled. The heading label keeps its
                // enabled state.
                textBoxPath.Enabled = !m_ReadOnly;
                labelKeePassPath.Enabled = !m_ReadOnly;
            }
        }

        //**************************************************************************
        /// <summary>
        /// Set properties on the control.
        /// </summary>
        /// <param name="props">KeePass settings.</param>
        //**************************************************************************
        private void SetValues(KeePassSettings props)
        {
            textBoxPath.Text = props.KeePassFilePath;
        }

        //**************************************************************************
        /// <summary>
        /// Read properties from the control.
        /// </summary>
        //**************************************************************************
        private void ReadValues()
        {
            // Lazy creation keeps one instance across reads, so a caller holding an earlier result
            // sees later edits after the next read.
            if (m_Properties == null)
            {
                m_Properties = new KeePassSettings();
            }

            // Copies the text exactly as typed. It is not trimmed or checked as a path.
            m_Properties.KeePassFilePath = textBoxPath.Text;
        }

        //**************************************************************************
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed.</param>
        //**************************************************************************
        protected override void Dispose(bool disposing)
        {
            // Disposes the components container only on an explicit Dispose call, and only if it
            // was created.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        //**************************************************************************
        /// <summary>
        /// Create and lay out the child controls.
        /// </summary>
        //**************************************************************************
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.labelXUseOfKeePass = new DevComponents.DotNetBar.LabelX();
            this.labelKeePassPath = new Label();
            this.textBoxPath = new TextBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 275F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.labelXUseOfKeePass, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelKeePassPath, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.textBoxPath, 2, 1);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 3;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(667, 382);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // labelXUseOfKeePass
            // 
            this.labelXUseOfKeePass.BackgroundStyle.Class = "";
            this.labelXUseOfKeePass.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXUseOfKeePass, 3);
            this.labelXUseOfKeePass.Dock = DockStyle.Fill;
            this.labelXUseOfKeePass.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXUseOfKeePass.Location = new System.Drawing.Point(3, 3);
            this.labelXUseOfKeePass.Name = "labelXUseOfKeePass";
            this.labelXUseOfKeePass.Size = new System.Drawing.Size(631, 29);
            this.labelXUseOfKeePass.TabIndex = 0;
            this.labelXUseOfKeePass.Text = "Use of KeePass";
            // 
            // labelKeePassPath
            // 
            this.labelKeePassPath.AutoSize = true;
            this.labelKeePassPath.Dock = DockStyle.Fill;
            this.labelKeePassPath.Location = new System.Drawing.Point(28, 35);
            this.labelKeePassPath.Name = "labelKeePassPath";
            this.labelKeePassPath.Size = new System.Drawing.Size(331, 27);
            this.labelKeePassPath.TabIndex = 1;
            this.labelKeePassPath.Text = "Path to KeePass.exe";
            this.labelKeePassPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBoxPath
            // 
            this.textBoxPath.Dock = DockStyle.Fill;
            this.textBoxPath.Location = new System.Drawing.Point(365, 38);
            this.textBoxPath.Name = "textBoxPath";
            this.textBoxPath.Size = new System.Drawing.Size(269, 20);
            this.textBoxPath.TabIndex = 2;
            // 
            // KeePassSettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "KeePassSettingsControl";
            this.Size = new System.Drawing.Size(667, 382);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
