using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using PlugInVNC.DataObjects;
using PlugInVNC.Properties;

namespace PlugInVNC.Controls
{
    /// <summary>
    /// Client of a VNC connection: the TigerVNC viewer, started as a process of its own with the
    /// item's host, port, password and options. The control stands for that process in the
    /// connection tab: closing the tab ends the viewer, and the viewer's exit reports the
    /// disconnect.
    /// </summary>
    public class VncClientControl : UserControl, IClientControl
    {
        /// <summary>The viewer program (Debian's tigervnc-viewer).</summary>
        public static string ViewerPath = "xtigervncviewer";

        private Process m_Process;
        private string m_PasswordFile;

        /// <summary>The running viewer of this tab; null before Connect.</summary>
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
            VNCConnectionProperties props = (VNCConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(connParams.Properties, typeof(VNCConnectionProperties));

            StringBuilder args = new StringBuilder();
            args.Append(props.SharedConnection ? "-Shared=1" : "-Shared=0");
            args.Append(props.EnableAutoReconnect ? " -ReconnectOnError=1" : " -ReconnectOnError=0");
            // The viewer knows four of the encodings; for the others it chooses by itself.
            if (props.Encoding == VNCEncodingTypes.Tight || props.Encoding == VNCEncodingTypes.ZRLE
                || props.Encoding == VNCEncodingTypes.Hextile || props.Encoding == VNCEncodingTypes.Raw)
                args.Append(" -AutoSelect=0 -PreferredEncoding ").Append(props.Encoding);

            // Without a stored password (or when it is to be asked for) the viewer asks itself.
            if (credParams != null && credParams.CredentialsProperties != null && credParams.CredentialsProperties.Password != null
                && !credParams.CredentialsProperties.AlwaysPromptForPassword)
            {
                string pwd = prileno.vSIT2.vSecureIT2.GetClearTextPassword(credParams.CredentialsProperties.Password);
                if (pwd != string.Empty)
                {
                    m_PasswordFile = Path.GetTempFileName();
                    File.WriteAllBytes(m_PasswordFile, GetVncPasswordFileContent(pwd));
                    args.Append(" -PasswordFile \"").Append(m_PasswordFile).Append('"');
                }
            }

            int port;
            if (connParams.QuickConnect && connParams.QuickConnectPort > 0)
                port = connParams.QuickConnectPort;
            else if (!int.TryParse(props.Port, out port))
                port = 5900;
            args.Append(" \"").Append(connParams.ConnectionProperties.Destination).Append("::").Append(port).Append('"');

            try
            {
                m_Process = Process.Start(new ProcessStartInfo(ViewerPath, args.ToString()) { UseShellExecute = false });
            }
            catch (Exception ex)
            {
                DeletePasswordFile();
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.Message_Warning_ViewerNotFound, ex);
                return false;
            }
            m_Process.EnableRaisingEvents = true;
            m_Process.Exited += Process_Exited;
            if (OnConnected != null)
                OnConnected();
            return true;
        }

        public void Disconnect()
        {
            EndViewer();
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
            get { return null; }
        }

        public List<ToolStripItem> AdministrationContextMenuItems
        {
            get { return null; }
        }

        #endregion

        /// <summary>
        /// The password as VNC viewers keep it in a password file: its first eight characters,
        /// padded with zeros, DES-encrypted under the fixed VNC key.
        /// </summary>
        public static byte[] GetVncPasswordFileContent(string password)
        {
            byte[] block = new byte[8];
            byte[] pwd = Encoding.ASCII.GetBytes(password);
            Array.Copy(pwd, block, Math.Min(8, pwd.Length));
            using (DES des = DES.Create())
            {
                des.Mode = CipherMode.ECB;
                des.Padding = PaddingMode.None;
                des.Key = new byte[] { 0xE8, 0x4A, 0xD6, 0x60, 0xC4, 0x72, 0x1A, 0xE0 };
                return des.CreateEncryptor().TransformFinalBlock(block, 0, 8);
            }
        }

        private void Process_Exited(object sender, EventArgs e)
        {
            DeletePasswordFile();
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

        private void EndViewer()
        {
            if (m_Process != null)
            {
                m_Process.Exited -= Process_Exited;
                try
                {
                    if (!m_Process.HasExited)
                        m_Process.Kill();
                }
                catch (InvalidOperationException)
                {
                    // it ended in the meantime
                }
            }
            DeletePasswordFile();
        }

        private void DeletePasswordFile()
        {
            if (m_PasswordFile != null && File.Exists(m_PasswordFile))
                File.Delete(m_PasswordFile);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                EndViewer();
            base.Dispose(disposing);
        }
    }
}
