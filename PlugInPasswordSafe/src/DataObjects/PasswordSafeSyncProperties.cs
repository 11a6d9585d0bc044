/*
 * Sync settings for one credential folder, stored as XML on the folder by the sync and read back
 * to drive silent syncs and credential lookups.
 */
using System;

namespace PlugInPasswordSafe.DataObjects
{
    public class PasswordSafeSyncProperties : ICloneable
    {
        public string HostIp = string.Empty;
        public Guid CredentialsId = Guid.Empty;
        public string CredPwd = string.Empty;
        public string Database = string.Empty;
        public bool FlatSync = true;

        /// <summary>
        /// Zero copies username, domain and password into synced items; any other value blanks them
        /// and makes synced items resolve their credentials externally.
        /// </summary>
        public int SyncType = 0;

        public CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions DeleteOption;

        public DateTime LastSync = DateTime.MinValue;

        /// <summary>
        /// Compares every field except CredPwd, so a password typed at a prompt does not change
        /// equality.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is PasswordSafeSyncProperties))
            { return false; }

            PasswordSafeSyncProperties objToCompare = (PasswordSafeSyncProperties)obj;

            return HostIp.Equals(objToCompare.HostIp) &&
                CredentialsId.Equals(objToCompare.CredentialsId) &&
                Database.Equals(objToCompare.Database) &&
                FlatSync.Equals(objToCompare.FlatSync) &&
                DeleteOption.Equals(objToCompare.DeleteOption) &&
                SyncType.Equals(objToCompare.SyncType) &&
                LastSync.Equals(objToCompare.LastSync);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Shallow copy, enough here because every field is a string, Guid, number, bool, enum or
        /// DateTime; the sync uses it to store a copy with CredPwd blanked.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

    }
}
