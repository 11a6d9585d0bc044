namespace PlugInSync.Properties {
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
                    resourceMan = new global::System.Resources.ResourceManager("PlugInSync.Properties.Resources", typeof(Resources).Assembly);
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
        ///   Looks up a localized string similar to Error reading the CSV file.
        /// </summary>
        internal static string Error_CSV_Import {
            get {
                return ResourceManager.GetString("Error_CSV_Import", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The CSV file was not specified or does not exist..
        /// </summary>
        internal static string FileNotSpecified {
            get {
                return ResourceManager.GetString("FileNotSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Connection Source.
        /// </summary>
        internal static string NodeRole_ConnectionSource {
            get {
                return ResourceManager.GetString("NodeRole_ConnectionSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Active Directory.
        /// </summary>
        internal static string NodeRoleProperty_ActiveDirectory {
            get {
                return ResourceManager.GetString("NodeRoleProperty_ActiveDirectory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to CSV file.
        /// </summary>
        internal static string NodeRoleProperty_Csv {
            get {
                return ResourceManager.GetString("NodeRoleProperty_Csv", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No organizational unit or group was specified..
        /// </summary>
        internal static string OUNotSpecified {
            get {
                return ResourceManager.GetString("OUNotSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to PlugInSync.
        /// </summary>
        internal static string PlugIn_Name {
            get {
                return ResourceManager.GetString("PlugIn_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Active Directory.
        /// </summary>
        internal static string Properties_AD_Caption {
            get {
                return ResourceManager.GetString("Properties_AD_Caption", resourceCulture);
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
        ///   Looks up a localized string similar to CSV file.
        /// </summary>
        internal static string Properties_Csv_Caption {
            get {
                return ResourceManager.GetString("Properties_Csv_Caption", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Custom attributes 1-3.
        /// </summary>
        internal static string Properties_Custom {
            get {
                return ResourceManager.GetString("Properties_Custom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Include deactivated computers.
        /// </summary>
        internal static string Properties_Deactivated {
            get {
                return ResourceManager.GetString("Properties_Deactivated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Delimiter.
        /// </summary>
        internal static string Properties_Delimiter {
            get {
                return ResourceManager.GetString("Properties_Delimiter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excluded OUs (separated by ||).
        /// </summary>
        internal static string Properties_ExcludeOU {
            get {
                return ResourceManager.GetString("Properties_ExcludeOU", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File.
        /// </summary>
        internal static string Properties_File {
            get {
                return ResourceManager.GetString("Properties_File", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Keep the destination of existing connections.
        /// </summary>
        internal static string Properties_IgnoreDestination {
            get {
                return ResourceManager.GetString("Properties_IgnoreDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Only add new items.
        /// </summary>
        internal static string Properties_ImportOnly {
            get {
                return ResourceManager.GetString("Properties_ImportOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Include sub-OUs as folders.
        /// </summary>
        internal static string Properties_IncludeStructure {
            get {
                return ResourceManager.GetString("Properties_IncludeStructure", resourceCulture);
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
        ///   Looks up a localized string similar to Computers.
        /// </summary>
        internal static string Properties_OSType {
            get {
                return ResourceManager.GetString("Properties_OSType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to OU / groups (one DN a line).
        /// </summary>
        internal static string Properties_OU {
            get {
                return ResourceManager.GetString("Properties_OU", resourceCulture);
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
        ///   Looks up a localized string similar to Sync by.
        /// </summary>
        internal static string Properties_SyncType {
            get {
                return ResourceManager.GetString("Properties_SyncType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronization failed.
        /// </summary>
        internal static string Sync_SaveFailedTitle {
            get {
                return ResourceManager.GetString("Sync_SaveFailedTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronizing folder '{0}' from Active Directory..
        /// </summary>
        internal static string SyncADStart {
            get {
                return ResourceManager.GetString("SyncADStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Synchronizing folder '{0}' from the CSV file..
        /// </summary>
        internal static string SyncCsvStart {
            get {
                return ResourceManager.GetString("SyncCsvStart", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Error reading from Active Directory.
        /// </summary>
        internal static string SyncErrorReadingFromAD {
            get {
                return ResourceManager.GetString("SyncErrorReadingFromAD", resourceCulture);
            }
        }
        
        internal static System.Drawing.Icon SyncIcon {
            get {
                return ((System.Drawing.Icon)(ResourceManager.GetObject("SyncIcon", resourceCulture)));
            }
        }
    }
}
