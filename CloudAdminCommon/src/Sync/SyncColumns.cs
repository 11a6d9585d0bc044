/*
 * Per-value flags decide which delivered values may overwrite existing items during a merge, with
 * preset sets for Active Directory, virtual machine and credential sources. With every flag false,
 * an update can change only an item's external id and its deleted mark.
 */
namespace CloudAdminCommon.Helper
{
    /// <summary>The values a source delivers; only these are written to existing items.</summary>
    public class SyncColumns
    {
        public bool ConnectionId;
        public bool ConnectionName;
        public bool ConnectionDestination;
        public bool ConnectionDescription;
        public bool ConnectionPort;
        public bool ConnectionProtocol;
        public bool ConnectionUrl;
        public bool ConnectionMACAddress;
        public bool ConnectionIpAddress;
        public bool ConnectionCustom1;
        public bool ConnectionCustom2;
        public bool ConnectionCustom3;
        public bool ConnectionExternalId;
        /// <summary>
        /// When set, a connection's image follows the source's image whenever the two differ.
        /// </summary>
        public bool ConnectionImageId;
        public bool FolderId;
        public bool FolderName;
        public bool FolderDescription;
        public bool FolderExternalId;

        /// <summary>Active Directory: name, destination, description, protocol, custom fields.</summary>
        public static SyncColumns GetADSyncColumns()
        {
            // Port, URL, MAC address, IP address and image stay off, so their stored values
            // survive an Active Directory sync.
            return new SyncColumns
            {
                ConnectionName = true, ConnectionDestination = true, ConnectionDescription = true, ConnectionProtocol = true,
                ConnectionCustom1 = true, ConnectionCustom2 = true, ConnectionCustom3 = true, ConnectionExternalId = true,
                FolderName = true, FolderDescription = true, FolderExternalId = true
            };
        }

        /// <summary>Virtual machines: also MAC and IP address.</summary>
        public static SyncColumns GetVMSyncColumns()
        {
            // Built on the Active Directory set, so changes there carry over to virtual machines.
            SyncColumns columns = GetADSyncColumns();
            columns.ConnectionMACAddress = true;
            columns.ConnectionIpAddress = true;
            return columns;
        }
    }

    /// <summary>The credential values a password source delivers.</summary>
    public class CredSyncColumns
    {
        public bool Name;
        public bool Username;
        public bool Domain;
        public bool Password;
        public bool Description;

        public static CredSyncColumns GetSyncColumns()
        {
            // Every flag is on; the credential merge also creates new credentials with this set.
            return new CredSyncColumns { Name = true, Username = true, Domain = true, Password = true, Description = true };
        }
    }
}
