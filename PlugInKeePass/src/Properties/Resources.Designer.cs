namespace PlugInKeePass.Properties {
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
                    resourceMan = new global::System.Resources.ResourceManager("PlugInKeePass.Properties.Resources", typeof(Resources).Assembly);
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
        ///   Looks up a localized string similar to Error reading the KeePass file.
        /// </summary>
        internal static string ErrorReadingKeePass {
            get {
                return ResourceManager.GetString("ErrorReadingKeePass", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The KeePass file was not found..
        /// </summary>
        internal static string FileNotFound {
            get {
                return ResourceManager.GetString("FileNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Path to KeePass.exe.
        /// </summary>
        internal static string KeePassSettings_Path {
            get {
                return ResourceManager.GetString("KeePassSettings_Path", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Use of KeePass.
        /// </summary>
        internal static string KeePassSettings_UseOf {
            get {
                return ResourceManager.GetString("KeePassSettings_UseOf", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Password Source.
        /// </summary>
        internal static string NodeRole_PasswordSource {
            get {
                return ResourceManager.GetString("NodeRole_PasswordSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KeePass.
        /// </summary>
        internal static string NodeRoleProperty_KeePass {
            get {
                return ResourceManager.GetString("NodeRoleProperty_KeePass", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KeePass.
        /// </summary>
        internal static string NodeRoleProperty_KeePassSettings {
            get {
                return ResourceManager.GetString("NodeRoleProperty_KeePassSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PlugInKeePass.
        /// </summary>
        internal static string PlugIn_Name {
            get {
                return ResourceManager.GetString("PlugIn_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KeePass file.
        /// </summary>
        internal static string Properties_File {
            get {
                return ResourceManager.GetString("Properties_File", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KeePass.
        /// </summary>
        internal static string Properties_General_Caption {
            get {
                return ResourceManager.GetString("Properties_General_Caption", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Key file.
        /// </summary>
        internal static string Properties_KeyFile {
            get {
                return ResourceManager.GetString("Properties_KeyFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Master password from credentials.
        /// </summary>
        internal static string Properties_SetMasterPassword {
            get {
                return ResourceManager.GetString("Properties_SetMasterPassword", resourceCulture);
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
        ///   Looks up a localized string similar to Windows user account.
        /// </summary>
        internal static string Properties_WindowsAcount {
            get {
                return ResourceManager.GetString("Properties_WindowsAcount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronizing folder '{0}' from the KeePass file..
        /// </summary>
        internal static string SyncKeePassStart {
            get {
                return ResourceManager.GetString("SyncKeePassStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The master key of the KeePass file is wrong..
        /// </summary>
        internal static string WrongMasterKey {
            get {
                return ResourceManager.GetString("WrongMasterKey", resourceCulture);
            }
        }
    }
}
