/*
 * Shows a small modal prompt naming the environment and the version step, and on OK runs
 * DataAccessor.RunUpgradeForFile with the version the data was written with. The caller gets the
 * outcome as the dialog result: OK only when the upgrade call returns true, and Cancel when it
 * returns false, when it throws, or when the user presses Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminUI.Properties;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Upgrades the opened environment's data from the version it was written with: OK after the
    /// upgrade, Cancel when the user declines or the upgrade fails (reported to the messages).
    /// </summary>
    public class DatabaseUpgrade : Form
    {
        /// <summary>
        /// Kept for the click handler; currentVersion only appears in the label and is not passed
        /// to the upgrade.
        /// </summary>
        private readonly int m_FileVersion;

        public DatabaseUpgrade(EnvironmentData environment, int fileVersion, int currentVersion)
        {
            m_FileVersion = fileVersion;
            Text = Resources.DatabaseUpgrade_Title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(420, 160);

            // For example, fileVersion 3 and currentVersion 5 append "(3 → 5)" after the
            // environment name and title.
            Controls.Add(new Label
            {
                Dock = DockStyle.Fill,
                Padding = new Padding(10),
                Text = environment.EnvironmentName + ": " + Resources.DatabaseUpgrade_Settings_Title + " (" + fileVersion + " \u2192 " + currentVersion + ")"
            });
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 40, Padding = new Padding(5) };
            Button buttonCancel = new Button { Text = CloudAdminResources.Resources.ButtonCancel, DialogResult = DialogResult.Cancel };
            // This button has no DialogResult of its own, so the result is set only in
            // buttonUpgrade_Click, while Cancel closes the form through its preset DialogResult.
            Button buttonUpgrade = new Button { Text = CloudAdminResources.Resources.ButtonOK };
            buttonUpgrade.Click += buttonUpgrade_Click;
            buttons.Controls.Add(buttonCancel);
            buttons.Controls.Add(buttonUpgrade);
            Controls.Add(buttons);
            AcceptButton = buttonUpgrade;
            CancelButton = buttonCancel;
        }

        private void buttonUpgrade_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            try
            {
                DialogResult = DataAccessor.RunUpgradeForFile(m_FileVersion) ? DialogResult.OK : DialogResult.Cancel;
            }
            catch (Exception ex)
            {
                // The exception goes to the shared messages with this form as owner and is not
                // rethrown, so the caller only sees Cancel.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.DatabaseUpgrade_Title, ex);
                DialogResult = DialogResult.Cancel;
            }
            Cursor = Cursors.Default;
            Close();
        }
    }
}
