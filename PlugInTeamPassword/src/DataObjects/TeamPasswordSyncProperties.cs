using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using CloudAdminCommon.Helper;

namespace PlugInTeamPassword.DataObjects
{
    /// <summary>Settings of a credential folder synced from a Team Password Manager: its API URL and the login (password protected with vSecureIT2).</summary>
    public class TeamPasswordSyncProperties : ICloneable
    {
        public string Url = string.Empty;
        public string Username = string.Empty;
        public byte[] Password;
        public int SyncType;
        public SyncOptions.SyncDeleteOptions DeleteOption;
        public bool FlatSync;
        public DateTime LastSync = DateTime.MinValue;

        public object Clone()
        {
            return MemberwiseClone();
        }
    }

    [DataContract]
    public class TeamPasswordProject
    {
        [DataMember(Name = "id")] public int Id { get; set; }
        [DataMember(Name = "name")] public string Name { get; set; }
        [DataMember(Name = "parent_id")] public int ParentId { get; set; }
    }

    /// <summary>A password entry; Password and Notes come only with the single entry.</summary>
    [DataContract]
    public class TeamPasswordEntry
    {
        [DataMember(Name = "id")] public int Id { get; set; }
        [DataMember(Name = "name")] public string Name { get; set; }
        [DataMember(Name = "project")] public TeamPasswordProject Project { get; set; }
        [DataMember(Name = "username")] public string Username { get; set; }
        [DataMember(Name = "password")] public string Password { get; set; }
        [DataMember(Name = "notes")] public string Notes { get; set; }
    }
}
