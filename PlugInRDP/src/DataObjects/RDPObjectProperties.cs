using CloudAdminAPI.Interfaces;
using PlugInRDP.RDPControl;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PlugInRDP.DataObjects
{
    #region RDPConnectionProperties

    /// <summary>
    /// Der eigentliche Teil betrifft die Verbindungseinstellungsdaten 
    /// </summary>
    [Serializable]
    public class RDPConnectionProperties : ICloneable, IMultiEditCustomizeProperties
    {
        /// <summary>
        /// Default is 3389, the standard RDP port. Only a multi-edit with the "RdpPort" tag copies
        /// another value over it.
        /// </summary>
        public int Port=3389;
        /// <summary>
        /// Der gezielt Adminvermittler /Port kann bestimmt werden
        /// </summary>
        public bool ConnectToConsole;
        /// <summary>
        /// Sollen mehrere Verbingungsversuche Durchgeführt werden wen eine Verbindung abbricht.
        /// </summary>
        public bool ReconnectIfConnectionDroped=true;
        /// <summary>
        /// Soll automatisch die beste Überrtragungsrate aushandeln.
        /// </summary>
        public bool Compression;
        /// <summary>
        /// Starts as SmallCacheMode, not FullMode, so a fresh object differs from one whose enum
        /// field was left at 0.
        /// </summary>
        public ClientSpec ClientProtocolSpec = ClientSpec.SmallCacheMode;
        public bool UseMultiMonitor;
        /// <summary>
        /// Defaults to AttemptAuth (2), not the zero value NoAuth, so a fresh object differs from a
        /// zero-filled one.
        /// </summary>
        public AuthenticationLevel Authentication= AuthenticationLevel.AttemptAuth;
        public bool DisableCredSSP;
        public bool PluginsEnabled;
        public bool RestrictedAdmin;
        /// <summary>
        /// Starts as an empty string, not null, because Equals calls LoadBalancerInfo.Equals on
        /// this instance.
        /// </summary>
        public string LoadBalancerInfo = string.Empty;

        /// <summary>
        /// The numbers are given explicitly, so reordering the members keeps each stored or
        /// compared value the same.
        /// </summary>
        public enum ClientSpec
        {
            FullMode = 0,
            ThinClientMode = 1,
            SmallCacheMode = 2
        }

        /// <summary>
        /// The numbers are given explicitly, so reordering the members keeps each stored or
        /// compared value the same.
        /// </summary>
        public enum AuthenticationLevel
        {
            NoAuth = 0,
            RequireAuth = 1,
            AttemptAuth = 2,
        }

        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPConnectionProperties"],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPConnectionProperties)) return false;

            RDPConnectionProperties d = (RDPConnectionProperties)obj;
            // All eleven fields must match. LoadBalancerInfo is compared ordinally and with case.
            return (Port.Equals(d.Port)  && UseMultiMonitor.Equals(d.UseMultiMonitor) &&
                    ReconnectIfConnectionDroped.Equals(d.ReconnectIfConnectionDroped) && DisableCredSSP.Equals(d.DisableCredSSP) &&
                    ConnectToConsole.Equals(d.ConnectToConsole) && Compression.Equals(d.Compression) &&
                    ClientProtocolSpec.Equals(d.ClientProtocolSpec) && Authentication.Equals(d.Authentication) &&
                    PluginsEnabled.Equals(d.PluginsEnabled) && RestrictedAdmin.Equals(d.RestrictedAdmin) &&
                    LoadBalancerInfo.Equals(d.LoadBalancerInfo));
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // This is a shallow copy. Value fields are copied, and the string is shared, which is
            // harmless because strings are immutable.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null, because
        /// Contains is called on it directly. Tags are matched exactly and with case, so renaming a
        /// tag string stops that field from being copied. The order of the checks does not matter,
        /// since each copies one independent field.
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPConnectionProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPConnectionProperties property = (RDPConnectionProperties)customizedProperties;

                if (multiEditTags.Contains("RdpPort"))
                    Port = property.Port;
                if (multiEditTags.Contains("RdpConnectConsole"))
                    ConnectToConsole = property.ConnectToConsole;
                if (multiEditTags.Contains("RdpReconnect"))
                    ReconnectIfConnectionDroped = property.ReconnectIfConnectionDroped;
                    // This check runs whether or not "RdpReconnect" matched. Only the next line
                    // belongs to it.
                    if (multiEditTags.Contains("RdpCompression"))
                    Compression = property.Compression;
                if (multiEditTags.Contains("RdpPluginDlls"))
                    PluginsEnabled = property.PluginsEnabled;
                if (multiEditTags.Contains("RdpMultiMonitor"))
                    UseMultiMonitor = property.UseMultiMonitor;

                if (multiEditTags.Contains("RdpAuthentication"))
                    Authentication = property.Authentication;
                if (multiEditTags.Contains("RdpDisableCredSSP"))
                    DisableCredSSP = property.DisableCredSSP;
                if (multiEditTags.Contains("RdpRestrictedAdmin"))
                    RestrictedAdmin = property.RestrictedAdmin;
                // The page tags this field "RdpClientProtocolSpec".
                if (multiEditTags.Contains("RdpClientProtocolSpec"))
                    ClientProtocolSpec = property.ClientProtocolSpec;
                if (multiEditTags.Contains("RdpLoadBalancerInfo"))
                    LoadBalancerInfo = property.LoadBalancerInfo;
            }
        }

    }
    #endregion

    #region RDPLocalResourcesProperties

    /// <summary>
    /// Der eigentliche Teil betrifft die Lokalenen Resourcen für Remotedesktop Windows Seite
    /// </summary>
    [Serializable]
    public class RDPLocalResourcesProperties : ICloneable, IMultiEditCustomizeProperties
    {
        #region Properties
        /// <summary>
        /// Der Drucker von der lokalen Maschine
        /// </summary>
        public bool Printer;   
        /// <summary>
        /// Am RDP Server kann man auch lokal Serielle Schnittstellen erreichen
        /// </summary>
        public bool Serial;            //Required, default - aus   
        /// <summary>
        /// The clipboard is redirected by default. The other device flags start as false.
        /// </summary>
        public bool ClipBoard = true;
        /// <summary>
        /// Definiert ob die Tastenkombination (z. B. ALT+TAB) auf dem Client oder auf dem Remotecomputer angewendet wird.
        /// </summary>
        public RDPKeyboardMode KeyboardMode = RDPKeyboardMode.OnlyInFullScreen;
        /// <summary>
        /// Ein klimatischer zugriff auf die Lokalen Kodübertragung im Host sind Floppy und CD-Rom Laufwerke auch vorhanden.
        /// </summary>
        public bool LocalDrives;
        /// <summary>
        /// Holt die selbt konfigurierten Drives ab
        /// </summary>
        public bool DynamicLocalDrives = true;
        /// <summary>
        /// Ist das Remotesystem auch fähig für ett Detection für Hot Plug and Play Geräte auf dem Client
        /// </summary>
        public bool PlugAndPlayDevices;    
        /// <summary>
        /// Man kann hiermit einen zugriff auf einen SmartCard haben.
        /// </summary>
        public bool SmartCard;          
        /// <summary>
        /// Definiert welche Tonausgabe von Remote ausgegeben wird
        /// </summary>
        public RDPRemoteAudioPlayback RemoteAudioPlayback;
        /// <summary>
        /// Definiert welche Tonausgabe von Remote ausgegeben wird
        /// </summary>
        public RDPRemoteAudioRecording RemoteAudioRecording = RDPRemoteAudioRecording.DoNotRecord;

        /// <summary>
        /// ccollection of all remote drives
        /// </summary>
        public List<RdpDrive> RdpDrives = new List<RdpDrive>();
        /// <summary>
        /// ccollection of all remote devices to use with redirection
        /// </summary>
        public List<RdpDevice> RdpDevices = new List<RdpDevice>();
        #endregion

        #region Enum Definition
        /// <summary>
        /// The numbers are given explicitly, so reordering the members keeps each stored or
        /// compared value the same.
        /// </summary>
        public enum RDPKeyboardMode
        {
            ApplyLocally = 0,
            ApplyRemote = 1,
            OnlyInFullScreen = 2
        }


        /// <summary>
        /// RDP Remote Audio Playback
        /// </summary>
        public enum RDPRemoteAudioPlayback
        {
            /// <summary>
            /// Redirect is 0, so a freshly created object plays audio through redirection unless a
            /// value is set.
            /// </summary>
            Redirect = 0,
            PlayOnServer = 1,
            None = 2
        }

        /// <summary>
        /// Explicit values. The field default is DoNotRecord (1), not the zero member.
        /// </summary>
        public enum RDPRemoteAudioRecording {
            RecordFromThisComputer = 0,
            DoNotRecord = 1
        }

        #endregion

        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPLocalResourcesProperties"],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPLocalResourcesProperties)) return false;

            RDPLocalResourcesProperties d = (RDPLocalResourcesProperties)obj;
            // RdpDevices is not part of this comparison. RdpDrives is compared element by element,
            // in order.
            return (ClipBoard.Equals(d.ClipBoard) &&
                        Serial.Equals(d.Serial) && Printer.Equals(d.Printer) &&
                            PlugAndPlayDevices.Equals(d.PlugAndPlayDevices) && SmartCard.Equals(d.SmartCard) &&
                            LocalDrives.Equals(d.LocalDrives) && DynamicLocalDrives.Equals(d.DynamicLocalDrives) &&
                            (RdpDrives == d.RdpDrives || (RdpDrives != null && d.RdpDrives != null && RdpDrives.SequenceEqual(d.RdpDrives))) && KeyboardMode.Equals(d.KeyboardMode) &&
                            RemoteAudioPlayback.Equals(d.RemoteAudioPlayback) && RemoteAudioRecording.Equals(d.RemoteAudioRecording)
                            );
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // This is a shallow copy. The clone shares the same RdpDrives and RdpDevices list
            // instances, so adding to or removing from a list in one object shows in the other.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null. Tags are
        /// matched exactly and with case.
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPLocalResourcesProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPLocalResourcesProperties property = (RDPLocalResourcesProperties)customizedProperties;

                // The tag "RdpApplyWindowsKeys" controls KeyboardMode, so the tag name and the
                // field name differ.
                if (multiEditTags.Contains("RdpApplyWindowsKeys"))
                   KeyboardMode = property.KeyboardMode;
                // The tag "RdpRemoteAudio" controls playback only. Recording has its own tag.
                if (multiEditTags.Contains("RdpRemoteAudio"))
                    RemoteAudioPlayback = property.RemoteAudioPlayback;
                if (multiEditTags.Contains("RdpRemoteAudioRecording"))
                    RemoteAudioRecording = property.RemoteAudioRecording;
                if (multiEditTags.Contains("RdpPrinter"))
                    Printer = property.Printer;
                if (multiEditTags.Contains("RdpClipboard"))
                    ClipBoard = property.ClipBoard;
                // The tag "RdpDiskDrives" copies LocalDrives only, not the drive lists.
                if (multiEditTags.Contains("RdpDiskDrives"))
                    LocalDrives = property.LocalDrives;
                if (multiEditTags.Contains("RdpSerialPorts"))
                    Serial = property.Serial;
                if (multiEditTags.Contains("RdpSmartCard"))
                    SmartCard = property.SmartCard;
                if (multiEditTags.Contains("RdpPlugAndPlay"))
                    PlugAndPlayDevices = property.PlugAndPlayDevices;
            }
        }
    }

    #endregion

    #region RDPExperienceProperties
    /// <summary>
    /// Der eigentliche Teil betrifft die Erfahrungs Daten.
    /// </summary>
    public class RDPExperienceProperties : ICloneable, IMultiEditCustomizeProperties
    {
        #region Properties
        /// <summary>
        /// In wie viel Bit Auflösung wird die Oberfläche dargestellt.
        /// </summary>
        public RDPColorDepthTypes ColorDepth = RDPColorDepthTypes._16bit;
        /// <summary>
        /// Für die Skallierbarkeit.
        /// </summary>
        public bool SmartSizing = true;
        /// <summary>
        /// In suppoted on the client machine
        /// </summary>
        public bool VisualStyles = true;
        /// <summary>
        /// Any field given an initializer starts as true. The others start as false.
        /// </summary>
        public bool BitmapCaching = true;
        public bool DirectX = true;
        public bool DesktopBackground = true;
        public bool ShowContentsWhileDraging;
        public bool FontSmoothing = true;
        /// <summary>
        /// Remotedesktop 3D Ansicht von Windows Vista
        /// </summary>
        public bool DesktopComposition = true;
        public bool DetectConnectionQuality = true;
        #endregion

        #region ENUM_Definition
        /// <summary>
        /// Each value equals its bit count, so casting to int gives the depth directly. For
        /// example, _24bit gives 24.
        /// </summary>
        public enum RDPColorDepthTypes
        {
            _8bit = 8,
            _15bit = 15,
            _16bit = 16,
            _24bit = 24,
            _32bit = 32,
        }

        #endregion
        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPExperienceProperties],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPExperienceProperties)) return false;

            RDPExperienceProperties d = (RDPExperienceProperties)obj;
            // DetectConnectionQuality is not part of this comparison, so objects that differ only
            // in it are Equal.
            return (ColorDepth.Equals(d.ColorDepth) &&
                        SmartSizing.Equals(d.SmartSizing) && VisualStyles.Equals(d.VisualStyles) &&
                            BitmapCaching.Equals(d.BitmapCaching) && DirectX.Equals(d.DirectX) &&
                            DesktopBackground.Equals(d.DesktopBackground) && ShowContentsWhileDraging.Equals(d.ShowContentsWhileDraging) &&
                                FontSmoothing.Equals(d.FontSmoothing) && DesktopComposition.Equals(d.DesktopComposition)
                            );
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // All fields are value types, so this shallow copy is fully independent of the
            // original.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null. Tags are
        /// matched exactly and with case, including the spelling of "RdpFontSmoothiing".
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPExperienceProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPExperienceProperties property = (RDPExperienceProperties)customizedProperties;

                // The tag "RdpAutoDetectNetworkType" controls DetectConnectionQuality.
                if (multiEditTags.Contains("RdpAutoDetectNetworkType"))
                    DetectConnectionQuality = property.DetectConnectionQuality;
                if (multiEditTags.Contains("RdpColorDepth"))
                    ColorDepth = property.ColorDepth;
                if (multiEditTags.Contains("RdpSmartSizing"))
                    SmartSizing = property.SmartSizing;
                if (multiEditTags.Contains("RdpVisualStyles"))
                    VisualStyles = property.VisualStyles;
                if (multiEditTags.Contains("RdpBitmapCaching"))
                    BitmapCaching = property.BitmapCaching;
                if (multiEditTags.Contains("RdpDirectX"))
                    DirectX = property.DirectX;
                if (multiEditTags.Contains("RdpDesktopBackground"))
                    DesktopBackground = property.DesktopBackground;
                if (multiEditTags.Contains("RdpContentsWhileDrag"))
                    ShowContentsWhileDraging = property.ShowContentsWhileDraging;
                if (multiEditTags.Contains("RdpFontSmoothiing"))
                    FontSmoothing = property.FontSmoothing;
                if (multiEditTags.Contains("RdpDesktopComposition"))
                    DesktopComposition = property.DesktopComposition;
            }

        }
    }
    #endregion

    #region RDPLogonProperties

    /// <summary>
    /// Holds the keys sent after logon: an optional Return after a delay, and optional custom keys.
    /// </summary>
    [Serializable]
    public class RDPLogonProperties : ICloneable, IMultiEditCustomizeProperties
    {
        #region Properties
        /// <summary>
        /// Soll die Return Taste nach einie Zeitverzögerung abgesendet werden
        /// </summary>
        public bool SendReturn;
        /// <summary>
        /// The delay in seconds before Return is sent. It defaults to 1, and nothing here checks
        /// its range.
        /// </summary>
        public int WaitSecForSendReturn = 1;
        /// <summary>
        /// Sollen jedem Command nachdenn ein Return geschicht
        /// </summary>
        public bool UseCustomKeys;
        /// <summary>
        /// CustomKeys die durch ein / getrennt sind.
        /// </summary>
        public string CustomKeys = string.Empty;
        #endregion

        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPLogonProperties"],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPLogonProperties)) return false;

            RDPLogonProperties d = (RDPLogonProperties)obj;
            // CustomKeys starts as an empty string so that calling Equals on it works for a fresh
            // object.
            return (SendReturn.Equals(d.SendReturn) && WaitSecForSendReturn.Equals(d.WaitSecForSendReturn) && UseCustomKeys.Equals(d.UseCustomKeys) &&
                        CustomKeys.Equals(d.CustomKeys));
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // A shallow copy. The only reference field is an immutable string, so the copy does
            // not share mutable state.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null. Tags are
        /// matched exactly and with case.
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPLogonProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPLogonProperties property = (RDPLogonProperties)customizedProperties;

                // The tag "RdpUseSendKeys" controls SendReturn.
                if (multiEditTags.Contains("RdpUseSendKeys"))
                    SendReturn = property.SendReturn;
                // The tag "RdpSendAfterSec" controls the delay WaitSecForSendReturn.
                if (multiEditTags.Contains("RdpSendAfterSec"))
                    WaitSecForSendReturn = property.WaitSecForSendReturn;
                if (multiEditTags.Contains("RdpUseCustomKeys"))
                    UseCustomKeys = property.UseCustomKeys;
                if (multiEditTags.Contains("RdpCustomKeys"))
                    CustomKeys = property.CustomKeys;
            }
        }
    }

    #endregion

    #region RDPLAPSProperties

    /// <summary>
    /// Holds the logon settings for the local administrator password (LAPS).
    /// </summary>
    [Serializable]
    public class RDPLAPSProperties : ICloneable, IMultiEditCustomizeProperties
    {
        #region Properties
        /// <summary>
        /// Benutzer zum Anmeldung des Localen Administrators. LAPS
        /// </summary>
        public bool ActivateLAPS;
        /// <summary>
        /// LAPS enterprise admin
        /// </summary>
        public string LocalAdminLAPS = string.Empty;
        /// <summary>
        /// Wenn zutreffend wird die Windows Identität für die Anmeldung verwendet
        /// </summary>
        public bool UseWindowsIdentity;
        #endregion

        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPLAPSProperties"],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPLAPSProperties)) return false;

            RDPLAPSProperties d = (RDPLAPSProperties)obj;
            // LocalAdminLAPS starts as an empty string so that calling Equals on it works for a
            // fresh object. The comparison is ordinal.
            return (ActivateLAPS.Equals(d.ActivateLAPS) && LocalAdminLAPS.Equals(d.LocalAdminLAPS) && UseWindowsIdentity.Equals(d.UseWindowsIdentity));
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // A shallow copy. The only reference field is an immutable string.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null. Tags are
        /// matched exactly and with case.
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPLAPSProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPLAPSProperties property = (RDPLAPSProperties)customizedProperties;

                if (multiEditTags.Contains("RdpActivateLAPS"))
                    ActivateLAPS = property.ActivateLAPS;
                if (multiEditTags.Contains("RdpLocalAdminLAPS"))
                    LocalAdminLAPS = property.LocalAdminLAPS;
                if (multiEditTags.Contains("RdpUseWindowsIdentity"))
                    UseWindowsIdentity = property.UseWindowsIdentity;
            }
        }
    }

    #endregion

    #region RDPStartProgramProperties

    /// <summary>
    /// Für den Shellstart 
    /// </summary>
    public class RDPStartProgramProperties : ICloneable, IMultiEditCustomizeProperties
    {        
        #region Properties

        /// <summary>
        /// Soll ein Programm gestartet werden
        /// </summary>
        public bool StartProgram;
        /// <summary>
        /// Der Pfad für den Shellstart
        /// </summary>
        public string ExecutablePath;
        /// <summary>
        /// Der Startfolder für den Shellstart
        /// </summary>
        public string StartFolder;

        #endregion

        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPStartProgramProperties"],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPStartProgramProperties)) return false;

            RDPStartProgramProperties d = (RDPStartProgramProperties)obj;
            // The static string.Equals is used here because ExecutablePath and StartFolder have no
            // initializer and can be null. Two nulls compare as equal.
            return (StartProgram.Equals(d.StartProgram) && string.Equals(ExecutablePath, d.ExecutablePath) && string.Equals(StartFolder, d.StartFolder));
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // A shallow copy. Both paths are strings, so they are shared but cannot be changed in
            // place.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null. A null path in
        /// the source is copied as null.
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPStartProgramProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPStartProgramProperties property = (RDPStartProgramProperties)customizedProperties;

                if (multiEditTags.Contains("RdpStartProgram"))
                    StartProgram = property.StartProgram;
                // The tag "RdpStartFilePath" controls ExecutablePath.
                if (multiEditTags.Contains("RdpStartFilePath"))
                    ExecutablePath = property.ExecutablePath;
                if (multiEditTags.Contains("RdpStartFolder"))
                    StartFolder = property.StartFolder;
            }
        }
    }

    #endregion

    #region RDPGatewayProperties

    /// <summary>
    /// Gateway Properties
    /// </summary>
    public class RDPGatewayProperties : ICloneable, IMultiEditCustomizeProperties
    {
        #region Properties

        /// <summary>
        /// behavior for use of gateway
        /// </summary>
        public RDGatewayUsageTypes UsageType = RDGatewayUsageTypes.DoNotUse;
        /// <summary>
        /// Adresse des Gateway Servers
        /// </summary>
        public string Servername = String.Empty;
        /// <summary>
        /// Art der Anmeldung
        /// </summary>
        public RDGatewayLogonTypes LogonType = RDGatewayLogonTypes.Auto;
        /// <summary>
        /// Modus wie RD Gateway rdp Server finden
        /// </summary>
        public RDGatewayProfileMethodTypes ProfileMethod = RDGatewayProfileMethodTypes.Explicit;
        /// <summary>
        /// Kein Gateway wird für lokale Adressen verwendet, ansonsten immer touch if available                                                        
        /// </summary>
        public bool BypassRDG = false;
        /// <summary>
        /// Gleiche UserPasswort wie beim Host, nicht bei type Kerberos anwendbar
        /// </summary>
        public bool UseConnectionCredentials = false;
        /// <summary>
        /// credentials id for specific user or password
        /// </summary>
        public Guid CredentialsId = Guid.Empty;

        /// <summary>
        /// Explicit values. The field default is DoNotUse (2), so a fresh object uses no gateway.
        /// </summary>
        public enum RDGatewayUsageTypes
        {
            /// <summary>
            /// Per Adress feststellen ob Gateway benutzt wird
            /// </summary>
            AutoDetect = 0,
            /// <summary>
            /// Immer Gateway benutzen
            /// </summary>
            UseThese = 1,
            /// <summary>
            /// Gateway nie benutzen
            /// </summary>
            DoNotUse = 2
        }

        #endregion

        /// <summary>
        /// Diese Methode ist zum Vergleich zweier Objekte in diesem Fall die ["RDPGatewayProperties"],
        /// und wird von der Methode ["RDPConnection.Equals(RDPConnection compareConnection)],
        /// oder wird von dem "==" Gleich Operator zum abfragen der Gleichheit not used now.
        /// </summary>
        public override bool Equals(Object obj)
        {
            // A null argument or any other type gives false, before any field is read.
            if (!(obj is RDPGatewayProperties)) return false;

            RDPGatewayProperties d = (RDPGatewayProperties)obj;
            // ProfileMethod is not part of this comparison. Servername starts as an empty string
            // so that calling Equals on it works. CredentialsId defaults to Guid.Empty.
            return (UsageType.Equals(d.UsageType) && Servername.Equals(d.Servername) && LogonType.Equals(d.LogonType) &&
                BypassRDG.Equals(d.BypassRDG) && UseConnectionCredentials.Equals(d.UseConnectionCredentials) &&
                CredentialsId.Equals(d.CredentialsId));
        }
        /// <summary>
        /// Diese Methode ist zum finden des ein deutigen Elements .
        /// </summary>
        public override int GetHashCode()
        {
            // This returns the object-identity hash, so two objects that are Equal can still hash
            // differently.
            return base.GetHashCode();
        }
        /// <summary>
        /// Diese Methode ist ein shallow copy clone
        /// </summary>
        public Object Clone()
        {
            // A shallow copy. The Guid and the enums are values and the string is immutable, so
            // the copy shares no mutable state.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Copies only the fields whose tag is listed, from a source of the same type. Any other
        /// source type leaves this object unchanged. multiEditTags must not be null. Tags are
        /// matched exactly and with case.
        /// </summary>
        public void CustomizeWithMultiEditTags(Object customizedProperties, List<string> multiEditTags)
        {
            // only if same type customize
            if (customizedProperties is RDPGatewayProperties)
            {
                // From here on the source is known to be of this type, so the cast cannot fail.
                RDPGatewayProperties property = (RDPGatewayProperties)customizedProperties;

                if (multiEditTags.Contains("RdpGatewayUsage"))
                    UsageType = property.UsageType;
                if (multiEditTags.Contains("RdpGatewayServer"))
                    Servername = property.Servername;
                if (multiEditTags.Contains("RdpGatewayLogon"))
                    LogonType = property.LogonType;
                if (multiEditTags.Contains("RdpGatewayProfile"))
                    ProfileMethod = property.ProfileMethod;
                if (multiEditTags.Contains("RdpGatewayBypass"))
                    BypassRDG = property.BypassRDG;
                // The tag "RdpGatewayCredentials" copies only the CredentialsId.
                // UseConnectionCredentials has its own tag below.
                if (multiEditTags.Contains("RdpGatewayCredentials"))
                    CredentialsId = property.CredentialsId;
                if (multiEditTags.Contains("RdpGatewayUseConnectionCredentials"))
                    UseConnectionCredentials = property.UseConnectionCredentials;
            }
        }
    }

    #endregion
}
