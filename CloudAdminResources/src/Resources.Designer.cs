namespace CloudAdminResources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("CloudAdminResources.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Add.
        /// </summary>
        public static string ButtonAdd {
            get {
                return ResourceManager.GetString("ButtonAdd", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Add....
        /// </summary>
        public static string ButtonAddWithDots {
            get {
                return ResourceManager.GetString("ButtonAddWithDots", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to &lt; Back.
        /// </summary>
        public static string ButtonBack {
            get {
                return ResourceManager.GetString("ButtonBack", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Browse....
        /// </summary>
        public static string ButtonBrowse {
            get {
                return ResourceManager.GetString("ButtonBrowse", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Cancel.
        /// </summary>
        public static string ButtonCancel {
            get {
                return ResourceManager.GetString("ButtonCancel", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Close.
        /// </summary>
        public static string ButtonClose {
            get {
                return ResourceManager.GetString("ButtonClose", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Continue.
        /// </summary>
        public static string ButtonContinue {
            get {
                return ResourceManager.GetString("ButtonContinue", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Edit.
        /// </summary>
        public static string ButtonEdit {
            get {
                return ResourceManager.GetString("ButtonEdit", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Edit....
        /// </summary>
        public static string ButtonEditWithDots {
            get {
                return ResourceManager.GetString("ButtonEditWithDots", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Finish.
        /// </summary>
        public static string ButtonFinish {
            get {
                return ResourceManager.GetString("ButtonFinish", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Next &gt;.
        /// </summary>
        public static string ButtonNext {
            get {
                return ResourceManager.GetString("ButtonNext", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to OK.
        /// </summary>
        public static string ButtonOK {
            get {
                return ResourceManager.GetString("ButtonOK", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Remove.
        /// </summary>
        public static string ButtonRemove {
            get {
                return ResourceManager.GetString("ButtonRemove", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Command line sync....
        /// </summary>
        public static string Button_CommandLineSync {
            get {
                return ResourceManager.GetString("Button_CommandLineSync", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Error.
        /// </summary>
        public static string Error {
            get {
                return ResourceManager.GetString("Error", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Information.
        /// </summary>
        public static string Information {
            get {
                return ResourceManager.GetString("Information", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Warning.
        /// </summary>
        public static string Warning {
            get {
                return ResourceManager.GetString("Warning", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Search.
        /// </summary>
        public static string Watermark_Search {
            get {
                return ResourceManager.GetString("Watermark_Search", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Chromium.
        /// </summary>
        public static string Properties_Browser_Chromium {
            get {
                return ResourceManager.GetString("Properties_Browser_Chromium", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to GeckoFx (Firefox).
        /// </summary>
        public static string Properties_Browser_GeckoFx {
            get {
                return ResourceManager.GetString("Properties_Browser_GeckoFx", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Internet Explorer.
        /// </summary>
        public static string Properties_Browser_IE {
            get {
                return ResourceManager.GetString("Properties_Browser_IE", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Complete (objects and credentials).
        /// </summary>
        public static string Properties_SyncType_Complete {
            get {
                return ResourceManager.GetString("Properties_SyncType_Complete", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Only objects.
        /// </summary>
        public static string Properties_SyncType_OnlyObjects {
            get {
                return ResourceManager.GetString("Properties_SyncType_OnlyObjects", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Enter the password for the credential "{0}".
        /// </summary>
        public static string SyncEnterPwdForCred {
            get {
                return ResourceManager.GetString("SyncEnterPwdForCred", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The credentials for the synchronization could not be read..
        /// </summary>
        public static string SyncErrorReadingCreds {
            get {
                return ResourceManager.GetString("SyncErrorReadingCreds", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Delete the item.
        /// </summary>
        public static string Sync_DeleteOptionDelete {
            get {
                return ResourceManager.GetString("Sync_DeleteOptionDelete", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Keep the item.
        /// </summary>
        public static string Sync_DeleteOptionIgnore {
            get {
                return ResourceManager.GetString("Sync_DeleteOptionIgnore", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Mark the item with a delete icon.
        /// </summary>
        public static string Sync_DeleteOptionShowDeleteIcon {
            get {
                return ResourceManager.GetString("Sync_DeleteOptionShowDeleteIcon", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Items that no longer exist in the source:.
        /// </summary>
        public static string Sync_DeleteOptions {
            get {
                return ResourceManager.GetString("Sync_DeleteOptions", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Synchronization is not available in the freeware version..
        /// </summary>
        public static string Sync_Freeware_NotAllowed {
            get {
                return ResourceManager.GetString("Sync_Freeware_NotAllowed", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The synchronization settings could not be saved. Please check the values you entered..
        /// </summary>
        public static string Sync_SaveFailedDetails {
            get {
                return ResourceManager.GetString("Sync_SaveFailedDetails", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Saving the synchronization settings failed.
        /// </summary>
        public static string Sync_SaveFailedTitle {
            get {
                return ResourceManager.GetString("Sync_SaveFailedTitle", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Synchronize all items into this folder (flat).
        /// </summary>
        public static string Sync_SyncFlat {
            get {
                return ResourceManager.GetString("Sync_SyncFlat", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Synchronize now.
        /// </summary>
        public static string Sync_SynchNow {
            get {
                return ResourceManager.GetString("Sync_SynchNow", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Synchronize sub folders.
        /// </summary>
        public static string Sync_SynchSubFolders {
            get {
                return ResourceManager.GetString("Sync_SynchSubFolders", resourceCulture);
            }
        }
    }
}
