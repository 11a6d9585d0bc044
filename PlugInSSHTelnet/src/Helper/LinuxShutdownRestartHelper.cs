/*
 * Asks the user to confirm shutting down or restarting one or more Linux connections, then runs
 * "reboot" or "init 0" over SSHv2 on each id in turn. The confirmation text either names the
 * single server or picks an "all" or "all selected" message from allinFolders. A connection with
 * no credentials, or one set to always prompt for a password, gets an error message and is not
 * contacted. SSH failures and exceptions are also logged as messages, and the loop moves on to the
 * next id. OutputReceiver is the output callback given to SshExecutor and appends what it receives
 * to a static string.
 */
using System;
using System.Collections.Generic;
using prileno.SshLib;
using prileno.vSIT2;
using CloudAdminAPI.Access;
using DevComponents.DotNetBar;
using CloudAdminAPI.Interfaces;

namespace PlugInSSHTelnet.Helper
{
    public class LinuxShutdownRestartHelper
    {
        /// <summary>
        /// Static, so one buffer is shared by every call and every executor; OutputReceiver only
        /// ever appends to it.
        /// </summary>
        static string LinuxCommandOutput = string.Empty;

        /// <summary>
        /// Shutdown or restart running Linux servers
        /// </summary>
        /// <param name="connectionIds"></param>
        /// <param name="allinFolders"></param>
        /// <param name="restart">true for restart, false for shutdown</param>
        public static void OnShutdownOrRestartServerLinux(List<Guid> connectionIds, bool allinFolders, bool restart)
        {
            // This function requires at least 1 connection id
            if (connectionIds == null || connectionIds.Count == 0)
                return;

            // Ask for confirmation
            string warningMessage = "";
            if (connectionIds.Count == 1)
            {
                IBaseItem baseItem = CloudAdminCommon.Access.DataAccessor.BaseItemGet(connectionIds[0]);

                // If BaseItemGet returns null, the warning is formatted with an empty server name.
                warningMessage = string.Format(restart ? Properties.Resources.MessageBox_Restart_Warning : Properties.Resources.MessageBox_Shutdown_Warning, baseItem != null ? baseItem.Text : string.Empty);
            }
            else if (connectionIds.Count > 1)
            {
                // allinFolders only chooses the wording; the ids in connectionIds are what is
                // acted on either way.
                if (restart)
                    warningMessage = allinFolders ? Properties.Resources.MessageBox_RestartAll_Warning : Properties.Resources.MessageBox_RestartAllSelected_Warning;
                else
                    warningMessage = allinFolders ? Properties.Resources.MessageBox_ShutdownAll_Warning : Properties.Resources.MessageBox_ShutdownAllSelected_Warning;
            }

            TaskDialogInfo tdi = new TaskDialogInfo("JALVOTRO-RemoteDesktop 2020", eTaskDialogIcon.Script, restart ? Properties.Resources.ConfirmRestart : Properties.Resources.ConfirmShutdown, warningMessage, eTaskDialogButton.Yes | eTaskDialogButton.No);
            // Any result other than Yes, including closing the dialog, returns before any server
            // is contacted.
            if (TaskDialog.Show(null, tdi) != eTaskDialogResult.Yes)
                return;

            string output = string.Empty;

            // Start remote process
            foreach (Guid id in connectionIds)
            {
                CloudAdminCommon.DataObjects.ConnectionParameter connection = CloudAdminCommon.Helper.StandardItemHelper.GetConnection(id);

                if (connection != null)
                {
                    if (connection.CredentialsParameter != null)
                    {
                        // Such connections are reported as an error and skipped; the loop
                        // continues with the next id.
                        if (connection.CredentialsParameter.CredentialsProperties.AlwaysPromptForPassword)
                        {
                            MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, Properties.Resources.RemoteCommandError_Title, string.Format(Properties.Resources.MessageBox_NoPasswordForShutdownOrRestart, connection.BaseItem.Text));
                        }
                        else
                        {
                            // This value is passed as the last argument of ExecuteSSHv2. It starts
                            // at 22 and is replaced by the SSH properties' Port when the
                            // conversion succeeds. If the conversion fails or sshProperties is
                            // null, the exception is swallowed and 22 is kept.
                            int intTimeOut = 22;
                            output = string.Empty;

                            DataObjects.SSHConnectionProperties sshProperties = (DataObjects.SSHConnectionProperties)CloudAdminCommon.Helper.PropertiesHelper.GetPropertyObjectFromList(connection.Properties, typeof(DataObjects.SSHConnectionProperties));
                            try
                            {
                                intTimeOut = Convert.ToInt32(sshProperties.Port);
                            }
                            catch (Exception)
                            {
                            }

                            // The command is "reboot" for a restart, or "init 0", which switches
                            // Linux to runlevel 0 (halt).
                            string remoteCommand = restart ? "reboot" : "init 0";
                            try
                            {
                                SshExecutor executor = new SshExecutor(OutputReceiver);
                                // The stored password goes through vSecureIT2.GetClearTextPassword
                                // just before it is sent, so only this call handles the clear
                                // text.
                                bool success = executor.ExecuteSSHv2(
                                    connection.ConnectionProperties.Destination,
                                    connection.CredentialsParameter.CredentialsProperties.Username,
                                    vSecureIT2.GetClearTextPassword(connection.CredentialsParameter.CredentialsProperties.Password),
                                    remoteCommand,
                                    intTimeOut);
                                // A false result and a thrown exception at 92 both produce the
                                // same error message, and the exception is attached in the second
                                // case. Neither one stops the remaining ids.
                                if (!success)
                                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, Properties.Resources.RemoteCommandError_Title, string.Format(Properties.Resources.MessageBox_ErrorOnShutdownOrRestartLinux, connection.BaseItem.Text) + "\r\n" + output);
                            }
                            catch (Exception ex)
                            {
                                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, Properties.Resources.RemoteCommandError_Title, string.Format(Properties.Resources.MessageBox_ErrorOnShutdownOrRestartLinux, connection.BaseItem.Text) + "\r\n" + output, ex);
                            }
                        }
                    }
                    else
                    {
                        MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, Properties.Resources.RemoteCommandError_Title, string.Format(Properties.Resources.MessageBox_NoCredentialsForShutdownOrRestart, connection.BaseItem.Text));
                    }
                }
            }
        }

        /// <summary>
        /// Each chunk is followed by CRLF; receiving "a" then "b" leaves the buffer ending in
        /// "a\r\nb\r\n".
        /// </summary>
        public static void OutputReceiver(string output)
        {
            LinuxCommandOutput = LinuxCommandOutput + output + "\r\n";
        }
    }
}
