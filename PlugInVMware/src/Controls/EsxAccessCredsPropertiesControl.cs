/*
 * A settings control that edits an EsxAccessProperties object through a "use sync credentials"
 * checkbox and a credentials tree whose nodes carry Guid tags. A host assigns Properties, which
 * fills the tree, selects the stored CredId and sets which controls are enabled. Reading
 * Properties, or any child control losing focus, copies the checkbox state and the selected Guid
 * into m_Properties. The checkbox handler and the ReadOnly setter share m_ReadOnly, so read-only
 * mode always wins over the checkbox.
 */
namespace PlugInVMware.Controls
{
    using System;
    using System.ComponentModel;
    using System.Linq;

    using CloudAdminCommon.Helper;

    /// <summary>
    /// The settings controls to configure the specific <see cref="EsxAccessProperties"/>
    /// </summary>
    public class EsxAccessCredsPropertiesControl : System.Windows.Forms.UserControl, CloudAdminAPI.Interfaces.IPropertiesControl
    {
        #region private Members
        /// <summary>
        /// Starts false, so the control is editable until ReadOnly is set.
        /// </summary>
        private bool m_ReadOnly;
        /// <summary>
        /// Created on the first GetProperties call and reused afterwards, so every read of
        /// Properties returns this same instance, and callers holding it see later focus-lost
        /// updates.
        /// </summary>
        private PlugInVMware.DataObjects.EsxAccessProperties m_Properties;
        private PlugInVMware.DataObjects.EsxAccessProperties m_OrgProperties;
        /// <summary>
        /// InitializeComponent never assigns this, so it stays null unless other code adds
        /// components.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label labelCredentials;
        private DevComponents.DotNetBar.LabelX labelX1;
        private DevComponents.DotNetBar.Controls.ComboTree comboTreeCredentials;
        private System.Windows.Forms.CheckBox checkBoxUseSyncCredentials;
        #endregion

        #region constructor
        /// <summary>
        /// Loads the defaults for display only. The caller must set Properties before reading them,
        /// because GetProperties needs a selected node in the credentials tree.
        /// </summary>
        public EsxAccessCredsPropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
            // Must run after InitializeComponent so the designer controls exist. Controls added
            // later get no LostFocus handler.
            RegisterFocusLostHandlers(this.Controls);
        }

        /// <summary>
        /// Walks the whole control tree recursively, so nested controls also write back when they
        /// lose focus, not just the direct children.
        /// </summary>
        private void RegisterFocusLostHandlers(System.Windows.Forms.Control.ControlCollection controls)
        {
            foreach (System.Windows.Forms.Control control in controls)
            {
                // Subscribes at every depth, so the checkbox and tree inside tableLayoutPanel1 are
                // covered, not only the panel itself.
                RegisterFocusLostHandlers(control.Controls);
                control.LostFocus += new EventHandler(ValueChanged);
            }
        }

        /// <summary>
        /// Runs on every LostFocus, so m_Properties always follows the current UI state even if the
        /// Properties getter is never called.
        /// </summary>
        private void ValueChanged(object sender, EventArgs e)
        {
            GetProperties();
        }
        #endregion

        #region private Methods
        private void LocalizeControls()
        {
            this.labelX1.Text = global::PlugInVMware.Properties.Resources.Properties_Caption_AssignCreds;
            this.labelCredentials.Text = global::PlugInVMware.Properties.Resources.Properties_Credentials;
            this.checkBoxUseSyncCredentials.Text = global::PlugInVMware.Properties.Resources.Properties_UseSyncCreds;
        }

        private PlugInVMware.DataObjects.EsxAccessProperties GetProperties()
        {
            if (this.m_Properties == null)
            {
                this.m_Properties = new PlugInVMware.DataObjects.EsxAccessProperties();
            }

            // Copied even while the tree is disabled. CredId is still taken from the tree when
            // sync credentials are on, so the explicit choice is kept for when the checkbox is
            // cleared.
            this.m_Properties.UseSyncCreds = this.checkBoxUseSyncCredentials.Checked;
            // Keeps the previous CredId when no node is selected, or when the node's Tag is not a Guid.
            // This happens if LostFocus fires before SetProperties has filled and selected the tree.
            if (this.comboTreeCredentials.SelectedNode?.Tag is Guid credId)
            {
                this.m_Properties.CredId = credId;
            }

            return this.m_Properties;
        }

        /// <summary>
        /// The tree must be filled before SetItem can select the stored CredId. The manual
        /// CheckedChanged call is still needed when Checked does not change, because setting the
        /// same value raises no event.
        /// </summary>
        private void SetProperties(PlugInVMware.DataObjects.EsxAccessProperties props)
        {
            ComboTreeHelper.FillWithCredentials(this.comboTreeCredentials);
            ComboTreeHelper.SetItem(this.comboTreeCredentials, props.CredId);
            this.checkBoxUseSyncCredentials.Checked = props.UseSyncCreds;
            this.checkBoxUseSyncCredentials_CheckedChanged(null, null);
        }
        #endregion

        #region IPropertiesControl

        public object Properties
        {
            get
            {
                // Called for its side effect. The returned object is the same one held in
                // m_Properties.
                this.GetProperties();

                return this.m_Properties;
            }
            set
            {
                // A null value or one of another type is not rejected; a fresh default object is
                // loaded instead.
                if (value != null && value is PlugInVMware.DataObjects.EsxAccessProperties)
                {
                    // Stores the caller's object itself. GetProperties writes into m_Properties, a
                    // separate instance, so m_OrgProperties keeps the values as they were loaded.
                    this.m_OrgProperties = (PlugInVMware.DataObjects.EsxAccessProperties)value;
                }
                else
                {
                    this.m_OrgProperties = new PlugInVMware.DataObjects.EsxAccessProperties();
                }

                // Refills and reselects the tree on every assignment, which replaces any selection
                // the user had not yet read back.
                this.SetProperties(this.m_OrgProperties);
            }
        }

        /// <summary>
        /// Enabling the combo here can be overruled right away: the CheckedChanged call disables it
        /// again while sync credentials are in use.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_ReadOnly = value;
                this.comboTreeCredentials.Enabled = !m_ReadOnly;
                // Null sender and args are fine because the handler reads only the checkbox and
                // m_ReadOnly.
                this.checkBoxUseSyncCredentials_CheckedChanged(null, null);
            }
        }

        #endregion

        /// <summary>
        /// The explicit credential choice only matters when sync credentials are off. Both the
        /// label and the tree stay disabled in read-only mode whatever the checkbox says.
        /// </summary>
        private void checkBoxUseSyncCredentials_CheckedChanged(object sender, EventArgs e)
        {
            bool useSyncCreds = this.checkBoxUseSyncCredentials.Checked;
            // Checked and editable gives disabled; unchecked and editable gives enabled; read-only
            // gives disabled either way.
            this.labelCredentials.Enabled = !useSyncCreds && !this.m_ReadOnly;
            this.comboTreeCredentials.Enabled = !useSyncCreds && !this.m_ReadOnly;
        }

        #region Component Designer generated code
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out a grid of four columns (25 px indent, 140 px label, fill, 30 px margin): the
        /// heading spans three columns in row 0, the checkbox spans two in row 1, and the label and
        /// tree share row 2.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.labelCredentials = new System.Windows.Forms.Label();
            this.labelX1 = new DevComponents.DotNetBar.LabelX();
            this.comboTreeCredentials = new DevComponents.DotNetBar.Controls.ComboTree();
            this.checkBoxUseSyncCredentials = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30F));
            this.tableLayoutPanel1.Controls.Add(this.labelCredentials, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelX1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.comboTreeCredentials, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxUseSyncCredentials, 1, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 9;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(835, 450);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // labelCredentials
            // 
            this.labelCredentials.AutoSize = true;
            this.labelCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelCredentials.Location = new System.Drawing.Point(28, 62);
            this.labelCredentials.Name = "labelCredentials";
            this.labelCredentials.Size = new System.Drawing.Size(134, 27);
            this.labelCredentials.TabIndex = 4;
            this.labelCredentials.Text = "Credentials";
            this.labelCredentials.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelX1
            // 
            this.labelX1.BackgroundStyle.Class = "";
            this.labelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelX1, 3);
            this.labelX1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelX1.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelX1.Location = new System.Drawing.Point(3, 3);
            this.labelX1.Name = "labelX1";
            this.labelX1.Size = new System.Drawing.Size(799, 29);
            this.labelX1.TabIndex = 1;
            this.labelX1.Text = "General";
            // 
            // comboTreeCredentials
            // 
            this.comboTreeCredentials.BackColor = System.Drawing.SystemColors.Window;
            this.comboTreeCredentials.BackgroundStyle.Class = "TextBoxBorder";
            this.comboTreeCredentials.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.comboTreeCredentials.ButtonDropDown.Visible = true;
            this.comboTreeCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboTreeCredentials.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.comboTreeCredentials.Location = new System.Drawing.Point(168, 65);
            this.comboTreeCredentials.Name = "comboTreeCredentials";
            this.comboTreeCredentials.Size = new System.Drawing.Size(634, 21);
            this.comboTreeCredentials.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboTreeCredentials.TabIndex = 6;
            // 
            // checkBoxUseSyncCredentials
            // 
            this.checkBoxUseSyncCredentials.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxUseSyncCredentials, 2);
            this.checkBoxUseSyncCredentials.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxUseSyncCredentials.Location = new System.Drawing.Point(28, 38);
            this.checkBoxUseSyncCredentials.Name = "checkBoxUseSyncCredentials";
            this.checkBoxUseSyncCredentials.Size = new System.Drawing.Size(774, 21);
            this.checkBoxUseSyncCredentials.TabIndex = 7;
            this.checkBoxUseSyncCredentials.Text = "Use credentials from sync configuration";
            this.checkBoxUseSyncCredentials.UseVisualStyleBackColor = true;
            this.checkBoxUseSyncCredentials.CheckedChanged += new System.EventHandler(this.checkBoxUseSyncCredentials_CheckedChanged);
            // 
            // EsxAccessCredsPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "EsxAccessCredsPropertiesControl";
            this.Size = new System.Drawing.Size(835, 450);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
