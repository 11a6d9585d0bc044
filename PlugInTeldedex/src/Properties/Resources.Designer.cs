namespace PlugInTeldedex.Properties {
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
                    resourceMan = new global::System.Resources.ResourceManager("PlugInTeldedex.Properties.Resources", typeof(Resources).Assembly);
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
        ///   Looks up a localized string similar to Error saving the rotating password.
        /// </summary>
        internal static string Error_SaveRotatingPwd {
            get {
                return ResourceManager.GetString("Error_SaveRotatingPwd", resourceCulture);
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
        ///   Looks up a localized string similar to KeyHub.
        /// </summary>
        internal static string NodeRoleProperty_Teldedex {
            get {
                return ResourceManager.GetString("NodeRoleProperty_Teldedex", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KeyHub rotating password.
        /// </summary>
        internal static string NodeRoleProperty_TeldedexCredential {
            get {
                return ResourceManager.GetString("NodeRoleProperty_TeldedexCredential", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KeyHub server.
        /// </summary>
        internal static string NodeRoleProperty_TeldedexSettings {
            get {
                return ResourceManager.GetString("NodeRoleProperty_TeldedexSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PlugInTeldedex.
        /// </summary>
        internal static string PlugIn_Name {
            get {
                return ResourceManager.GetString("PlugIn_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Client id.
        /// </summary>
        internal static string Properties_ClientId {
            get {
                return ResourceManager.GetString("Properties_ClientId", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Client secret.
        /// </summary>
        internal static string Properties_ClientSecret {
            get {
                return ResourceManager.GetString("Properties_ClientSecret", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Server URL.
        /// </summary>
        internal static string Properties_HostIp {
            get {
                return ResourceManager.GetString("Properties_HostIp", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Fetch the rotating password.
        /// </summary>
        internal static string Properties_RotatingPwd {
            get {
                return ResourceManager.GetString("Properties_RotatingPwd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronize personal vault.
        /// </summary>
        internal static string Properties_SyncPrivate {
            get {
                return ResourceManager.GetString("Properties_SyncPrivate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronize group vaults.
        /// </summary>
        internal static string Properties_SyncPublic {
            get {
                return ResourceManager.GetString("Properties_SyncPublic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Use the KeyHub rotating password for this credential.
        /// </summary>
        internal static string Properties_UseRotatingPwd {
            get {
                return ResourceManager.GetString("Properties_UseRotatingPwd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronization finished.
        /// </summary>
        internal static string Sync_Finished {
            get {
                return ResourceManager.GetString("Sync_Finished", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The rotating password was fetched..
        /// </summary>
        internal static string Sync_Successful {
            get {
                return ResourceManager.GetString("Sync_Successful", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The KeyHub account could not be read..
        /// </summary>
        internal static string SyncErrorReadingAccountId {
            get {
                return ResourceManager.GetString("SyncErrorReadingAccountId", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Error reading from KeyHub.
        /// </summary>
        internal static string SyncErrorReadingFromTeldedex {
            get {
                return ResourceManager.GetString("SyncErrorReadingFromTeldedex", resourceCulture);
            }
        }
    }
}
