using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Xml.Serialization;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;

namespace PlugInPleasant.DataObjects
{
    /// <summary>
    /// Settings of a credential folder synced from a Pleasant password server: its URL, the
    /// credentials item to log in with and the server folders chosen (Checked: the folder's
    /// entries; Indeterminate: only on the way to a chosen folder; none chosen: all).
    /// </summary>
    public class PleasantSyncProperties : ICloneable
    {
        public string Url = string.Empty;
        public Guid CredentialsId = Guid.Empty;
        [XmlIgnore]
        public string CredPwd = string.Empty;
        public int SyncType;
        public SyncOptions.SyncDeleteOptions DeleteOption;
        public bool FlatSync;
        public SerializableDictionary<Guid, CheckState> SyncFolderIds = new SerializableDictionary<Guid, CheckState>();
        public DateTime LastSync = DateTime.MinValue;

        public object Clone()
        {
            PleasantSyncProperties copy = (PleasantSyncProperties)MemberwiseClone();
            if (SyncFolderIds != null)
            {
                copy.SyncFolderIds = new SerializableDictionary<Guid, CheckState>();
                foreach (KeyValuePair<Guid, CheckState> pair in SyncFolderIds)
                    copy.SyncFolderIds.Add(pair.Key, pair.Value);
            }
            return copy;
        }
    }

    /// <summary>A folder of the server's tree with its sub folders and entries (JSON).</summary>
    [DataContract]
    public class PleasantFolder
    {
        [DataMember] public Guid Id { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public List<PleasantFolder> Children { get; set; }
        [DataMember] public List<PleasantCredential> Credentials { get; set; }
    }

    /// <summary>An entry of the server; its password is read on its own.</summary>
    [DataContract]
    public class PleasantCredential
    {
        [DataMember] public Guid Id { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public string Username { get; set; }
        [DataMember] public string Url { get; set; }
        [DataMember] public string Notes { get; set; }
    }

    [DataContract]
    internal class PleasantToken
    {
        [DataMember(Name = "access_token")] public string AccessToken { get; set; }
    }
}
