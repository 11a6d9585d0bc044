/*
 * Starts PuTTY as a separate process and stands in for it inside a connection tab. Connect turns
 * the item's properties and credentials into a command line through GetArguments and Quote, starts
 * the process and raises OnConnected. PuTTY's exit comes back through Process_Exited, which raises
 * OnDisconnected on the UI thread when it can. Disconnect and Dispose both go through EndPutty,
 * which detaches that handler before killing the process. The restart and shutdown menu items use
 * the connection parameters kept by Connect, so they work only after a successful Connect.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using PlugInSSHTelnet.DataObjects;
using PlugInSSHTelnet.Helper;
using PlugInSSHTelnet.Properties;

namespace PlugInSSHTelnet.Controls
{
    /// <summary>
    /// Client of an SSH or Telnet connection: PuTTY, started as a process of its own with the
    /// item's host, port, user, session and options. The control stands for that process in the
    /// connection tab: closing the tab ends PuTTY, and PuTTY's exit reports the disconnect.
    /// </summary>
    public class PuttyClientControl : UserControl, IClientControl
    {
        /// <summary>
        /// Fixed at construction and read by GetArguments. Any value other than SSH is treated as
        /// Telnet throughout.
        /// </summary>
        private readonly ConnectionProtocols m_Protocol;
        /// <summary>
        /// Set by Connect and read only by LinuxShutdownRestart, so it is null until the first
        /// Connect.
        /// </summary>
        private ConnectionParameter m_ConnectionParams;
        private Process m_Process;

        /// <summary>
        /// The toolbar button and the context-menu items share one click handler each, so both
        /// menus behave the same.
        /// </summary>
        private ToolStripButton btnStartPutty = new ToolStripButton();
        private ToolStripMenuItem btnAdministration2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnStartPutty2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnLinuxRestart2 = new ToolStripMenuItem();
        private ToolStripMenuItem btnLinuxShutdown2 = new ToolStripMenuItem();

        public PuttyClientControl(ConnectionProtocols protocol)
        {
            m_Protocol = protocol;

            btnStartPutty.Text = btnStartPutty2.Text = Resources.Connection_MenuExtension_StartPutty;
            // Only SSH gets the SSH icon; every other protocol shows the Telnet icon.
            btnStartPutty.Image = btnStartPutty2.Image = protocol == ConnectionProtocols.SSH ? Resources.Ssh16 : Resources.Telnet16;
            btnStartPutty.DisplayStyle = ToolStripItemDisplayStyle.Image;
            btnStartPutty.Click += btnStartPutty_Click;
            btnStartPutty2.Click += btnStartPutty_Click;
            btnLinuxRestart2.Text = Resources.MenuItem_LinuxRestart;
            btnLinuxRestart2.Click += (sender, e) => LinuxShutdownRestart(true);
            btnLinuxShutdown2.Text = Resources.MenuItem_LinuxShutdown;
            btnLinuxShutdown2.Click += (sender, e) => LinuxShutdownRestart(false);
            btnAdministration2.Text = Resources.Connection_MenuExtension_Administration;
            btnAdministration2.DropDownItems.Add(btnStartPutty2);
            // Restart and shutdown go over SSH, so a Telnet tab does not offer them.
            if (protocol == ConnectionProtocols.SSH)
                btnAdministration2.DropDownItems.AddRange(new ToolStripItem[] { btnLinuxRestart2, btnLinuxShutdown2 });
        }

        /// <summary>
        /// putty.exe beside the program where it ships with it, else PuTTY from the search path
        /// (Debian's putty).
        /// </summary>
        public static string PuttyPath
        {
            get
            {
                string exe = Path.Combine(Application.StartupPath, "putty.exe");
                return File.Exists(exe) ? exe : "putty";
            }
        }

        /// <summary>The running PuTTY of this tab; null before Connect.</summary>
        public Process ExternalProcess
        {
            get { return m_Process; }
        }

        #region IClientControl

        public event ClientEventHandlerDelegate OnConnected;
        public event ClientEventHandlerDelegate OnDisconnected;
        public event ClientEventHandlerDelegate OnRequestLeaveFullScreen;
        public event ClientEventHandlerDelegate OnRequestGoFullScreen;
        public event ClientEventHandlerDelegate OnRequestContainerMinimize;
        public event ClientEventHandlerDelegate OnConfirmClose;

        public bool Connect(ConnectionParameter connParams, CredentialsParameter credParams)
        {
            m_ConnectionParams = connParams;
            // With UseShellExecute off, PuTTY is started directly with the argument string, so
            // GetArguments' own quoting is all the escaping the values get.
            ProcessStartInfo psi = new ProcessStartInfo(PuttyPath, GetArguments(connParams, credParams));
            psi.UseShellExecute = false;
            try
            {
                m_Process = Process.Start(psi);
            }
            catch (Exception ex)
            {
                // A missing putty.exe or any other start failure ends up here. The error is
                // reported as a message and no event is raised.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.Message_Warning_PuTTYNotFound, ex);
                return false;
            }
            // Without EnableRaisingEvents the Exited event would never fire, and the tab would not
            // learn that PuTTY closed.
            m_Process.EnableRaisingEvents = true;
            m_Process.Exited += Process_Exited;
            // Raised as soon as the process starts, not when PuTTY has reached the host.
            if (OnConnected != null)
                OnConnected();
            return true;
        }

        public void Disconnect()
        {
            EndPutty();
        }

        public void FullScreen()
        {
            if (OnRequestGoFullScreen != null)
                OnRequestGoFullScreen();
        }

        public void LeaveFullScreen()
        {
            if (OnRequestLeaveFullScreen != null)
                OnRequestLeaveFullScreen();
        }

        public int DesktopWidth
        {
            // The size reported to the host is this control's own size, since PuTTY draws in its
            // own window.
            get { return Width; }
        }

        public int DesktopHeight
        {
            get { return Height; }
        }

        public bool SizeAdjusted
        {
            get { return false; }
        }

        public List<ToolStripItem> AdministrationToolbarMenuItems
        {
            // Each call returns a new list that holds the same button instance.
            get { return new List<ToolStripItem> { btnStartPutty }; }
        }

        public List<ToolStripItem> AdministrationContextMenuItems
        {
            get { return new List<ToolStripItem> { btnAdministration2 }; }
        }

        #endregion

        /// <summary>
        /// PuTTY's command line for the item: protocol, the stored session first (so that the
        /// item's own settings override it), port, user, and for SSH the password (unless it is to
        /// be asked for), compression, log file, remote command file and pseudo-terminal; the host
        /// last.
        /// </summary>
        private string GetArguments(ConnectionParameter connParams, CredentialsParameter credParams)
        {
            // For example, SSH with port "22", user "root", compression on and host "srv" gives:
            // -ssh -P 22 -l "root" -C "srv".
            StringBuilder args = new StringBuilder(m_Protocol == ConnectionProtocols.SSH ? "-ssh" : "-telnet");
            SSHConnectionProperties ssh = null;
            string session, port;
            if (m_Protocol == ConnectionProtocols.SSH)
            {
                ssh = (SSHConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(SSHConnectionProperties));
                session = ssh.PuTTYSession;
                port = ssh.Port;
            }
            else
            {
                TelnetConnectionProperties telnet = (TelnetConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(TelnetConnectionProperties));
                session = telnet.PuTTYSession;
                port = telnet.Port;
            }
            // A quick connect names its port with the host, as the RDP client takes it.
            if (connParams.QuickConnect && connParams.QuickConnectPort > 0)
                port = connParams.QuickConnectPort.ToString();
            if (!string.IsNullOrEmpty(session))
                args.Append(" -load ").Append(Quote(Uri.UnescapeDataString(PuttySessionStore.GetSessionFileName(session))));
            if (!string.IsNullOrEmpty(port))
                args.Append(" -P ").Append(port);

            // No user name means no -l, so PuTTY prompts for the login itself.
            if (credParams != null && credParams.CredentialsProperties != null && !string.IsNullOrEmpty(credParams.CredentialsProperties.Username))
            {
                args.Append(" -l ").Append(Quote(credParams.CredentialsProperties.Username));
                // The password is passed only for SSH, only when it is stored and only when the
                // item is not set to always prompt.
                if (ssh != null && !credParams.CredentialsProperties.AlwaysPromptForPassword && credParams.CredentialsProperties.Password != null)
                {
                    string pwd = prileno.vSIT2.vSecureIT2.GetClearTextPassword(credParams.CredentialsProperties.Password);
                    // A password that is empty in clear text is left out, so PuTTY asks for it.
                    if (pwd != string.Empty)
                        args.Append(" -pw ").Append(Quote(pwd));
                }
            }

            if (ssh != null)
            {
                if (ssh.Compression)
                    args.Append(" -C");
                if (!string.IsNullOrEmpty(ssh.Logfile))
                    args.Append(" -sessionlog ").Append(Quote(ssh.Logfile)).Append(ssh.AppendLogFile ? " -logappend" : " -logoverwrite");
                if (!string.IsNullOrEmpty(ssh.RemoteCommand))
                    args.Append(" -m ").Append(Quote(ssh.RemoteCommand));
                if (ssh.PseudoTerminal)
                    args.Append(" -t");
            }
            // The host goes last on the command line; a null Destination would make Quote throw.
            args.Append(' ').Append(Quote(connParams.ConnectionProperties.Destination));
            return args.ToString();
        }

        private static string Quote(string value)
        {
            // Backslashes are doubled and quotes escaped, then the value is wrapped in quotes:
            // C:\a"b becomes "C:\\a\"b". The value must not be null.
            return "\"" + value.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        private void Process_Exited(object sender, EventArgs e)
        {
            // Exited comes on a worker thread; the host handles the disconnect on the UI thread.
            if (IsHandleCreated && !IsDisposed)
                BeginInvoke(new MethodInvoker(RaiseDisconnected));
            else
                RaiseDisconnected();
        }

        private void RaiseDisconnected()
        {
            if (OnDisconnected != null)
                OnDisconnected();
        }

        private void EndPutty()
        {
            if (m_Process == null)
                return;
            // Detaching first means a kill made on purpose does not also raise OnDisconnected.
            m_Process.Exited -= Process_Exited;
            try
            {
                // The process can exit between the HasExited check and Kill, which then throws
                // InvalidOperationException.
                if (!m_Process.HasExited)
                    m_Process.Kill();
            }
            catch (InvalidOperationException)
            {
                // it ended in the meantime
            }
        }

        private void btnStartPutty_Click(object sender, EventArgs e)
        {
            // This starts a plain PuTTY without arguments. It is not stored in m_Process, so
            // closing the tab leaves it running.
            Process.Start(new ProcessStartInfo(PuttyPath) { UseShellExecute = false });
        }

        private void LinuxShutdownRestart(bool restart)
        {
            // Only this tab's item is passed, and m_ConnectionParams must be set by Connect first.
            // These items exist only on SSH tabs.
            LinuxShutdownRestartHelper.OnShutdownOrRestartServerLinux(new List<Guid> { m_ConnectionParams.BaseItem.ItemId }, false, restart);
        }

        protected override void Dispose(bool disposing)
        {
            // Closing the tab disposes the control, which ends PuTTY as well.
            if (disposing)
                EndPutty();
            base.Dispose(disposing);
        }
    }
}
