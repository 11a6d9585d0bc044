/*
 * Data holders for reading a connections CSV file: CsvConnection keeps the fields of one line, and
 * CsvColumns keeps the header names.
 */
using System;
using CloudAdminAPI.DataObjects;

namespace PlugAdminCommon.DataObjects
{
    /// <summary>One data line of a connections CSV file.</summary>
    public class CsvConnection
    {
        public string Name;
        public string Destination;
        public string Description;
        /// <summary>
        /// Protocol starts at the enum value -1 rather than at the enum's zero value; every other
        /// field starts at its type's default.
        /// </summary>
        public ConnectionProtocols Protocol = (ConnectionProtocols)(-1);
        public string Url;
        public string MACAddress;
        public string IpAddress;
        public string Custom1;
        public string Custom2;
        public string Custom3;
        public string ExternalId;
        public Guid ImageId;
        public string Folder;
        public int Port;
    }

    /// <summary>The header names of a connections CSV file (compared without regard to case).</summary>
    public static class CsvColumns
    {
        /// <summary>
        /// Besides the Connection columns, the list holds four Folder columns. None of these four,
        /// and neither ConnectionId, has a field of the same name in CsvConnection.
        /// </summary>
        public const string ConnectionId = "ConnectionId";
        public const string ConnectionName = "ConnectionName";
        public const string ConnectionDestination = "ConnectionDestination";
        public const string ConnectionDescription = "ConnectionDescription";
        public const string ConnectionPort = "ConnectionPort";
        public const string ConnectionProtocol = "ConnectionProtocol";
        public const string ConnectionUrl = "ConnectionUrl";
        public const string ConnectionMACAddress = "ConnectionMACAddress";
        public const string ConnectionIpAddress = "ConnectionIpAddress";
        public const string ConnectionCustom1 = "ConnectionCustom1";
        public const string ConnectionCustom2 = "ConnectionCustom2";
        public const string ConnectionCustom3 = "ConnectionCustom3";
        public const string ConnectionExternalId = "ConnectionExternalId";
        public const string ConnectionImageId = "ConnectionImageId";
        public const string FolderId = "FolderId";
        public const string FolderName = "FolderName";
        public const string FolderDescription = "FolderDescription";
        public const string FolderExternalId = "FolderExternalId";
    }
}
