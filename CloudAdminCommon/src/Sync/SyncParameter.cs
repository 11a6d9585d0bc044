using System;
using System.Collections.Generic;
using CloudAdminAPI.DataObjects;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// One folder or connection read from a sync source. Childs is a field so that builders can
    /// pass it by ref. Two parameters are equal when type, external identifier, name and computer
    /// name are equal (a computer found in two sources is added once).
    /// </summary>
    public class SyncParameter
    {
        public Guid NodeTypeId;
        public string Name;
        public string ComputerName;
        public string Description;
        public string ExternalIdentifier;
        public Guid ImageId;
        public ConnectionProtocols Protocol = (ConnectionProtocols)(-1);
        public string Url;
        public string MACAddress;
        public string IPv4;
        public List<string> AdditionalIPv4 = new List<string>();
        public int Port;
        public string Custom1;
        public string Custom2;
        public string Custom3;
        public string ConsoleIdentifier;
        public string HostIdentifier;
        public List<SyncParameter> Childs;

        public override bool Equals(object obj)
        {
            SyncParameter other = obj as SyncParameter;
            return other != null && NodeTypeId == other.NodeTypeId && ExternalIdentifier == other.ExternalIdentifier
                && Name == other.Name && ComputerName == other.ComputerName;
        }

        public override int GetHashCode()
        {
            return NodeTypeId.GetHashCode() ^ (ExternalIdentifier ?? string.Empty).GetHashCode() ^ (Name ?? string.Empty).GetHashCode();
        }
    }

    /// <summary>One credential folder or credential read from a password source; Password is protected with vSecureIT2.</summary>
    public class CredSyncParameter
    {
        public Guid NodeTypeId;
        public string Name;
        public string Username;
        public string Domain;
        public byte[] Password;
        public string Description;
        public string ExternalIdentifier;
        /// <summary>Kept as the current user's private item.</summary>
        public bool Personal;
        public List<CredSyncParameter> Childs;
    }
}
