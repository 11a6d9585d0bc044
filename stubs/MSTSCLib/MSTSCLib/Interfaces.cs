// Stand-in for the RDP client ActiveX type library (MSTSCLib): the settings interfaces and enums the wrapper sets and reads.
namespace MSTSCLib
{
    public enum ClientSpec
    {
        FullMode = 0,
        ThinClientMode = 1,
        SmallCacheMode = 2
    }

    public enum ControlCloseStatus
    {
        controlCloseCanProceed = 0,
        controlCloseWaitForEvents = 1
    }

    public interface IMsRdpClientAdvancedSettings8
    {
        int RDPPort { get; set; }
        bool SmartSizing { get; set; }
        string ClearTextPassword { get; set; }
        int Compress { get; set; }
        int BitmapPersistence { get; set; }
        int PerformanceFlags { get; set; }
        int RedirectDrives { get; set; }
        int RedirectPrinters { get; set; }
        int RedirectPorts { get; set; }
        int RedirectSmartCards { get; set; }
        bool RedirectClipboard { get; set; }
        bool RedirectDevices { get; set; }
        bool RedirectDirectX { get; set; }
        bool AudioCaptureRedirectionMode { get; set; }
        uint AuthenticationLevel { get; set; }
        string AuthenticationServiceClass { get; set; }
        string PCB { get; set; }
        string LoadBalanceInfo { get; set; }
        string PluginDlls { get; set; }
        bool ConnectToAdministerServer { get; set; }
        bool EnableAutoReconnect { get; set; }
        int MaxReconnectAttempts { get; set; }
        int MinInputSendInterval { get; set; }
        bool DisplayConnectionBar { get; set; }
        bool PinConnectionBar { get; set; }
        int ContainerHandledFullScreen { get; set; }
        uint NetworkConnectionType { get; set; }
        ClientSpec ClientProtocolSpec { get; set; }
        bool RelativeMouseMode { get; set; }
    }

    public interface IMsRdpClientSecuredSettings2
    {
        string StartProgram { get; set; }
        string WorkDir { get; set; }
        int KeyboardHookMode { get; set; }
        int AudioRedirectionMode { get; set; }
    }

    public interface IMsRdpClientTransportSettings4
    {
        string GatewayHostname { get; set; }
        uint GatewayUsageMethod { get; set; }
        uint GatewayProfileUsageMethod { get; set; }
        uint GatewayCredsSource { get; set; }
        uint GatewayCredSharing { get; set; }
        string GatewayUsername { get; set; }
        string GatewayDomain { get; set; }
        string GatewayPassword { get; set; }
    }

    /// <summary>
    /// The members of the control's object (GetOcx) that scripts cannot reach: credentials prompt,
    /// security layer, dynamic redirection, monitors, the local drives and sending keys.
    /// </summary>
    public interface IMsRdpClientNonScriptable5
    {
        bool PromptForCredentials { get; set; }
        bool EnableCredSspSupport { get; set; }
        bool NegotiateSecurityLayer { get; set; }
        bool RedirectDynamicDrives { get; set; }
        bool RedirectDynamicDevices { get; set; }
        bool DisableConnectionBar { get; set; }
        bool UseMultimon { get; set; }
        uint RemoteMonitorCount { get; }
        void GetRemoteMonitorsBoundingBox(out int pLeft, out int pTop, out int pRight, out int pBottom);
        IMsRdpDriveCollection DriveCollection { get; }
        /// <summary>
        /// Whole arrays are passed here; the real interop declares the key-up and key-data
        /// arguments as ref bool and ref int, so callers there pass the first element of each
        /// array.
        /// </summary>
        void SendKeys(int numKeys, bool[] pbArrayKeyUp, int[] plKeyData);
    }

    public interface IMsRdpDriveCollection
    {
        uint DriveCount { get; }
        IMsRdpDrive get_DriveByIndex(uint index);
        void RescanDrives(bool vbInvalidateExisting);
    }

    public interface IMsRdpDrive
    {
        string Name { get; }
        bool RedirectionState { get; set; }
    }

    public interface IMsRdpExtendedSettings
    {
        object get_Property(string bstrPropertyName);
        void set_Property(string bstrPropertyName, ref object pValue);
    }
}
