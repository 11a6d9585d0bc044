using System;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Helper;

namespace PlugInSync.DataObjects
{
    /// <summary>
    /// Settings of a folder synced from Active Directory: the OU (or, by group, one group DN a
    /// line), the excluded OUs separated by "||", the credentials for the directory and how
    /// computers become connections. Stored as XML on the folder; CredPwd only at run time.
    /// </summary>
    public class ActiveDirectoryProperties : ICloneable
    {
        public enum ADSyncType { OU, Group }
        public enum SyncOSType { All, Servers, Clients }
        public enum SyncNameMapping { NameName, NameFQDN, NameDescName, NameDescFQDN, FQDNFQDN }
        public enum ADCompareField { objectGuid, Name }

        public string OU = string.Empty;
        public string ExcludeOU = string.Empty;
        public Guid CredentialsId = Guid.Empty;
        [System.Xml.Serialization.XmlIgnore]
        public string CredPwd = string.Empty;
        public ADSyncType SyncType = ADSyncType.OU;
        public SyncOSType SyncOnlyOSType = SyncOSType.All;
        public bool SyncDeactivatedObjects;
        public SyncNameMapping NameMapping = SyncNameMapping.NameFQDN;
        public ADCompareField CompareField = ADCompareField.objectGuid;
        public ConnectionProtocols Protocol;
        public bool IncludeStructure = true;
        public bool FlatSync;
        public SyncOptions.SyncDeleteOptions DeleteOption;
        public bool ImportOnly;
        public bool IgnoreDestination;
        public string Custom1 = string.Empty;
        public string Custom2 = string.Empty;
        public string Custom3 = string.Empty;
        public DateTime LastSync = DateTime.MinValue;

        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
