/*
 * Hosts one RDP ActiveX client that fills the control, and exposes its settings as typed
 * properties that read from and write to the client's settings objects, most writes going through
 * Apply. The constructor forwards the client's events with this control as sender and creates the
 * ExtendedSettings indexer, which reaches the same client. Some values live only here: the start
 * program fields, whose combination ApplyStartProgram pushes to the client, the gateway usage
 * choice and PluginsEnabled. Drive lists and key input are translated into calls on the client's
 * drive collection and scan-code input, and HandleWindowMessages rescans drives when the host
 * passes it a device-change message.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using AxMSTSCLib;
using MSTSCLib;

namespace PlugInRDP.RDPControl
{
    /// <summary>
    /// Wraps the RDP client ActiveX control: keeps the session settings in the control's settings
    /// objects, connects and disconnects, sends keys and hands the control's events on. Errors raised
    /// by the control while a setting is applied or a connect starts are dropped unless
    /// ThrowReflectionErrors is set.
    /// </summary>
    public class RdpControl : UserControl
    {
        /// <summary>
        /// The Windows device-change message; HandleWindowMessages rescans drives only when it sees
        /// this value.
        /// </summary>
        private const int WM_DEVICECHANGE = 0x0219;
        // Bits of the performance flags: a set "disable" bit turns the feature off.
        private const int PERF_DISABLE_WALLPAPER = 0x1;
        private const int PERF_DISABLE_FULLWINDOWDRAG = 0x2;
        private const int PERF_DISABLE_THEMING = 0x8;
        private const int PERF_ENABLE_FONT_SMOOTHING = 0x80;
        private const int PERF_ENABLE_DESKTOP_COMPOSITION = 0x100;
        // Keyboard scan codes sent to the remote session.
        private const int SCAN_CTRL = 0x1D;
        private const int SCAN_ALT = 0x38;
        private const int SCAN_DELETE = 0x53;
        private const int SCAN_RETURN = 0x1C;
        private const int SCAN_SHIFT = 0x2A;

        /// <summary>
        /// The single hosted client; every property, action and ExtendedSettings reach it through
        /// this field.
        /// </summary>
        private readonly AxMsRdpClient9NotSafeForScripting m_Client;
        /// <summary>
        /// The start program values are kept here because the client only ever receives them
        /// combined with the enabled flag.
        /// </summary>
        private string m_StartProgramPath;
        private string m_StartProgramWorkingDirectory;
        private bool m_StartProgramEnabled;
        /// <summary>
        /// Starts at DoNotUse, so the getter reports that until the setter runs; the client's own
        /// value is never read back.
        /// </summary>
        private TSGUsageMethod m_TSGatewayUsageMethod = TSGUsageMethod.DoNotUse;

        public class OnDisconnectedEventArgs : EventArgs
        {
            public int DisconnectReason;
        }

        public class OnFatalErrorEventArgs : EventArgs
        {
            public int ErrorCode;
        }

        public delegate void OnDisconnectedEventHandler(object sender, OnDisconnectedEventArgs e);
        public delegate void OnFatalErrorEventHandler(object sender, OnFatalErrorEventArgs e);
        /// <summary>Answers whether the control may close.</summary>
        public delegate bool OnConfirmCloseEventHandler(object sender, EventArgs e);

        public event EventHandler OnConnected;
        public event EventHandler OnLoginComplete;
        public event EventHandler OnRequestContainerMinimize;
        public event OnDisconnectedEventHandler OnDisconnected;
        public event OnFatalErrorEventHandler OnFatalError;
        public event OnConfirmCloseEventHandler OnConfirmClose;

        // The numbers are those of the client's settings.
        public enum AuthenticationLevelMode { NoAuth = 0, RequireAuth = 1, AttemptAuth = 2 }
        public enum ClientSpec { FullMode = 0, ThinClientMode = 1, SmallCacheMode = 2 }
        public enum ColorDepthBit { Bit8 = 8, Bit15 = 15, Bit16 = 16, Bit24 = 24, Bit32 = 32 }
        public enum ConnectionType { Lan = 6, AutoDetect = 7 }
        public enum KeyboardMode { ApplyLocally = 0, ApplyRemote = 1, OnlyInFullScreen = 2 }
        public enum RemoteAudioPlaybackMode { Redirect = 0, PlayOnServer = 1, None = 2 }
        public enum RemoteAudioRecordingMode { RecordFromThisComputer = 0, DoNotRecord = 1 }
        // The first three follow the stored gateway usage types.
        public enum TSGUsageMethod { AutoDetect = 0, UseThese = 1, DoNotUse = 2, UseTheseBypassLocal = 3 }
        public enum TSGProfileUsageMethod { Default = 0, Explicit = 1 }
        public enum TSGCredMode { UserPass = 0, SmartCard = 1, Auto = 4 }

        public RdpControl()
        {
            m_Client = new AxMsRdpClient9NotSafeForScripting();
            m_Client.Dock = DockStyle.Fill;
            m_Client.OnConnected += (s, e) => OnConnected?.Invoke(this, e);
            m_Client.OnLoginComplete += (s, e) => OnLoginComplete?.Invoke(this, e);
            m_Client.OnRequestContainerMinimize += (s, e) => OnRequestContainerMinimize?.Invoke(this, e);
            // The disconnect reason and error code are copied into this control's own event args,
            // so subscribers need no reference to the ActiveX event types.
            m_Client.OnDisconnected += (s, e) => OnDisconnected?.Invoke(this, new OnDisconnectedEventArgs { DisconnectReason = e.discReason });
            m_Client.OnFatalError += (s, e) => OnFatalError?.Invoke(this, new OnFatalErrorEventArgs { ErrorCode = e.errorCode });
            // With no subscriber, closing is allowed. With several subscribers, the delegate call
            // returns the last handler's answer.
            m_Client.OnConfirmClose += (s, e) => e.pfAllowClose = OnConfirmClose == null || OnConfirmClose(this, EventArgs.Empty);
            Controls.Add(m_Client);
            // Created after the client exists, since the indexer reaches the client through this
            // owner.
            ExtendedSettings = new RdpExtendedSettings(this);
        }

        /// <summary>The version of the installed RDP client.</summary>
        public static Version Version
        {
            get
            {
                // A throwaway client is created and disposed on every read, only to query its
                // version string.
                using (AxMsRdpClient9NotSafeForScripting client = new AxMsRdpClient9NotSafeForScripting())
                {
                    return new Version(client.Version);
                }
            }
        }

        /// <summary>Network level authentication (CredSSP) came with client version 6.0.</summary>
        public static bool SupportsNLA
        {
            // Each read builds a new client through Version, so frequent checks pay that cost each
            // time.
            get { return Version >= new Version(6, 0); }
        }

        public bool ThrowReflectionErrors { get; set; }

        private IMsRdpClientAdvancedSettings8 Advanced
        {
            // AdvancedSettings9 is used through IMsRdpClientAdvancedSettings8, which covers every
            // member read below.
            get { return m_Client.AdvancedSettings9; }
        }

        private IMsRdpClientNonScriptable5 Ocx
        {
            // Fetches and casts the underlying client object on every access rather than caching
            // it.
            get { return (IMsRdpClientNonScriptable5)m_Client.GetOcx(); }
        }

        /// <summary>Runs a call into the client; its error is thrown only when ThrowReflectionErrors is set.</summary>
        private void Apply(Action action)
        {
            try
            {
                action();
            }
            catch (Exception)
            {
                if (ThrowReflectionErrors)
                {
                    throw;
                }
            }
        }

        #region session settings

        /// <summary>
        /// Setters wrap the client call in Apply, so a rejected value is dropped silently unless
        /// ThrowReflectionErrors is set. Getters, and the ConnectingText and DisconnectedText
        /// setters, call the client directly and let errors through.
        /// </summary>
        public string Hostname { get { return m_Client.Server; } set { Apply(() => m_Client.Server = value); } }
        public int Port { get { return Advanced.RDPPort; } set { Apply(() => Advanced.RDPPort = value); } }
        public string Username { get { return m_Client.UserName; } set { Apply(() => m_Client.UserName = value); } }
        public string Domain { get { return m_Client.Domain; } set { Apply(() => m_Client.Domain = value); } }
        /// <summary>
        /// Write-only: the password is never read back from the client.
        /// </summary>
        public string Password { set { Apply(() => Advanced.ClearTextPassword = value); } }
        public bool PromptForCredentials { get { return Ocx.PromptForCredentials; } set { Apply(() => Ocx.PromptForCredentials = value); } }
        public string ConnectingText { get { return m_Client.ConnectingText; } set { m_Client.ConnectingText = value; } }
        public string DisconnectedText { get { return m_Client.DisconnectedText; } set { m_Client.DisconnectedText = value; } }
        public bool SmartSize { get { return Advanced.SmartSizing; } set { Apply(() => Advanced.SmartSizing = value); } }
        public bool Fullscreen { get { return m_Client.FullScreen; } set { Apply(() => m_Client.FullScreen = value); } }
        /// <summary>
        /// The client stores this as an int: any non-zero value reads as true, and true is written
        /// as 1.
        /// </summary>
        public bool HandleAsFullscreen { get { return Advanced.ContainerHandledFullScreen != 0; } set { Apply(() => Advanced.ContainerHandledFullScreen = value ? 1 : 0); } }
        public int DesktopWidth { get { return m_Client.DesktopWidth; } set { Apply(() => m_Client.DesktopWidth = value); } }
        public int DesktopHeight { get { return m_Client.DesktopHeight; } set { Apply(() => m_Client.DesktopHeight = value); } }
        /// <summary>
        /// Only a Connected value of 1 counts; any other value gives false.
        /// </summary>
        public bool IsConnected { get { return m_Client.Connected == 1; } }
        public bool PinConnectionBar { get { return Advanced.PinConnectionBar; } set { Apply(() => Advanced.PinConnectionBar = value); } }
        public bool DisplayConnectionBar { get { return Advanced.DisplayConnectionBar; } set { Apply(() => Advanced.DisplayConnectionBar = value); } }
        public bool DisableConnectionBar { get { return Ocx.DisableConnectionBar; } set { Apply(() => Ocx.DisableConnectionBar = value); } }
        /// <summary>Kept as chosen; the client is given no list of plug-in DLLs.</summary>
        public bool PluginsEnabled { get; set; }
        public int Compress { get { return Advanced.Compress; } set { Apply(() => Advanced.Compress = value); } }
        public bool UseMultiMon { get { return Ocx.UseMultimon; } set { Apply(() => Ocx.UseMultimon = value); } }
        public bool ConnectToConsole { get { return Advanced.ConnectToAdministerServer; } set { Apply(() => Advanced.ConnectToAdministerServer = value); } }
        /// <summary>
        /// Cast straight between the enum and the client's number, so the enum values must stay 0,
        /// 1 and 2.
        /// </summary>
        public AuthenticationLevelMode AuthenticationLevel { get { return (AuthenticationLevelMode)Advanced.AuthenticationLevel; } set { Apply(() => Advanced.AuthenticationLevel = (uint)value); } }
        public string AuthenticationServiceClass { get { return Advanced.AuthenticationServiceClass; } set { Apply(() => Advanced.AuthenticationServiceClass = value); } }
        public bool NLAEnabled { get { return Ocx.EnableCredSspSupport; } set { Apply(() => Ocx.EnableCredSspSupport = value); } }
        public bool NegotiateSecurityLayer { get { return Ocx.NegotiateSecurityLayer; } set { Apply(() => Ocx.NegotiateSecurityLayer = value); } }
        public string PCB { get { return Advanced.PCB; } set { Apply(() => Advanced.PCB = value); } }
        public bool RelativeMouseMode { get { return Advanced.RelativeMouseMode; } set { Apply(() => Advanced.RelativeMouseMode = value); } }
        public int MaxReconnectAttempts { get { return Advanced.MaxReconnectAttempts; } set { Apply(() => Advanced.MaxReconnectAttempts = value); } }
        public int MinInputSendInterval { get { return Advanced.MinInputSendInterval; } set { Apply(() => Advanced.MinInputSendInterval = value); } }
        public bool AutoReconnectEnabled { get { return Advanced.EnableAutoReconnect; } set { Apply(() => Advanced.EnableAutoReconnect = value); } }
        /// <summary>
        /// Converted by number through the library's own ClientSpec enum, relying on both enums
        /// using the same numbers.
        /// </summary>
        public ClientSpec ClientProtocolSpec { get { return (ClientSpec)Advanced.ClientProtocolSpec; } set { Apply(() => Advanced.ClientProtocolSpec = (MSTSCLib.ClientSpec)value); } }
        public string LoadBalanceInfo { get { return Advanced.LoadBalanceInfo; } set { Apply(() => Advanced.LoadBalanceInfo = value); } }
        public RdpExtendedSettings ExtendedSettings { get; private set; }

        #endregion

        #region redirection and display

        public bool RedirectClipboard { get { return Advanced.RedirectClipboard; } set { Apply(() => Advanced.RedirectClipboard = value); } }
        /// <summary>
        /// These redirection flags are ints on the client, with the same mapping: non-zero reads as
        /// true and true writes 1.
        /// </summary>
        public bool RedirectPrinters { get { return Advanced.RedirectPrinters != 0; } set { Apply(() => Advanced.RedirectPrinters = value ? 1 : 0); } }
        public bool RedirectPorts { get { return Advanced.RedirectPorts != 0; } set { Apply(() => Advanced.RedirectPorts = value ? 1 : 0); } }
        public bool RedirectSmartCards { get { return Advanced.RedirectSmartCards != 0; } set { Apply(() => Advanced.RedirectSmartCards = value ? 1 : 0); } }
        public bool RedirectDrives { get { return Advanced.RedirectDrives != 0; } set { Apply(() => Advanced.RedirectDrives = value ? 1 : 0); } }
        public bool RedirectDrivesDynamically { get { return Ocx.RedirectDynamicDrives; } set { Apply(() => Ocx.RedirectDynamicDrives = value); } }
        public bool RedirectPnpDevices { get { return Advanced.RedirectDevices; } set { Apply(() => Advanced.RedirectDevices = value); } }
        public bool RedirectPnpDevicesDynamically { get { return Ocx.RedirectDynamicDevices; } set { Apply(() => Ocx.RedirectDynamicDevices = value); } }
        /// <summary>
        /// The keyboard hook and audio modes live in SecuredSettings3 and are cast to and from int
        /// by their enum numbers.
        /// </summary>
        public KeyboardMode RedirectKeys { get { return (KeyboardMode)m_Client.SecuredSettings3.KeyboardHookMode; } set { Apply(() => m_Client.SecuredSettings3.KeyboardHookMode = (int)value); } }
        public RemoteAudioPlaybackMode RedirectAudio { get { return (RemoteAudioPlaybackMode)m_Client.SecuredSettings3.AudioRedirectionMode; } set { Apply(() => m_Client.SecuredSettings3.AudioRedirectionMode = (int)value); } }
        public RemoteAudioRecordingMode RedirectAudioRecording
        {
            // The client keeps only on or off for recording, so RecordFromThisComputer maps to
            // true and DoNotRecord to false.
            get { return Advanced.AudioCaptureRedirectionMode ? RemoteAudioRecordingMode.RecordFromThisComputer : RemoteAudioRecordingMode.DoNotRecord; }
            set { Apply(() => Advanced.AudioCaptureRedirectionMode = value == RemoteAudioRecordingMode.RecordFromThisComputer); }
        }
        public bool RedirectDirectX { get { return Advanced.RedirectDirectX; } set { Apply(() => Advanced.RedirectDirectX = value); } }
        /// <summary>
        /// Only Lan (6) and AutoDetect (7) are named; any other number the client holds comes back
        /// as an unnamed enum value.
        /// </summary>
        public ConnectionType NetworkConnectionType { get { return (ConnectionType)Advanced.NetworkConnectionType; } set { Apply(() => Advanced.NetworkConnectionType = (uint)value); } }
        public ColorDepthBit ColorDepth { get { return (ColorDepthBit)m_Client.ColorDepth; } set { Apply(() => m_Client.ColorDepth = (int)value); } }
        public bool UseBitmapCaching { get { return Advanced.BitmapPersistence != 0; } set { Apply(() => Advanced.BitmapPersistence = value ? 1 : 0); } }

        /// <summary>The start program is handed to the client only while it is enabled.</summary>
        public string StartProgramPath { get { return m_StartProgramPath; } set { m_StartProgramPath = value; ApplyStartProgram(); } }
        public string StartProgramWorkingDirectory { get { return m_StartProgramWorkingDirectory; } set { m_StartProgramWorkingDirectory = value; ApplyStartProgram(); } }
        public bool StartProgramEnabled { get { return m_StartProgramEnabled; } set { m_StartProgramEnabled = value; ApplyStartProgram(); } }

        /// <summary>
        /// Called by all three setters, so the order of setting them does not matter. For example,
        /// setting a path while disabled sends empty strings, and enabling later sends the stored
        /// path and directory.
        /// </summary>
        private void ApplyStartProgram()
        {
            Apply(() =>
            {
                m_Client.SecuredSettings3.StartProgram = m_StartProgramEnabled ? m_StartProgramPath : string.Empty;
                m_Client.SecuredSettings3.WorkDir = m_StartProgramEnabled ? m_StartProgramWorkingDirectory : string.Empty;
            });
        }

        /// <summary>
        /// The wallpaper, drag and theme bits mean "disable", so those values are inverted on read
        /// and write; font smoothing and composition use their bits directly.
        /// </summary>
        public bool DisplayDesktopBackground { get { return !HasPerformanceFlag(PERF_DISABLE_WALLPAPER); } set { SetPerformanceFlag(PERF_DISABLE_WALLPAPER, !value); } }
        public bool DisplayWindowDrag { get { return !HasPerformanceFlag(PERF_DISABLE_FULLWINDOWDRAG); } set { SetPerformanceFlag(PERF_DISABLE_FULLWINDOWDRAG, !value); } }
        public bool DisplayThemes { get { return !HasPerformanceFlag(PERF_DISABLE_THEMING); } set { SetPerformanceFlag(PERF_DISABLE_THEMING, !value); } }
        public bool FontSmoothingEnabled { get { return HasPerformanceFlag(PERF_ENABLE_FONT_SMOOTHING); } set { SetPerformanceFlag(PERF_ENABLE_FONT_SMOOTHING, value); } }
        public bool DisplayDesktopComposition { get { return HasPerformanceFlag(PERF_ENABLE_DESKTOP_COMPOSITION); } set { SetPerformanceFlag(PERF_ENABLE_DESKTOP_COMPOSITION, value); } }

        private bool HasPerformanceFlag(int flag)
        {
            return (Advanced.PerformanceFlags & flag) != 0;
        }

        private void SetPerformanceFlag(int flag, bool on)
        {
            // Read-modify-write keeps the other bits. With flags 0x1, hiding themes sets 0x8,
            // giving 0x9; showing the wallpaper then clears 0x1, leaving 0x8.
            Apply(() => Advanced.PerformanceFlags = on ? Advanced.PerformanceFlags | flag : Advanced.PerformanceFlags & ~flag);
        }

        #endregion

        #region gateway

        /// <summary>Kept as set; the client gets the matching gateway usage number.</summary>
        public TSGUsageMethod TSGatewayUsageMethod
        {
            get { return m_TSGatewayUsageMethod; }
            set
            {
                // Stored before the client call, so the getter returns the new value even when
                // Apply drops the client's error.
                m_TSGatewayUsageMethod = value;
                // Client numbers: 0 no gateway, 1 always, 2 bypass for local addresses, 3 detect.
                uint method = value == TSGUsageMethod.UseThese ? 1u : value == TSGUsageMethod.UseTheseBypassLocal ? 2u : value == TSGUsageMethod.AutoDetect ? 3u : 0u;
                Apply(() => m_Client.TransportSettings4.GatewayUsageMethod = method);
            }
        }
        /// <summary>
        /// Profile usage and credential source are cast by number in both directions; TSGCredMode's
        /// Auto is 4.
        /// </summary>
        public TSGProfileUsageMethod TSGatewayProfileUsageMethod { get { return (TSGProfileUsageMethod)m_Client.TransportSettings4.GatewayProfileUsageMethod; } set { Apply(() => m_Client.TransportSettings4.GatewayProfileUsageMethod = (uint)value); } }
        public string TSGatewayHostname { get { return m_Client.TransportSettings4.GatewayHostname; } set { Apply(() => m_Client.TransportSettings4.GatewayHostname = value); } }
        public TSGCredMode TSGatewayCredentialMode { get { return (TSGCredMode)m_Client.TransportSettings4.GatewayCredsSource; } set { Apply(() => m_Client.TransportSettings4.GatewayCredsSource = (uint)value); } }
        /// <summary>
        /// Sharing is a uint on the client: non-zero reads as true, and true writes 1u.
        /// </summary>
        public bool TSGatewayCredentialSharing { get { return m_Client.TransportSettings4.GatewayCredSharing != 0; } set { Apply(() => m_Client.TransportSettings4.GatewayCredSharing = value ? 1u : 0u); } }
        public string TSGatewayUsername { get { return m_Client.TransportSettings4.GatewayUsername; } set { Apply(() => m_Client.TransportSettings4.GatewayUsername = value); } }
        public string TSGatewayDomain { get { return m_Client.TransportSettings4.GatewayDomain; } set { Apply(() => m_Client.TransportSettings4.GatewayDomain = value); } }
        public string TSGatewayPassword { set { Apply(() => m_Client.TransportSettings4.GatewayPassword = value); } }

        #endregion

        #region drives

        /// <summary>The drives of this computer that the client can redirect, in the client's order.</summary>
        public List<RdpDrive> RdpDrives
        {
            get
            {
                // Built fresh on each read from the client's collection; each RdpDrive gets the
                // client's name, its current redirection state and its index i.
                List<RdpDrive> drives = new List<RdpDrive>();
                IMsRdpDriveCollection collection = Ocx.DriveCollection;
                for (uint i = 0; i < collection.DriveCount; i++)
                {
                    IMsRdpDrive drive = collection.get_DriveByIndex(i);
                    drives.Add(new RdpDrive(drive.Name, drive.RedirectionState, (int)i));
                }
                return drives;
            }
        }

        /// <summary>
        /// An empty list leaves the drives to RedirectDrives. Otherwise only the listed drives marked
        /// for redirection are redirected, matched by name.
        /// </summary>
        public void SetRdpDrives(List<RdpDrive> drives)
        {
            // A null or empty list returns before touching the client, so RedirectDrives stays as
            // it was.
            if (drives == null || drives.Count == 0)
            {
                return;
            }
            Apply(() =>
            {
                // All-drive redirection is switched off first, so only the per-drive states set
                // below decide what is redirected.
                Advanced.RedirectDrives = 0;
                IMsRdpDriveCollection collection = Ocx.DriveCollection;
                for (uint i = 0; i < collection.DriveCount; i++)
                {
                    IMsRdpDrive drive = collection.get_DriveByIndex(i);
                    // NUL characters are removed from the client's name before the exact,
                    // case-sensitive comparison with the listed names.
                    string name = drive.Name.Replace("\0", string.Empty);
                    // Every drive in the client's collection is written. One absent from the list,
                    // or listed with Redirect false, is turned off; listed names the client lacks
                    // are ignored.
                    drive.RedirectionState = drives.Exists(d => d.Redirect && d.Name == name);
                }
            });
        }

        /// <summary>A device change makes the client look for drives plugged in since.</summary>
        public void HandleWindowMessages(ref Message m)
        {
            // The host must forward its window messages here; any other message is ignored.
            if (m.Msg == WM_DEVICECHANGE)
            {
                // RescanDrives is passed false, and its errors go through Apply like the setters'
                // errors.
                Apply(() => Ocx.DriveCollection.RescanDrives(false));
            }
        }

        #endregion

        #region actions

        public void Connect()
        {
            // Connect and Disconnect also go through Apply, so a failing call has no visible
            // effect unless ThrowReflectionErrors is set; the outcome arrives through the
            // forwarded events.
            Apply(() => m_Client.Connect());
        }

        public void Disconnect()
        {
            Apply(() => m_Client.Disconnect());
        }

        public void ActivateRdpControl()
        {
            m_Client.Focus();
        }

        public void SendCtrlAltDel()
        {
            // Sent as one sequence, so Ctrl and Alt are still down when Delete is pressed.
            SendScanCodes(new[] { SCAN_CTRL, SCAN_ALT, SCAN_DELETE });
        }

        public void SendReturn()
        {
            SendScanCodes(new[] { SCAN_RETURN });
        }

        /// <summary>
        /// Keys as recorded on the logon page: key codes separated by ';' (e.g. "9;65;13"), each
        /// pressed and released in turn; "&lt;SHIFT&gt;" presses Shift. Codes without a key of their
        /// own are skipped.
        /// </summary>
        public void SendCustomKeys(string keys)
        {
            if (string.IsNullOrEmpty(keys))
            {
                return;
            }
            foreach (string key in keys.Split(';'))
            {
                int code;
                // Each entry is trimmed. <SHIFT> maps to the Shift scan code, a number is
                // converted by ScanCodeOfKey, and any other text gives 0 and is skipped. For
                // example, "9;65;13" sends Tab 0x0F, A 0x1E and Return 0x1C.
                int scanCode = key.Trim() == "<SHIFT>" ? SCAN_SHIFT : int.TryParse(key.Trim(), out code) ? ScanCodeOfKey(code) : 0;
                if (scanCode != 0)
                {
                    // Each entry becomes its own press-and-release pair, sent before the next
                    // entry is read.
                    SendScanCodes(new[] { scanCode });
                }
            }
        }

        /// <summary>Presses the keys in order and releases them in reverse order.</summary>
        private void SendScanCodes(int[] scanCodes)
        {
            // There are two events per key: the first half holds the presses in order and the
            // second half the releases, mirrored. For Ctrl, Alt, Delete the count is 6, keyData is
            // 1D 38 53 53 38 1D, and keyUp is false three times, then true three times.
            int count = scanCodes.Length * 2;
            bool[] keyUp = new bool[count];
            int[] keyData = new int[count];
            for (int i = 0; i < scanCodes.Length; i++)
            {
                keyData[i] = scanCodes[i];
                keyData[count - 1 - i] = scanCodes[i];
                keyUp[count - 1 - i] = true;
            }
            Apply(() => Ocx.SendKeys(count, keyUp, keyData));
        }

        /// <summary>The scan code of a key code (US layout): digits, letters, F1-F10 and a few others; 0 if none.</summary>
        private static int ScanCodeOfKey(int keyCode)
        {
            const string digits = "1234567890", top = "QWERTYUIOP", middle = "ASDFGHJKL", bottom = "ZXCVBNM";
            // The key code is read as a character, so only uppercase letter codes 65 to 90 and
            // digit codes 48 to 57 match the strings; lowercase codes do not.
            char c = (char)keyCode;
            // Each string lists one keyboard row in order, and the index is added to that row's
            // first scan code: '1' gives 0x02, '0' gives 0x0B, 'Q' 0x10, 'A' 0x1E and 'Z' 0x2C.
            if (digits.IndexOf(c) >= 0) return 0x02 + digits.IndexOf(c);
            if (top.IndexOf(c) >= 0) return 0x10 + top.IndexOf(c);
            if (middle.IndexOf(c) >= 0) return 0x1E + middle.IndexOf(c);
            if (bottom.IndexOf(c) >= 0) return 0x2C + bottom.IndexOf(c);
            // F1 to F10 have consecutive scan codes from 0x3B, so F5 (Keys value 116) gives 0x3F.
            // F11 and F12 fall through to the switch and give 0.
            if (keyCode >= (int)Keys.F1 && keyCode <= (int)Keys.F10) return 0x3B + keyCode - (int)Keys.F1;
            switch ((Keys)keyCode)
            {
                case Keys.Escape: return 0x01;
                case Keys.Back: return 0x0E;
                case Keys.Tab: return 0x0F;
                case Keys.Return: return SCAN_RETURN;
                case Keys.Space: return 0x39;
                default: return 0;
            }
        }

        public string GetDisconnectErrorDescription(int reason)
        {
            // The reason is passed as a uint with 0 as the second argument, and the text the
            // client returns is passed on unchanged.
            return m_Client.GetErrorDescription((uint)reason, 0);
        }

        /// <summary>The text of a fatal error code of the client; empty for codes it does not name.</summary>
        public string GetFatalErrorDescription(int errorCode)
        {
            // Numbers between the listed ones, such as 8 or 99, fall to the default and give an
            // empty string.
            switch (errorCode)
            {
                case 0: return "An unknown error has occurred.";
                case 1: return "Internal error code 1.";
                case 2: return "An out-of-memory error has occurred.";
                case 3: return "A window-creation error has occurred.";
                case 4: return "Internal error code 2.";
                case 5: return "Internal error code 3. This is not a valid state.";
                case 6: return "Internal error code 4.";
                case 7: return "An unrecoverable error has occurred during client connection.";
                case 100: return "Winsock initialization error.";
                default: return string.Empty;
            }
        }

        public Rectangle GetRemoteMonitorBounds()
        {
            int left, top, right, bottom;
            // The client fills in the four edges, and FromLTRB makes width right minus left: 0, 0,
            // 3840, 1080 gives 3840 by 1080.
            Ocx.GetRemoteMonitorsBoundingBox(out left, out top, out right, out bottom);
            return Rectangle.FromLTRB(left, top, right, bottom);
        }

        #endregion

        /// <summary>The client's extended settings by name, e.g. Property["RestrictedLogon"] = true.</summary>
        public class RdpExtendedSettings
        {
            private readonly RdpControl m_Owner;

            internal RdpExtendedSettings(RdpControl owner)
            {
                m_Owner = owner;
            }

            /// <summary>
            /// Returns the same object, so settings["x"] and settings.Property["x"] reach one
            /// indexer.
            /// </summary>
            public RdpExtendedSettings Property
            {
                get { return this; }
            }

            public object this[string name]
            {
                // Reads fetch the client object each time and are not wrapped, so an error for a
                // bad name propagates. Writes go through the owner's Apply and pass the value by
                // ref, as the interface call requires.
                get { return ((IMsRdpExtendedSettings)m_Owner.m_Client.GetOcx()).get_Property(name); }
                set { m_Owner.Apply(() => ((IMsRdpExtendedSettings)m_Owner.m_Client.GetOcx()).set_Property(name, ref value)); }
            }
        }
    }
}
