using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml.Linq;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;

namespace CloudAdminCommon.Helper
{
    /// <summary>
    /// Exports connections to a ';'-separated file in the layout the CSV import reads: a header
    /// of column names, then one line per connection; FolderName is the folder path below the
    /// exported folder, joined with '\'.
    /// </summary>
    public class CsvExportHelper
    {
        /// <summary>All columns, in the order written when InternalSettings.CsvColumns is empty.</summary>
        private static readonly string[] AllColumns =
        {
            "FolderName", "ConnectionName", "ConnectionDestination", "ConnectionDescription", "ConnectionPort", "ConnectionProtocol",
            "ConnectionUrl", "ConnectionMACAddress", "ConnectionIpAddress", "ConnectionCustom1", "ConnectionCustom2", "ConnectionCustom3",
            "ConnectionExternalId", "ConnectionImageId", "ConnectionId", "FolderId", "FolderDescription", "FolderExternalId"
        };

        private Guid m_StartId;

        /// <summary>
        /// The connections to export: the connection itself, or every connection below the
        /// folder. An id of no item is reported to the messages (in silent mode to the output
        /// file) and throws ArgumentException.
        /// </summary>
        public List<Guid> GetIdListForExportCsv(Guid itemId)
        {
            IBaseItem item = DataAccessor.BaseItemGet(itemId);
            if (item == null)
            {
                string message = "No item has the id " + itemId + "; nothing was exported.";
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, "Export", message);
                throw new ArgumentException(message);
            }

            m_StartId = item.NodeTypeId == NodeTypeIds.Connection ? item.ParentItemId : itemId;
            List<Guid> ids = new List<Guid>();
            AddConnections(item, ids);
            return ids;
        }

        /// <summary>Writes the connections with the columns (null or empty: AllColumns) to the file.</summary>
        public void ExportCsv(string file, List<Guid> ids, List<string> columns)
        {
            IList<string> heads = columns == null || columns.Count == 0 ? (IList<string>)AllColumns : columns;
            StringBuilder csv = new StringBuilder(string.Join(";", heads) + Environment.NewLine);
            foreach (Guid id in ids)
            {
                IBaseItem item = DataAccessor.BaseItemGet(id);
                IBaseItem folder = DataAccessor.BaseItemGet(item.ParentItemId);
                XElement props = Parse(DataAccessor.PropertiesGet(id, item.NodeTypeId, NodeRolePropertyIds.ConnectionProperties));
                List<string> cells = new List<string>();
                foreach (string head in heads)
                    cells.Add(Cell(head, item, folder, props));
                csv.Append(string.Join(";", cells) + Environment.NewLine);
            }
            File.WriteAllText(file, csv.ToString());
        }

        private void AddConnections(IBaseItem item, List<Guid> ids)
        {
            if (item.NodeTypeId == NodeTypeIds.Connection)
                ids.Add(item.ItemId);
            else
                foreach (IBaseItem child in DataAccessor.BaseItemGetChilds(item.ItemId))
                    AddConnections(child, ids);
        }

        private string Cell(string head, IBaseItem item, IBaseItem folder, XElement props)
        {
            switch (head.ToLowerInvariant())
            {
                case "foldername": return FolderPath(item.ParentItemId);
                case "connectionname": return item.Text;
                case "connectiondescription": return item.Description;
                case "connectionexternalid": return item.ExternalId;
                case "connectionimageid": return item.ImageId == Guid.Empty ? string.Empty : item.ImageId.ToString();
                case "connectionid": return item.ItemId.ToString();
                case "folderid": return item.ParentItemId.ToString();
                case "folderdescription": return folder == null ? string.Empty : folder.Description;
                case "folderexternalid": return folder == null ? string.Empty : folder.ExternalId;
                case "connectiondestination": return Value(props, "Destination");
                case "connectionport": return Value(props, "Port");
                case "connectionprotocol": return Value(props, "Protocol");
                case "connectionurl": return Value(props, "Url");
                case "connectionmacaddress": return Value(props, "MACAddress");
                case "connectionipaddress": return Value(props, "IpAddress");
                case "connectioncustom1": return Value(props, "Custom1");
                case "connectioncustom2": return Value(props, "Custom2");
                case "connectioncustom3": return Value(props, "Custom3");
                default: return string.Empty;
            }
        }

        /// <summary>The names of the folders from below the exported folder down to the item's folder.</summary>
        private string FolderPath(Guid folderId)
        {
            List<string> names = new List<string>();
            for (IBaseItem folder = DataAccessor.BaseItemGet(folderId); folder != null && folder.ItemId != m_StartId; folder = DataAccessor.BaseItemGet(folder.ParentItemId))
                names.Insert(0, folder.Text);
            return string.Join("\\", names);
        }

        private static XElement Parse(string xml)
        {
            return string.IsNullOrEmpty(xml) ? null : XElement.Parse(xml);
        }

        private static string Value(XElement props, string name)
        {
            XElement value = props == null ? null : props.Element(name);
            return value == null ? string.Empty : value.Value;
        }
    }
}
