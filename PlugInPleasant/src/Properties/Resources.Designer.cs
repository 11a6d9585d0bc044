namespace PlugInPleasant.Properties {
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
                    resourceMan = new global::System.Resources.ResourceManager("PlugInPleasant.Properties.Resources", typeof(Resources).Assembly);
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
        ///   Looks up a localized string similar to The login at the server failed..
        /// </summary>
        internal static string LoginFailed {
            get {
                return ResourceManager.GetString("LoginFailed", resourceCulture);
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
        ///   Looks up a localized string similar to Pleasant Password Server.
        /// </summary>
        internal static string NodeRoleProperty_Pleasant {
            get {
                return ResourceManager.GetString("NodeRoleProperty_Pleasant", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PlugInPleasant.
        /// </summary>
        internal static string PlugIn_Name {
            get {
                return ResourceManager.GetString("PlugIn_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Server URL.
        /// </summary>
        internal static string Properties_ApiUrl {
            get {
                return ResourceManager.GetString("Properties_ApiUrl", resourceCulture);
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
        ///   Looks up a localized string similar to {0} folders selected.
        /// </summary>
        internal static string Properties_FoldersSelectedCount {
            get {
                return ResourceManager.GetString("Properties_FoldersSelectedCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Pleasant Password Server.
        /// </summary>
        internal static string Properties_General_Caption {
            get {
                return ResourceManager.GetString("Properties_General_Caption", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to All folders.
        /// </summary>
        internal static string Properties_NoFoldersSelected {
            get {
                return ResourceManager.GetString("Properties_NoFoldersSelected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Folders to sync.
        /// </summary>
        internal static string Properties_SyncFolders {
            get {
                return ResourceManager.GetString("Properties_SyncFolders", resourceCulture);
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
        ///   Looks up a localized string similar to Error reading from the Pleasant password server.
        /// </summary>
        internal static string SyncErrorReadingFromPleasant {
            get {
                return ResourceManager.GetString("SyncErrorReadingFromPleasant", resourceCulture);
            }
        }
    }
}
