using System;
using System.Collections.Generic;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminUI.Dialogs;
using TD.SandDock;

namespace CloudAdminUI.DockControls
{
    /// <summary>The Connect and "full connection dialog" buttons of the quick connect window.</summary>
    public partial class QuickConnectControl
    {
        /// <summary>
        /// Connects to the typed host with the chosen protocol, credentials and display; a started
        /// connection goes to the front of the history (when it is kept) and, when the box says
        /// so, closes the window.
        /// </summary>
        private void buttonXConnect_Click(object sender, EventArgs e)
        {
            string server = comboBoxServerName.Text.Trim();
            if (server.Length == 0)
                return;
            ConnectionParameter parameter = GetConnParams(server);
            if (!ConnectionManagerAccessor.ConnectionManager.Connect(parameter))
                return;
            if (ConfigDataAccessor.ApplicationSettings.SaveQuickConnectHistory)
                SaveHistory(server, parameter);
            if (checkBoxXCloseAfterConnect.Checked && Parent is DockControl)
                ((DockControl)Parent).Close();
        }

        /// <summary>Opens the connection dialog with what is typed here; its Connect button connects.</summary>
        private void buttonUseConnectionDialog_Click(object sender, EventArgs e)
        {
            ConnectionParameter parameter = GetConnParams(comboBoxServerName.Text.Trim());
            Guid credentialsId = parameter.ConnectionCredentialsProperties == null ? Guid.Empty : parameter.ConnectionCredentialsProperties.CredentialsId;
            using (CustomPropertiesDialog dialog = new CustomPropertiesDialog(null, null))
            {
                dialog.SetQuickConnectInfo(parameter.ConnectionProperties.Destination, parameter.Protocol, parameter.ConnPlace, parameter.DisplayProperties.ShowInTab, credentialsId);
                dialog.ShowDialog(FindForm());
            }
        }

        private void SaveHistory(string server, ConnectionParameter parameter)
        {
            bool custom = checkBoxCustomCreds.Checked && textBoxCustomUsername.Text.Length > 0;
            QuickConnectItem item = new QuickConnectItem
            {
                DisplayText = server,
                Protocol = parameter.Protocol,
                CredentialsId = parameter.ConnectionCredentialsProperties == null ? Guid.Empty : parameter.ConnectionCredentialsProperties.CredentialsId,
                CustomUsername = custom ? textBoxCustomUsername.Text : string.Empty,
                CustomPassword = custom ? Convert.ToBase64String(prileno.vSIT2.vSecureIT2.SetClearTextPassword(textBoxCustomPassword.Text)) : string.Empty,
                ConnectionPlace = parameter.DisplayProperties.ConnectionPlace
            };
            InternalSettings settings = ConfigDataAccessor.InternalSettings;
            List<QuickConnectItem> history = settings.QuickConnectItems ?? new List<QuickConnectItem>();
            history.Remove(item);
            history.Insert(0, item);
            settings.QuickConnectItems = history;
            ConfigDataAccessor.InternalSettings = settings;
            FillServerList(true);
            comboBoxServerName.Text = server;
        }
    }
}
