// Stand-in for the RDP client ActiveX type library (MSTSCLib): the objects that keep the settings given to the control.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace MSTSCLib
{
    /// <summary>
    /// Each property only keeps the value it is given, at any time. The real control rejects
    /// changes to many of these settings while a connection is up.
    /// </summary>
    internal class MsRdpClientAdvancedSettings : IMsRdpClientAdvancedSettings8
    {
        public int RDPPort { get; set; } = 3389;
        public bool SmartSizing { get; set; }
        public string ClearTextPassword { get; set; }
        public int Compress { get; set; } = 1;
        public int BitmapPersistence { get; set; } = 1;
        public int PerformanceFlags { get; set; }
        public int RedirectDrives { get; set; }
        public int RedirectPrinters { get; set; }
        public int RedirectPorts { get; set; }
        public int RedirectSmartCards { get; set; }
        public bool RedirectClipboard { get; set; } = true;
        public bool RedirectDevices { get; set; }
        public bool RedirectDirectX { get; set; }
        public bool AudioCaptureRedirectionMode { get; set; }
        public uint AuthenticationLevel { get; set; }
        public string AuthenticationServiceClass { get; set; }
        public string PCB { get; set; }
        public string LoadBalanceInfo { get; set; }
        public string PluginDlls { get; set; }
        public bool ConnectToAdministerServer { get; set; }
        public bool EnableAutoReconnect { get; set; } = true;
        public int MaxReconnectAttempts { get; set; } = 20;
        public int MinInputSendInterval { get; set; }
        public bool DisplayConnectionBar { get; set; } = true;
        public bool PinConnectionBar { get; set; } = true;
        public int ContainerHandledFullScreen { get; set; }
        public uint NetworkConnectionType { get; set; }
        public ClientSpec ClientProtocolSpec { get; set; }
        public bool RelativeMouseMode { get; set; }
    }

    internal class MsRdpClientSecuredSettings : IMsRdpClientSecuredSettings2
    {
        public string StartProgram { get; set; }
        public string WorkDir { get; set; }
        public int KeyboardHookMode { get; set; } = 2;
        public int AudioRedirectionMode { get; set; }
    }

    internal class MsRdpClientTransportSettings : IMsRdpClientTransportSettings4
    {
        public string GatewayHostname { get; set; }
        public uint GatewayUsageMethod { get; set; }
        public uint GatewayProfileUsageMethod { get; set; }
        public uint GatewayCredsSource { get; set; }
        public uint GatewayCredSharing { get; set; }
        public string GatewayUsername { get; set; }
        public string GatewayDomain { get; set; }
        public string GatewayPassword { get; set; }
    }

    /// <summary>
    /// Drives of this machine that can be redirected: the ready local, removable, network and
    /// optical drives, as the file system reports them.
    /// </summary>
    internal class MsRdpDriveCollection : IMsRdpDriveCollection
    {
        private List<MsRdpDrive> m_Drives = new List<MsRdpDrive>();

        public MsRdpDriveCollection()
        {
            RescanDrives(true);
        }

        public uint DriveCount
        {
            get { return (uint)m_Drives.Count; }
        }

        public IMsRdpDrive get_DriveByIndex(uint index)
        {
            return m_Drives[(int)index];
        }

        public void RescanDrives(bool vbInvalidateExisting)
        {
            List<MsRdpDrive> found = new List<MsRdpDrive>();
            foreach (DriveInfo info in DriveInfo.GetDrives())
            {
                if (info.DriveType != DriveType.Fixed && info.DriveType != DriveType.Removable
                    && info.DriveType != DriveType.Network && info.DriveType != DriveType.CDRom)
                {
                    continue;
                }
                MsRdpDrive old = m_Drives.FirstOrDefault(d => d.Name == info.Name);
                // Unless the old entries are invalidated, a drive keeps the redirection state it had.
                found.Add(old != null && !vbInvalidateExisting ? old : new MsRdpDrive(info.Name));
            }
            m_Drives = found;
        }
    }

    internal class MsRdpDrive : IMsRdpDrive
    {
        public MsRdpDrive(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
        public bool RedirectionState { get; set; }
    }
}
