namespace CloudAdminDataAccess.Properties {
    using System;
    
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("CloudAdminDataAccess.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The backup of the data file could not be read either. The environment cannot be opened..
        /// </summary>
        internal static string BackupCouldNotBeRead_Exit {
            get {
                return ResourceManager.GetString("BackupCouldNotBeRead_Exit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Backup could not be read.
        /// </summary>
        internal static string BackupCouldNotBeRead_Title {
            get {
                return ResourceManager.GetString("BackupCouldNotBeRead_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Data file could not be read.
        /// </summary>
        internal static string FileCouldNotBeRead_Title {
            get {
                return ResourceManager.GetString("FileCouldNotBeRead_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The data file of this environment could not be read. A backup of it exists. Do you want to restore the backup? ....
        /// </summary>
        internal static string FileCouldNotBeRead_UseBackup {
            get {
                return ResourceManager.GetString("FileCouldNotBeRead_UseBackup", resourceCulture);
            }
        }
    }
}
