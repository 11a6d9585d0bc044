namespace CloudAdminCommon.Helper
{
    /// <summary>How SyncSubObjects merges a source into the tree under the start folder.</summary>
    public class SyncOptions
    {
        /// <summary>
        /// What becomes of items under the start folder that the source no longer has. The pages
        /// list Delete, ShowDeleteIcon, Ignore as combo indexes 0..2; RemoveClients and NoDelete
        /// are the command line's names for Delete and Ignore (XML keeps the first names).
        /// </summary>
        public enum SyncDeleteOptions
        {
            Delete = 0,
            ShowDeleteIcon = 1,
            Ignore = 2,
            [System.Xml.Serialization.XmlIgnore]
            RemoveClients = Delete,
            [System.Xml.Serialization.XmlIgnore]
            NoDelete = Ignore
        }

        public SyncDeleteOptions DeleteOption = SyncDeleteOptions.Delete;
        /// <summary>Only new items are added; existing ones are not changed (missing ones still follow DeleteOption).</summary>
        public bool ImportOnly;
        /// <summary>The result is reported as an import message.</summary>
        public bool MessageImport;
        /// <summary>A matched item takes the source's external identifier.</summary>
        public bool SyncExternalId;
        /// <summary>The destination of an existing connection is left as it is.</summary>
        public bool IgnoreDestination;
        /// <summary>Credentials are kept as references; the plug-in resolves them when used.</summary>
        public bool ResolveCredExternal;
        public bool ExcludePersonalFolder;
        public bool ExcludePublicFolders;
        public string PersonalFolderExternalIdentifier;
    }
}
