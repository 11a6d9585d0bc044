namespace PlugInVMware.Properties {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("PlugInVMware.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Send Ctrl+Alt+Del.
        /// </summary>
        internal static string Connection_MenuExtension_SendCtrlAltDel {
            get {
                return ResourceManager.GetString("Connection_MenuExtension_SendCtrlAltDel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The credentials of this sync ask for a password at each use. Choose credentials with a stored password..
        /// </summary>
        internal static string CredsWithPasswordPromptSpecified {
            get {
                return ResourceManager.GetString("CredsWithPasswordPromptSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The virtual machine '{0}' is not available on the server..
        /// </summary>
        internal static string ErrorExecutingCommandNotAvailable {
            get {
                return ResourceManager.GetString("ErrorExecutingCommandNotAvailable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Error loading the virtual machine console.
        /// </summary>
        internal static string ErrorLoadingConsoleControl {
            get {
                return ResourceManager.GetString("ErrorLoadingConsoleControl", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0} of '{1}' failed: {2}.
        /// </summary>
        internal static string EsxAction_Failed {
            get {
                return ResourceManager.GetString("EsxAction_Failed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The virtual machine '{0}' was not found on its server..
        /// </summary>
        internal static string EsxAction_NoMachine {
            get {
                return ResourceManager.GetString("EsxAction_NoMachine", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No valid credentials for the VMware server. Credentials that ask for a password at each use cannot be used..
        /// </summary>
        internal static string EsxConsoleControl_Message_NoValidCreds {
            get {
                return ResourceManager.GetString("EsxConsoleControl_Message_NoValidCreds", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized resource of type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap keyboard_key16 {
            get {
                object obj = ResourceManager.GetObject("keyboard_key16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Suspend.
        /// </summary>
        internal static string MenuItem_EsxPause {
            get {
                return ResourceManager.GetString("MenuItem_EsxPause", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Restart guest.
        /// </summary>
        internal static string MenuItem_EsxReboot {
            get {
                return ResourceManager.GetString("MenuItem_EsxReboot", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Reset.
        /// </summary>
        internal static string MenuItem_EsxReset {
            get {
                return ResourceManager.GetString("MenuItem_EsxReset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Shut down guest.
        /// </summary>
        internal static string MenuItem_EsxShutdown {
            get {
                return ResourceManager.GetString("MenuItem_EsxShutdown", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Power on.
        /// </summary>
        internal static string MenuItem_EsxStart {
            get {
                return ResourceManager.GetString("MenuItem_EsxStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Power off.
        /// </summary>
        internal static string MenuItem_EsxStop {
            get {
                return ResourceManager.GetString("MenuItem_EsxStop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hyper-V console.
        /// </summary>
        internal static string MenuItem_HyperVConsole {
            get {
                return ResourceManager.GetString("MenuItem_HyperVConsole", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Virtual machine.
        /// </summary>
        internal static string MenuItem_VirtualMachine {
            get {
                return ResourceManager.GetString("MenuItem_VirtualMachine", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No credentials are specified for this sync..
        /// </summary>
        internal static string NoCredsSpecified {
            get {
                return ResourceManager.GetString("NoCredsSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hyper-V.
        /// </summary>
        internal static string NodeRole_HyperV {
            get {
                return ResourceManager.GetString("NodeRole_HyperV", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to VMware.
        /// </summary>
        internal static string NodeRole_VMware {
            get {
                return ResourceManager.GetString("NodeRole_VMware", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Console access.
        /// </summary>
        internal static string NodeRoleProperty_EsxAccess {
            get {
                return ResourceManager.GetString("NodeRoleProperty_EsxAccess", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to VMware sync.
        /// </summary>
        internal static string NodeRoleProperty_EsxSync {
            get {
                return ResourceManager.GetString("NodeRoleProperty_EsxSync", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hyper-V sync.
        /// </summary>
        internal static string NodeRoleProperty_HyperVSync {
            get {
                return ResourceManager.GetString("NodeRoleProperty_HyperVSync", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to VMware.
        /// </summary>
        internal static string NodeRoleProperty_VMwareSettings {
            get {
                return ResourceManager.GetString("NodeRoleProperty_VMwareSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No ESX or vCenter server is specified for this sync..
        /// </summary>
        internal static string NoEsxHostSpecified {
            get {
                return ResourceManager.GetString("NoEsxHostSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No Hyper-V or SCVMM server is specified for this sync..
        /// </summary>
        internal static string NoHyperVHostSpecified {
            get {
                return ResourceManager.GetString("NoHyperVHostSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The server could not be reached or returned no virtual machines..
        /// </summary>
        internal static string NoValidEsxServer {
            get {
                return ResourceManager.GetString("NoValidEsxServer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to VMware and Hyper-V.
        /// </summary>
        internal static string PlugIn_Name {
            get {
                return ResourceManager.GetString("PlugIn_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Credentials for console access.
        /// </summary>
        internal static string Properties_Caption_AssignCreds {
            get {
                return ResourceManager.GetString("Properties_Caption_AssignCreds", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Compare field.
        /// </summary>
        internal static string Properties_CompareField {
            get {
                return ResourceManager.GetString("Properties_CompareField", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Credentials.
        /// </summary>
        internal static string Properties_Credentials {
            get {
                return ResourceManager.GetString("Properties_Credentials", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ESX/vCenter server.
        /// </summary>
        internal static string Properties_EsxHost {
            get {
                return ResourceManager.GetString("Properties_EsxHost", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Field mappings.
        /// </summary>
        internal static string Properties_FieldMappings {
            get {
                return ResourceManager.GetString("Properties_FieldMappings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to General.
        /// </summary>
        internal static string Properties_General {
            get {
                return ResourceManager.GetString("Properties_General", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hyper-V/SCVMM server.
        /// </summary>
        internal static string Properties_HyperVHost {
            get {
                return ResourceManager.GetString("Properties_HyperVHost", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Name mapping.
        /// </summary>
        internal static string Properties_NameMapping {
            get {
                return ResourceManager.GetString("Properties_NameMapping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Options.
        /// </summary>
        internal static string Properties_Options {
            get {
                return ResourceManager.GetString("Properties_Options", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Protocol.
        /// </summary>
        internal static string Properties_Protocol {
            get {
                return ResourceManager.GetString("Properties_Protocol", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Sync type.
        /// </summary>
        internal static string Properties_SyncType {
            get {
                return ResourceManager.GetString("Properties_SyncType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Use the credentials of the sync configuration.
        /// </summary>
        internal static string Properties_UseSyncCreds {
            get {
                return ResourceManager.GetString("Properties_UseSyncCreds", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Do you want to synchronize this folder now?.
        /// </summary>
        internal static string RunSyncAreYouSure {
            get {
                return ResourceManager.GetString("RunSyncAreYouSure", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronize folder.
        /// </summary>
        internal static string RunSyncTitle {
            get {
                return ResourceManager.GetString("RunSyncTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Error during the sync.
        /// </summary>
        internal static string Sync_Error {
            get {
                return ResourceManager.GetString("Sync_Error", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to VMware sync of '{0}' started..
        /// </summary>
        internal static string SyncEsxStart {
            get {
                return ResourceManager.GetString("SyncEsxStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hyper-V sync of '{0}' started..
        /// </summary>
        internal static string SyncHyperVStart {
            get {
                return ResourceManager.GetString("SyncHyperVStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Name - IPv4 address.
        /// </summary>
        internal static string SyncMapping_IPv4Name {
            get {
                return ResourceManager.GetString("SyncMapping_IPv4Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Name - Name.
        /// </summary>
        internal static string SyncMapping_NameName {
            get {
                return ResourceManager.GetString("SyncMapping_NameName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Sync not possible.
        /// </summary>
        internal static string SyncTitle_NotPossible {
            get {
                return ResourceManager.GetString("SyncTitle_NotPossible", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Hosts and clusters.
        /// </summary>
        internal static string SyncType_HostAndClusters {
            get {
                return ResourceManager.GetString("SyncType_HostAndClusters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to VMs and templates.
        /// </summary>
        internal static string SyncType_VMsAndTemplates {
            get {
                return ResourceManager.GetString("SyncType_VMsAndTemplates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized resource of type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap VMware16 {
            get {
                object obj = ResourceManager.GetObject("VMware16", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Browser control for the HTML console.
        /// </summary>
        internal static string VMwareSettings_Browser {
            get {
                return ResourceManager.GetString("VMwareSettings_Browser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Console settings.
        /// </summary>
        internal static string VMwareSettings_Console {
            get {
                return ResourceManager.GetString("VMwareSettings_Console", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore certificate warnings.
        /// </summary>
        internal static string VMwareSettings_IgnoreCertWarnings {
            get {
                return ResourceManager.GetString("VMwareSettings_IgnoreCertWarnings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Use the HTML5 console client.
        /// </summary>
        internal static string VMwareSettings_UseHTML5 {
            get {
                return ResourceManager.GetString("VMwareSettings_UseHTML5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Always RDP.
        /// </summary>
        internal static string VMwareSettings_UseProtocolAlwaysRDP {
            get {
                return ResourceManager.GetString("VMwareSettings_UseProtocolAlwaysRDP", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Windows: RDP, others: SSH.
        /// </summary>
        internal static string VMwareSettings_UseProtocolWindowsOthers {
            get {
                return ResourceManager.GetString("VMwareSettings_UseProtocolWindowsOthers", resourceCulture);
            }
        }
    }
}
