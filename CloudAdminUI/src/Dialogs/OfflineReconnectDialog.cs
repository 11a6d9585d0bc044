/*
 * Shows a dialog while the application is offline, where the user can retry the connection now or
 * set up automatic retries at a chosen interval in minutes. The constructor builds the controls
 * and fills the interval list with five minute choices, defaulting to 15. It then applies the
 * saved settings from the internal settings. "Try now" calls the data accessor; if that succeeds,
 * it leaves offline mode and closes with OK. "Close" writes the checkbox and interval back to the
 * settings and returns Yes or Cancel.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.DataObjects;
using CloudAdminResources;
using CloudAdminUI.Properties;
using CommonUIHelper.KeyValue;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Dialog for reconnect configuration in case of connection loss to cloud admin service.
    /// </summary>
    public class OfflineReconnectDialog : Office2007Form
    {
        #region Variables

        private IContainer components;

        private CheckBox checkBoxAutomaticRetry;
        private ComboBoxEx comboBoxExInterval;
        private Label labelManuallyRetry;
        private ButtonX buttonXTryNow;
        private LabelX labelXHowReconnecting;
        private ButtonX buttonXClose;

        #endregion


        #region Init

        /// <summary>
        /// Initializes a new instance of the <see cref="OfflineReconnectDialog"/> class.
        /// </summary>
        public OfflineReconnectDialog()
        {
            InitializeComponent();
            // Must run before LoadValues, because LoadValues picks the saved interval by list
            // position and the items only exist after this call.
            LocalizeControls();
            LoadValues();
        }

        /// <summary>
        /// loads the values.
        /// </summary>
        private void LoadValues()
        {
            InternalSettings setting = CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings;
            checkBoxAutomaticRetry.Checked = setting.ReconnectAutomaticEnabled;
            // Maps the stored minutes to the position of the matching item added in
            // LocalizeControls, so the two lists must keep the same order. For example, 30 selects
            // index 3. A stored value outside 1, 5, 15, 30 or 60 matches no case and leaves the
            // default index 2 (15 minutes).
            switch (setting.ReconnectAutomaticTime)
            {
                case 1:
                    comboBoxExInterval.SelectedIndex = 0;
                    break;
                case 5:
                    comboBoxExInterval.SelectedIndex = 1;
                    break;
                case 15:
                    comboBoxExInterval.SelectedIndex = 2;
                    break;
                case 30:
                    comboBoxExInterval.SelectedIndex = 3;
                    break;
                case 60:
                    comboBoxExInterval.SelectedIndex = 4;
                    break;
            }
        }

        /// <summary>
        /// Localizes all user visible controls on this form.
        /// </summary>
        private void LocalizeControls()
        {
            Icon = Icons.data_refresh;
            Text = Properties.Resources.OfflineReconnect_Title;
            buttonXClose.Text = CloudAdminResources.Resources.ButtonClose;
            labelXHowReconnecting.Text = Properties.Resources.OfflineReconnect_Info;
            checkBoxAutomaticRetry.Text = Properties.Resources.OfflineReconnect_AutomaticRetry;
            labelManuallyRetry.Text = Properties.Resources.OfflineReconnect_ManuallyRetry;
            buttonXTryNow.Text = Properties.Resources.OfflineReconnect_TryNow;

            // Clearing first keeps the list at exactly five items. Each item's Key is the interval
            // in minutes, and its Value is the formatted text shown through DisplayMember.
            comboBoxExInterval.Items.Clear();
            comboBoxExInterval.Items.Add(new KeyValueIntString(1, string.Format(Properties.Resources.OfflineReconnect_Time, 1)));
            comboBoxExInterval.Items.Add(new KeyValueIntString(5, string.Format(Properties.Resources.OfflineReconnect_Time, 5)));
            comboBoxExInterval.Items.Add(new KeyValueIntString(15, string.Format(Properties.Resources.OfflineReconnect_Time, 15)));
            comboBoxExInterval.Items.Add(new KeyValueIntString(30, string.Format(Properties.Resources.OfflineReconnect_Time, 30)));
            comboBoxExInterval.Items.Add(new KeyValueIntString(60, string.Format(Properties.Resources.OfflineReconnect_Time, 60)));
            // Ensures SelectedItem is never null for ReconnectInterval, since the DropDownList
            // style allows no free text.
            comboBoxExInterval.SelectedIndex = 2;
        }

        #endregion


        #region Properties

        /// <summary>
        /// Gets the value of the defined reconnect time.
        /// </summary>
        /// <value>The reconnect interval.</value>
        public int ReconnectInterval
        {
            // Turns the selected item's minutes into milliseconds with integer arithmetic. For
            // example, 15 gives 15 * 60 * 1000 = 900000.
            get { return Convert.ToInt32(((KeyValueIntString)comboBoxExInterval.SelectedItem).Key * 60 * 1000); }
        }
        #endregion


        #region Events

        /// <summary>
        /// Handles the Click event of the buttonXTryNow control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void buttonXTryNow_Click(object sender, EventArgs e)
        {
            // On success, a notice is shown, offline mode is switched off and the dialog closes
            // with OK. On failure, only an error notice appears and the dialog stays open for
            // another try.
            if (CloudAdminCommon.Access.DataAccessor.TryReconnectFromOffline())
            {
                TaskDialog.Show(new TaskDialogInfo(Text, eTaskDialogIcon.Exclamation, Properties.Resources.OfflineReconnect_DatabaseAvailable_Header, Properties.Resources.OfflineReconnect_DatabaseAvailable_Info, eTaskDialogButton.Ok));
                CloudAdminAPI.Access.DesktopAccessor.DesktopInterface.SwitchOfflineMode(false);
                DialogResult = DialogResult.OK;
                Close();
            }
            else
            {
                TaskDialog.Show(new TaskDialogInfo(Text, eTaskDialogIcon.Hand, Properties.Resources.OfflineReconnect_DatabaseNotAvailable_Header, Properties.Resources.OfflineReconnect_DatabaseNotAvailable_Info, eTaskDialogButton.Ok));
            }
        }

        /// <summary>
        /// Handles the Click event of the buttonXClose control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void buttonXClose_Click(object sender, EventArgs e)
        {
            // Yes tells the caller that automatic retry was chosen, and Cancel tells it that it
            // was not. This value replaces the Cancel result set on the button in the designer.
            if (checkBoxAutomaticRetry.Checked)
            {
                DialogResult = DialogResult.Yes;
            }
            else
            {
                DialogResult = DialogResult.Cancel;
            }
            // The settings object is read, changed and then assigned back through the accessor,
            // and that write-back is the step that stores the new values.
            InternalSettings setting = CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings;
            setting.ReconnectAutomaticEnabled = checkBoxAutomaticRetry.Checked;
            // Reverses the conversion done in ReconnectInterval, so 900000 / 60 / 1000 stores 15
            // minutes, a value that LoadValues can map back to a list entry.
            setting.ReconnectAutomaticTime = ReconnectInterval / 60 / 1000;
            CloudAdminCommon.Access.ConfigDataAccessor.InternalSettings = setting;

            Close();
        }
        #endregion

        #region Cleanup
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only managed components are released, and only when called from Dispose rather than
            // from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Designer

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.checkBoxAutomaticRetry = new System.Windows.Forms.CheckBox();
            this.comboBoxExInterval = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.labelManuallyRetry = new System.Windows.Forms.Label();
            this.buttonXTryNow = new DevComponents.DotNetBar.ButtonX();
            this.labelXHowReconnecting = new DevComponents.DotNetBar.LabelX();
            this.buttonXClose = new DevComponents.DotNetBar.ButtonX();
            this.SuspendLayout();
            // 
            // checkBoxAutomaticRetry
            // 
            this.checkBoxAutomaticRetry.AutoSize = true;
            this.checkBoxAutomaticRetry.Location = new System.Drawing.Point(15, 116);
            this.checkBoxAutomaticRetry.Name = "checkBoxAutomaticRetry";
            this.checkBoxAutomaticRetry.Size = new System.Drawing.Size(193, 17);
            this.checkBoxAutomaticRetry.TabIndex = 0;
            this.checkBoxAutomaticRetry.Text = "Activate automatic connection retry";
            this.checkBoxAutomaticRetry.UseVisualStyleBackColor = true;
            // 
            // comboBoxExInterval
            // 
            this.comboBoxExInterval.DisplayMember = "Value";
            this.comboBoxExInterval.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExInterval.FormattingEnabled = true;
            this.comboBoxExInterval.ItemHeight = 14;
            this.comboBoxExInterval.Location = new System.Drawing.Point(32, 139);
            this.comboBoxExInterval.Name = "comboBoxExInterval";
            this.comboBoxExInterval.Size = new System.Drawing.Size(176, 20);
            this.comboBoxExInterval.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.comboBoxExInterval.TabIndex = 1;
            this.comboBoxExInterval.ValueMember = "Key";
            // 
            // labelManuallyRetry
            // 
            this.labelManuallyRetry.AutoSize = true;
            this.labelManuallyRetry.Location = new System.Drawing.Point(12, 52);
            this.labelManuallyRetry.Name = "labelManuallyRetry";
            this.labelManuallyRetry.Size = new System.Drawing.Size(275, 13);
            this.labelManuallyRetry.TabIndex = 2;
            this.labelManuallyRetry.Text = "Manually try to establish a connection to the environment";
            // 
            // buttonXTryNow
            // 
            this.buttonXTryNow.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXTryNow.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXTryNow.Location = new System.Drawing.Point(29, 78);
            this.buttonXTryNow.Name = "buttonXTryNow";
            this.buttonXTryNow.Size = new System.Drawing.Size(179, 23);
            this.buttonXTryNow.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.buttonXTryNow.TabIndex = 3;
            this.buttonXTryNow.Text = "Try now";
            this.buttonXTryNow.Click += new System.EventHandler(this.buttonXTryNow_Click);
            // 
            // labelXHowReconnecting
            // 
            this.labelXHowReconnecting.AutoSize = true;
            this.labelXHowReconnecting.BackgroundStyle.Class = "";
            this.labelXHowReconnecting.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXHowReconnecting.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXHowReconnecting.Location = new System.Drawing.Point(12, 12);
            this.labelXHowReconnecting.Name = "labelXHowReconnecting";
            this.labelXHowReconnecting.Size = new System.Drawing.Size(257, 17);
            this.labelXHowReconnecting.TabIndex = 4;
            this.labelXHowReconnecting.Text = "Configure how reconnecting to the database";
            // 
            // buttonXClose
            // 
            this.buttonXClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXClose.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonXClose.Location = new System.Drawing.Point(256, 176);
            this.buttonXClose.Name = "buttonXClose";
            this.buttonXClose.Size = new System.Drawing.Size(75, 23);
            this.buttonXClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
            this.buttonXClose.TabIndex = 5;
            this.buttonXClose.Text = "Close";
            this.buttonXClose.Click += new System.EventHandler(this.buttonXClose_Click);
            // 
            // OfflineReconnectDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonXClose;
            this.ClientSize = new System.Drawing.Size(342, 207);
            this.Controls.Add(this.buttonXClose);
            this.Controls.Add(this.labelXHowReconnecting);
            this.Controls.Add(this.buttonXTryNow);
            this.Controls.Add(this.labelManuallyRetry);
            this.Controls.Add(this.comboBoxExInterval);
            this.Controls.Add(this.checkBoxAutomaticRetry);
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "OfflineReconnectDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Offline Mode";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
