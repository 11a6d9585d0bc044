using System;
using System.Xml.Serialization;
using CloudAdminCommon.Helper;

namespace PlugInKeePass.DataObjects
{
    /// <summary>
    /// Settings of a credential folder synced from a KeePass file: the file and its composite key
    /// (master password from a credentials item, key file, Windows account). CredPwd holds a
    /// prompted master password at run time only.
    /// </summary>
    public class KeePassSyncProperties : ICloneable
    {
        public string Filename = string.Empty;
        public bool SetMasterPassword = true;
        public Guid CredentialsId = Guid.Empty;
        [XmlIgnore]
        public string CredPwd = string.Empty;
        public bool UseKeyFile;
        public string KeyFile = string.Empty;
        public bool UseWindowsAccount;
        public int SyncType;
        public SyncOptions.SyncDeleteOptions DeleteOption;
        public bool FlatSync;
        public DateTime LastSync = DateTime.MinValue;

        public object Clone()
        {
            return MemberwiseClone();
        }
    }

    /// <summary>Where KeePass.exe is, the same for all users.</summary>
    public class KeePassSettings
    {
        public string KeePassFilePath = string.Empty;
    }
}
