// Stand-in for the RDP client ActiveX control (AxMSTSCLib): a plain control that reaches the server over TCP, keeps the settings it is given and raises the client's events.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Net.Sockets;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Forms;
using MSTSCLib;

[assembly: AssemblyVersion("10.0.0.0")]

namespace AxMSTSCLib
{
    /// <summary>
    /// Speaks no RDP. Connect opens a TCP connection to Server on AdvancedSettings9.RDPPort; once it
    /// is open the session counts as connected and logged in. It ends when Disconnect is called or
    /// the server closes the connection. Connected reads 0 (not connected), 1 (connected) or 2
    /// (connecting). Events are raised on the thread that owns the control's handle.
    /// </summary>
    public class AxMsRdpClient9NotSafeForScripting : Control
    {
        // Disconnect reasons, numbered as the RDP client reports them.
        private const int ReasonLocalDisconnect = 1;
        private const int ReasonRemoteByServer = 3;
        private const int ReasonDnsLookupFailed = 260;
        private const int ReasonConnectTimedOut = 264;
        private const int ReasonSocketConnectFailed = 516;
        private const int ReasonSocketClosed = 2308;
        private const int FatalErrorUnknown = 0;
        private const int ConnectTimeoutMilliseconds = 15000;

        private readonly MsRdpClientAdvancedSettings m_AdvancedSettings = new MsRdpClientAdvancedSettings();
        private readonly MsRdpClientSecuredSettings m_SecuredSettings = new MsRdpClientSecuredSettings();
        private readonly MsRdpClientTransportSettings m_TransportSettings = new MsRdpClientTransportSettings();
        private readonly MsRdpClientOcx m_Ocx;
        private readonly object m_Lock = new object();
        // The TCP connection of the current session; null when not connected or connecting.
        private TcpClient m_Client;
        private volatile short m_Connected;

        public event EventHandler OnConnecting;
        public event EventHandler OnConnected;
        public event EventHandler OnLoginComplete;
        public event IMsTscAxEvents_OnDisconnectedEventHandler OnDisconnected;
        public event IMsTscAxEvents_OnFatalErrorEventHandler OnFatalError;
        public event IMsTscAxEvents_OnConfirmCloseEventHandler OnConfirmClose;
        // Raised by the connection bar's minimize button, which this stand-in does not draw.
        public event EventHandler OnRequestContainerMinimize;

        public AxMsRdpClient9NotSafeForScripting()
        {
            m_Ocx = new MsRdpClientOcx(this);
            ResizeRedraw = true;
        }

        public string Server { get; set; }
        public string Domain { get; set; }
        public string UserName { get; set; }
        public int DesktopWidth { get; set; }
        public int DesktopHeight { get; set; }
        public int ColorDepth { get; set; } = 32;
        public bool FullScreen { get; set; }
        public string ConnectingText { get; set; }
        public string DisconnectedText { get; set; }

        public short Connected
        {
            get { return m_Connected; }
        }

        public string Version
        {
            get { return typeof(AxMsRdpClient9NotSafeForScripting).Assembly.GetName().Version.ToString(); }
        }

        public IMsRdpClientAdvancedSettings8 AdvancedSettings9
        {
            get { return m_AdvancedSettings; }
        }

        public IMsRdpClientSecuredSettings2 SecuredSettings3
        {
            get { return m_SecuredSettings; }
        }

        public IMsRdpClientTransportSettings4 TransportSettings4
        {
            get { return m_TransportSettings; }
        }

        /// <summary>
        /// The control's object, which also implements IMsRdpClientNonScriptable5 and
        /// IMsRdpExtendedSettings.
        /// </summary>
        public object GetOcx()
        {
            return m_Ocx;
        }

        public void Connect()
        {
            if (string.IsNullOrEmpty(Server))
            {
                throw new InvalidOperationException("Server is not set.");
            }
            if (!IsHandleCreated)
            {
                CreateHandle();
            }
            TcpClient client = new TcpClient();
            lock (m_Lock)
            {
                if (m_Client != null)
                {
                    client.Close();
                    throw new InvalidOperationException("The control is already connected or connecting.");
                }
                m_Client = client;
                m_Connected = 2;
            }
            // An unset desktop size takes the control's size, as the negotiated size reads back.
            if (DesktopWidth <= 0 || DesktopHeight <= 0)
            {
                DesktopWidth = ClientSize.Width;
                DesktopHeight = ClientSize.Height;
            }
            Invalidate();
            OnConnecting?.Invoke(this, EventArgs.Empty);
            string server = Server;
            int port = m_AdvancedSettings.RDPPort;
            Task.Run(() => Open(client, server, port));
        }

        public void Disconnect()
        {
            TcpClient client;
            lock (m_Lock)
            {
                client = m_Client;
            }
            if (client != null)
            {
                End(client, () => RaiseDisconnected(ReasonLocalDisconnect));
            }
        }

        /// <summary>
        /// Asks whether the control may close: while a session is open the container is asked
        /// through OnConfirmClose and the answer comes there.
        /// </summary>
        public ControlCloseStatus RequestClose()
        {
            if (m_Connected != 1)
            {
                return ControlCloseStatus.controlCloseCanProceed;
            }
            OnConfirmClose?.Invoke(this, new IMsTscAxEvents_OnConfirmCloseEvent(true));
            return ControlCloseStatus.controlCloseWaitForEvents;
        }

        public string GetErrorDescription(uint disconnectReason, uint extendedDisconnectReason)
        {
            switch (disconnectReason)
            {
                case ReasonLocalDisconnect:
                    return "The session was disconnected on this computer.";
                case ReasonRemoteByServer:
                    return "The remote computer ended the session.";
                case ReasonDnsLookupFailed:
                    return "The name of the remote computer could not be resolved.";
                case ReasonConnectTimedOut:
                    return "The remote computer did not answer in time.";
                case ReasonSocketConnectFailed:
                    return "The remote computer could not be reached: it is off, refuses connections on this port, or the network is down.";
                case ReasonSocketClosed:
                    return "The connection to the remote computer was lost.";
                default:
                    return string.Empty;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            string text = m_Connected == 2 ? ConnectingText : m_Connected == 0 ? DisconnectedText : null;
            if (!string.IsNullOrEmpty(text))
            {
                TextRenderer.DrawText(e.Graphics, text, Font, ClientRectangle, ForeColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            }
        }

        protected override void Dispose(bool disposing)
        {
            // A disposed control ends its session without raising events.
            TcpClient client;
            lock (m_Lock)
            {
                client = m_Client;
                m_Client = null;
                m_Connected = 0;
            }
            client?.Close();
            base.Dispose(disposing);
        }

        private void Open(TcpClient client, string server, int port)
        {
            int reason = 0;
            try
            {
                if (!client.ConnectAsync(server, port).Wait(ConnectTimeoutMilliseconds))
                {
                    reason = ReasonConnectTimedOut;
                }
            }
            catch (Exception ex)
            {
                SocketException socketError = (ex as AggregateException)?.InnerException as SocketException ?? ex as SocketException;
                if (socketError == null)
                {
                    End(client, () => OnFatalError?.Invoke(this, new IMsTscAxEvents_OnFatalErrorEvent(FatalErrorUnknown)));
                    return;
                }
                reason = socketError.SocketErrorCode == SocketError.HostNotFound || socketError.SocketErrorCode == SocketError.NoData
                    || socketError.SocketErrorCode == SocketError.TryAgain ? ReasonDnsLookupFailed : ReasonSocketConnectFailed;
            }
            if (reason != 0)
            {
                End(client, () => RaiseDisconnected(reason));
                return;
            }
            Post(() =>
            {
                lock (m_Lock)
                {
                    if (m_Client != client)
                    {
                        return;
                    }
                    m_Connected = 1;
                }
                Invalidate();
                Task.Run(() => Watch(client));
                OnConnected?.Invoke(this, EventArgs.Empty);
                OnLoginComplete?.Invoke(this, EventArgs.Empty);
            });
        }

        /// <summary>
        /// Reads and drops what the server sends until it closes the connection: an orderly close
        /// ends the session as a server disconnect, a broken one as a closed socket.
        /// </summary>
        private void Watch(TcpClient client)
        {
            int reason = ReasonRemoteByServer;
            try
            {
                NetworkStream stream = client.GetStream();
                byte[] buffer = new byte[4096];
                while (stream.Read(buffer, 0, buffer.Length) > 0)
                {
                }
            }
            catch (Exception)
            {
                reason = ReasonSocketClosed;
            }
            End(client, () => RaiseDisconnected(reason));
        }

        /// <summary>
        /// Ends the session of the given connection, unless another one has replaced it, and posts
        /// the event that reports the end.
        /// </summary>
        private void End(TcpClient client, Action raise)
        {
            lock (m_Lock)
            {
                if (m_Client != client)
                {
                    return;
                }
                m_Client = null;
                m_Connected = 0;
            }
            client.Close();
            Post(() =>
            {
                Invalidate();
                raise();
            });
        }

        private void RaiseDisconnected(int reason)
        {
            OnDisconnected?.Invoke(this, new IMsTscAxEvents_OnDisconnectedEvent(reason));
        }

        private void Post(Action action)
        {
            if (IsHandleCreated && !IsDisposed)
            {
                try
                {
                    BeginInvoke(action);
                }
                catch (InvalidOperationException)
                {
                    // The handle went away meanwhile; there is nobody left to tell.
                }
            }
        }

        private class MsRdpClientOcx : IMsRdpClientNonScriptable5, IMsRdpExtendedSettings
        {
            private readonly AxMsRdpClient9NotSafeForScripting m_Owner;
            private readonly Dictionary<string, object> m_ExtendedProperties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            private MsRdpDriveCollection m_Drives;

            public MsRdpClientOcx(AxMsRdpClient9NotSafeForScripting owner)
            {
                m_Owner = owner;
            }

            public bool PromptForCredentials { get; set; }
            public bool EnableCredSspSupport { get; set; }
            public bool NegotiateSecurityLayer { get; set; } = true;
            public bool RedirectDynamicDrives { get; set; }
            public bool RedirectDynamicDevices { get; set; }
            public bool DisableConnectionBar { get; set; }
            public bool UseMultimon { get; set; }

            public uint RemoteMonitorCount
            {
                get { return UseMultimon ? (uint)Screen.AllScreens.Length : 1; }
            }

            /// <summary>
            /// The remote desktop's extent: all local screens when they are all used, else the
            /// desktop size.
            /// </summary>
            public void GetRemoteMonitorsBoundingBox(out int pLeft, out int pTop, out int pRight, out int pBottom)
            {
                Rectangle box = new Rectangle(0, 0, m_Owner.DesktopWidth, m_Owner.DesktopHeight);
                if (UseMultimon)
                {
                    box = Screen.AllScreens[0].Bounds;
                    foreach (Screen screen in Screen.AllScreens)
                    {
                        box = Rectangle.Union(box, screen.Bounds);
                    }
                }
                pLeft = box.Left;
                pTop = box.Top;
                pRight = box.Right;
                pBottom = box.Bottom;
            }

            public IMsRdpDriveCollection DriveCollection
            {
                get { return m_Drives ?? (m_Drives = new MsRdpDriveCollection()); }
            }

            public void SendKeys(int numKeys, bool[] pbArrayKeyUp, int[] plKeyData)
            {
                if (numKeys < 0 || numKeys > pbArrayKeyUp.Length || numKeys > plKeyData.Length)
                {
                    throw new ArgumentOutOfRangeException(nameof(numKeys));
                }
                if (m_Owner.Connected != 1)
                {
                    throw new InvalidOperationException("Keys can only be sent to a connected session.");
                }
                // There is no remote session behind the connection to type into: the keys are dropped.
            }

            public object get_Property(string bstrPropertyName)
            {
                object value;
                return m_ExtendedProperties.TryGetValue(bstrPropertyName, out value) ? value : null;
            }

            public void set_Property(string bstrPropertyName, ref object pValue)
            {
                m_ExtendedProperties[bstrPropertyName] = pValue;
            }
        }
    }
}
