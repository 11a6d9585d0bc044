namespace PlugInTeamPassword.Properties {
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
                    resourceMan = new global::System.Resources.ResourceManager("PlugInTeamPassword.Properties.Resources", typeof(Resources).Assembly);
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
        ///   Looks up a localized string similar to Password Source.
        /// </summary>
        internal static string NodeRole_PasswordSource {
            get {
                return ResourceManager.GetString("NodeRole_PasswordSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Team Password Manager.
        /// </summary>
        internal static string NodeRoleProperty_TeamPassword {
            get {
                return ResourceManager.GetString("NodeRoleProperty_TeamPassword", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PlugInTeamPassword.
        /// </summary>
        internal static string PlugIn_Name {
            get {
                return ResourceManager.GetString("PlugIn_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to API URL.
        /// </summary>
        internal static string Properties_ApiUrl {
            get {
                return ResourceManager.GetString("Properties_ApiUrl", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Team Password Manager.
        /// </summary>
        internal static string Properties_General_Caption {
            get {
                return ResourceManager.GetString("Properties_General_Caption", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Password.
        /// </summary>
        internal static string Properties_Password {
            get {
                return ResourceManager.GetString("Properties_Password", resourceCulture);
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
        ///   Looks up a localized string similar to Username.
        /// </summary>
        internal static string Properties_Username {
            get {
                return ResourceManager.GetString("Properties_Username", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Error reading from the Team Password Manager.
        /// </summary>
        internal static string SyncErrorReadingFromTeamPassword {
            get {
                return ResourceManager.GetString("SyncErrorReadingFromTeamPassword", resourceCulture);
            }
        }
    }
}
