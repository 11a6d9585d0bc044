/*
 * Builds in-memory trees of SyncParameter entries from a delimited text file or from Active
 * Directory and hands them to CommonSyncHelper.SyncSubObjects inside a DataAccessor transaction,
 * under a start node looked up by ID. SyncCsv and SyncAD are the entry points. Each reads the
 * start node, checks its input, calls a Create...SourceStructureList builder that fills a
 * List<SyncParameter> passed by ref, sets SyncOptions and runs the sync, then saves its props with
 * LastSync set to the current UTC time, except when the CSV run is an import. The AD builders
 * derive a DNS domain from the DC= parts of a distinguished name, open a DirProvider with optional
 * stored credentials, and skip any path listed in the '||'-separated ExcludeOU string. The
 * builders catch their own exceptions, report them through MessagesAccessor.Messages and return
 * false.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

using CloudAdminAPI;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Config;

using CommonHelper.Directory;

using PlugAdminCommon.DataObjects;

using PlugInSync.DataObjects;

namespace PlugInSync.Helper
{
    /// <summary>
    /// Every member is static and the class has no fields, so data moves only through parameters,
    /// ref lists and the props objects that callers pass in.
    /// </summary>
    public class SyncHelper
    {
        /// <summary>
        /// Syncs a csv file to the database
        /// </summary>
        /// <param name="owner">form which called the method</param>
        /// <param name="startItemId">unique node ID</param>
        /// <param name="props">properties for the csv sync folder</param>
        /// <param name="importAction">sync only for import of tree</param>
        public static bool SyncCsv(System.Windows.Forms.IWin32Window owner, Guid startItemId, CsvProperties props, bool importAction, Dictionary<string, string> commands)
        {
            // Passes null as the BackgroundWorker, so neither the builder nor SyncSubObjects gets
            // one, and the bgw != null test after the sync never reaches the EndTransaction(false)
            // branch.
            return SyncHelper.SyncCsv(owner, startItemId, props, null, importAction, commands);
        }
        /// <summary>
        /// Syncs a csv file to the database
        /// </summary>
        /// <param name="owner">form which called the method</param>
        /// <param name="startItemId">unique node ID</param>
        /// <param name="props">properties for the csv sync folder</param>
        public static bool SyncCsv(System.Windows.Forms.IWin32Window owner, Guid startItemId, CsvProperties props, BackgroundWorker bgw, bool importAction, Dictionary<string, string> commands)
        {
            #region messages
            // The start node is read first because its Text goes into the start message; the same
            // object is later the root passed to SyncSubObjects.
            IBaseItem startNode = DataAccessor.BaseItemGet(startItemId);
            MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, string.Empty, string.Format(PlugInSync.Properties.Resources.SyncCsvStart, startNode.Text), false);
            #endregion

            #region check commands
            // Command overrides are applied to a clone, so the caller's props keeps its own
            // SourceFile and DeleteOption; only LastSync is changed on props later, and props is
            // what gets serialized and saved.
            CsvProperties unchangeObj = (CsvProperties)props.Clone();
            if (commands != null)
            {
                // Both overrides share one try. If DeleteOption fails to parse, the exception is
                // swallowed, the SourceFile override already applied stays, and DeleteOption keeps
                // the value from props. Enum.Parse here is case-sensitive and also accepts numeric
                // strings.
                try
                {
                    if (commands.ContainsKey("SourceFile"))
                    {
                        unchangeObj.SourceFile = commands["SourceFile"];
                    }
                    if (commands.ContainsKey("DeleteOption"))
                    {
                        unchangeObj.DeleteOption = (SyncOptions.SyncDeleteOptions)Enum.Parse(typeof(SyncOptions.SyncDeleteOptions), commands["DeleteOption"]);
                    }
                }
                catch (Exception)
                {
                }
            }
            #endregion

            #region check import file
            // Checks the possibly overridden path; a null or empty SourceFile also makes
            // File.Exists false, so the run stops with an info message before any transaction is
            // opened.
            if (!File.Exists(unchangeObj.SourceFile))
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, PlugInSync.Properties.Resources.FileNotSpecified);
                return false;
            }
            #endregion

            // Both are filled by CreateCsvSourceStructureList: syncList gets the root-level
            // connections and folders, and importedColumns gets a flag for each recognized header
            // column and is passed on to SyncSubObjects.
            List<SyncParameter> syncList = new List<SyncParameter>();
            SyncColumns importedColumns = new SyncColumns();

            // A false return means the file could not be read or a row could not be placed; the
            // builder has already posted the error, so nothing more is reported here. A file with
            // no lines returns true with an empty list, and the sync still runs.
            if (!SyncHelper.CreateCsvSourceStructureList(unchangeObj, ref syncList, ref importedColumns, bgw))
            {
                return false;
            }

            #region set sync options
            // SyncExternalId is always off for CSV runs. DeleteOption comes from the clone so a
            // command override takes effect, while ImportOnly and MessageImport are read from
            // props.
            SyncOptions syncOptions = new SyncOptions();
            syncOptions.DeleteOption = unchangeObj.DeleteOption;
            syncOptions.SyncExternalId = false;
            syncOptions.ImportOnly = props.ImportOnly;
            syncOptions.MessageImport = props.MessageImport;
            #endregion

            // The transaction covers only the SyncSubObjects call; the builder above ran before it
            // was opened.
            DataAccessor.StartTransaction();
            Dictionary<Guid, string> importedDestinations = null;
            CommonSyncHelper.SyncSubObjects(owner, startNode, syncList, syncOptions, importedColumns, bgw, ref importedDestinations);
            // Cancellation is checked only once, after the whole SyncSubObjects call; a cancelled
            // run closes the transaction with false, skips the LastSync update and returns false.
            if (bgw != null && bgw.CancellationPending)
            {
                DataAccessor.EndTransaction(false);
                return false;
            }
            DataAccessor.EndTransaction(true);

            // For an import (importAction true) the folder's stored properties, including
            // LastSync, are left untouched; otherwise props is serialized to XML and saved under
            // the Sync_Folder_Csv properties ID of the start item.
            if (!importAction)
            {
                // update last sync in props structure
                props.LastSync = DateTime.UtcNow;
                DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = startItemId, PropertiesId = BaseIds.NodeRolePropertyIds.Sync_Folder_Csv, XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(CsvProperties), props) });
            }

            return true;
        }

        /// <summary>
        /// Syncs the items from active directory
        /// </summary>
        /// <param name="owner">form which called the method</param>
        /// <param name="startItemId">unique node ID</param>
        /// <param name="props">properties for the active directory sync folder</param>
        public static bool SyncAD(System.Windows.Forms.IWin32Window owner, Guid startItemId, ActiveDirectoryProperties props)
        {
            #region messages
            // As in SyncCsv, startNode is looked up before any check; it supplies the text for the
            // start message and is the root for the sync and for the tree refresh.
            IBaseItem startNode = DataAccessor.BaseItemGet(startItemId);
            MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, string.Empty, string.Format(PlugInSync.Properties.Resources.SyncADStart, startNode.Text), false);
            #endregion

            // OU may hold one distinguished name or, for group syncs, several separated by
            // Environment.NewLine; only an entirely empty value is rejected here.
            if (string.IsNullOrEmpty(props.OU))
            {
                MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, PlugInSync.Properties.Resources.OUNotSpecified);
                return false;
            }
            #region check credentials
            // Credentials are looked up only when a credentials item is set; Guid.Empty means the
            // builders call GetDirProvider.GetProvider with the domain alone.
            if (!props.CredentialsId.Equals(Guid.Empty))
            {
                CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                if (cred == null)
                {
                    MessagesAccessor.Messages.AddMessage(owner, MessageTypes.Info, PlugInSync.Properties.Resources.Sync_SaveFailedTitle, CloudAdminResources.Resources.SyncErrorReadingCreds);
                    return false;
                }
                // When the stored credentials demand a prompt, the password is asked for once here
                // and kept in props.CredPwd, which the builders pass to GetProvider instead of the
                // stored password. Silent mode or a missing owner window ends the run without a
                // message, as does closing the dialog with anything but OK.
                if (cred.CredentialsProperties.AlwaysPromptForPassword)
                {
                    if (ConfigDataAccessor.RunInSilentMode || owner == null)
                    {
                        return false;
                    }

                    CloudAdminCommon.Dialogs.PasswordDialog dlgCredentials = new CloudAdminCommon.Dialogs.PasswordDialog(false);
                    dlgCredentials.CustomTitle = string.Format(CloudAdminResources.Resources.SyncEnterPwdForCred, cred.BaseItem.Text);
                    if (dlgCredentials.ShowDialog(owner) != System.Windows.Forms.DialogResult.OK)
                    {
                        return false;
                    }
                    props.CredPwd = dlgCredentials.Password;
                }
            }
            #endregion
            #region create structure
            // The wait cursor is set inside the try so that the finally block restores the default
            // cursor on every exit, including the early returns from the builders.
            try
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                List<SyncParameter> syncList = new List<SyncParameter>();
                // OU syncs walk the directory tree under props.OU; group syncs read the members of
                // the listed groups. Any other SyncType adds nothing, and the sync continues with
                // an empty list.
                if (props.SyncType == ActiveDirectoryProperties.ADSyncType.OU)
                {
                    if (!CreateADSourceStructureList_OU(props, ref syncList))
                    {
                        return false;
                    }
                }
                else if (props.SyncType == ActiveDirectoryProperties.ADSyncType.Group)
                {
                    if (!CreateADSourceStructureList_Groups(props, ref syncList))
                    {
                        return false;
                    }
                }

                #region set sync options
                SyncOptions syncOptions = new SyncOptions();
                syncOptions.DeleteOption = props.DeleteOption;
                syncOptions.ImportOnly = props.ImportOnly;
                syncOptions.IgnoreDestination = props.IgnoreDestination;
                #endregion

                // Unlike SyncCsv, this calls the SyncSubObjects overload without a
                // BackgroundWorker and with the fixed AD column set from
                // SyncColumns.GetADSyncColumns, so the run has no cancellation point.
                DataAccessor.StartTransaction();
                Dictionary<Guid, string> importedDestinations = null;
                CommonSyncHelper.SyncSubObjects(owner, startNode, syncList, syncOptions, SyncColumns.GetADSyncColumns(), ref importedDestinations);

                // Any exception in this block lands in the catch, which closes the transaction
                // with false and returns false without posting a message.
                DataAccessor.EndTransaction(true);
                // update last sync in props structure
                props.LastSync = DateTime.UtcNow;
                // props is serialized under the Sync_Folder_ActiveDirectory properties ID; the
                // start node's children are then refreshed unless the application runs in silent
                // mode.
                DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = startItemId, PropertiesId = BaseIds.NodeRolePropertyIds.Sync_Folder_ActiveDirectory, XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(ActiveDirectoryProperties), props) });
                // refresh role treeview
                if (!ConfigDataAccessor.RunInSilentMode)
                {
                    DesktopAccessor.DesktopInterface.RefreshNodeChilds(startNode);
                }
            }
            catch (Exception ex)
            {
                DataAccessor.EndTransaction(false);
                return false;
            }
            finally
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            #endregion
            return true;
        }

        /// <summary>
        /// Creates the structure list Object to sync with database
        /// </summary>
        /// <returns>true if operation was successful</returns>
        public static bool CreateCsvSourceStructureList(CsvProperties props, ref List<SyncParameter> syncList, ref SyncColumns syncColumns, BackgroundWorker bgw)
        {
            // Reads the whole file into memory, maps header names to column positions, then turns
            // each data row into a connection SyncParameter placed at the root of syncList or
            // under a folder path. Rows with the wrong cell count are collected and reported in
            // one error message. Any exception posts an error and returns false, leaving whatever
            // was already added in syncList.
            try
            {
                // A null syncColumns is replaced, and because it is passed by ref the caller sees
                // the new object.
                if (syncColumns == null)
                {
                    syncColumns = new SyncColumns();
                }
                string[] allLines = File.ReadAllLines(props.SourceFile);

                // A file with no lines returns true with syncList unchanged and no column flagged.
                if (allLines == null || allLines.GetLength(0) == 0)
                {
                    return true;
                }
                // The first line is the header. It is split on the single Delimiter character with
                // no quote handling, so 'Name;Destination;Folder' with ';' gives three columns;
                // headLength is the cell count every data row must match.
                string[] heads = allLines[0].Split(props.Delimiter);
                int headLength = heads.GetLength(0);

                // Each index holds the header position of its column, or -1 when the header is
                // absent; the row loop tests for -1 to decide whether to read a cell.
                int connName = -1;
                int connDest = -1;
                int connPort = -1;
                int connDesc = -1;
                int connExtId = -1;
                int connImageId = -1;
                int connProtocol = -1;
                int connUrl = -1;
                int connMac = -1;
                int connIp = -1;
                int connCustom1 = -1;
                int connCustom2 = -1;
                int connCustom3 = -1;
                int folderName = -1;
                int index = 0;
                foreach (string head in heads)
                {
                    // Header names are compared to the CsvColumns constants ignoring case under
                    // the invariant culture. The ConnectionId, FolderId, FolderDescription and
                    // FolderExternalId headers only set their flag in syncColumns and keep no
                    // position, so their cells aren't read into the rows below. If a header
                    // appears twice, the later position wins.
                    if (head.Equals(CsvColumns.ConnectionId, StringComparison.InvariantCultureIgnoreCase))
                    {
                        syncColumns.ConnectionId = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionName, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connName = index;
                        syncColumns.ConnectionName = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionDestination, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connDest = index;
                        syncColumns.ConnectionDestination = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionDescription, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connDesc = index;
                        syncColumns.ConnectionDescription = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionPort, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connPort = index;
                        syncColumns.ConnectionPort = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionProtocol, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connProtocol = index;
                        syncColumns.ConnectionProtocol = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionUrl, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connUrl = index;
                        syncColumns.ConnectionUrl = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionMACAddress, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connMac = index;
                        syncColumns.ConnectionMACAddress = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionIpAddress, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connIp = index;
                        syncColumns.ConnectionIpAddress = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionCustom1, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connCustom1 = index;
                        syncColumns.ConnectionCustom1 = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionCustom2, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connCustom2 = index;
                        syncColumns.ConnectionCustom2 = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionCustom3, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connCustom3 = index;
                        syncColumns.ConnectionCustom3 = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionExternalId, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connExtId = index;
                        syncColumns.ConnectionExternalId = true;
                    }
                    else if (head.Equals(CsvColumns.ConnectionImageId, StringComparison.InvariantCultureIgnoreCase))
                    {
                        connImageId = index;
                        syncColumns.ConnectionImageId = true;
                    }
                    else if (head.Equals(CsvColumns.FolderId, StringComparison.InvariantCultureIgnoreCase))
                    {
                        syncColumns.FolderId = true;
                    }
                    else if (head.Equals(CsvColumns.FolderName, StringComparison.InvariantCultureIgnoreCase))
                    {
                        folderName = index;
                        syncColumns.FolderName = true;
                    }
                    else if (head.Equals(CsvColumns.FolderDescription, StringComparison.InvariantCultureIgnoreCase))
                    {
                        syncColumns.FolderDescription = true;
                    }
                    else if (head.Equals(CsvColumns.FolderExternalId, StringComparison.InvariantCultureIgnoreCase))
                    {
                        syncColumns.FolderExternalId = true;
                    }
                    // index advances for every header, matched or not, so positions stay aligned
                    // with the cells of the data rows.
                    index += 1;
                }

                bool firstLine = true;
                List<int> linesWrong = new List<int>();
                int i = 0;

                #region go through lines
                foreach (string line in allLines)
                {
                    if (firstLine)
                    {
                        firstLine = false;
                        continue;
                    }
                    i++;
                    string[] cells = line.Split(props.Delimiter);
                    // A row whose cell count differs from the header's is listed in linesWrong and
                    // produces no entry. This includes a blank line, which splits into one empty
                    // cell, whenever there is more than one column.
                    if (cells.GetLength(0) != headLength)
                    {
                        // count error
                        linesWrong.Add(i);
                    }
                    else
                    {
                        // Only columns present in the header are copied; absent ones keep
                        // CsvConnection's defaults.
                        CsvConnection connection = new CsvConnection();

                        if (connName > -1)
                        {
                            connection.Name = cells[connName];
                        }
                        if (connDest > -1)
                        {
                            connection.Destination = cells[connDest];
                        }
                        if (connDesc > -1)
                        {
                            connection.Description = cells[connDesc];
                        }
                        // An unparsable protocol becomes the out-of-range enum value -1 instead of
                        // failing the row. Enum.Parse is case-sensitive here and also accepts
                        // numeric strings.
                        if (connProtocol > -1)
                        {
                            try
                            {
                                connection.Protocol = (ConnectionProtocols)Enum.Parse(typeof(ConnectionProtocols), cells[connProtocol]);
                            }
                            catch (Exception)
                            {
                                connection.Protocol = (ConnectionProtocols)(-1);
                            }
                        }
                        if (connUrl > -1)
                        {
                            connection.Url = cells[connUrl];
                        }
                        if (connMac > -1)
                        {
                            connection.MACAddress = cells[connMac];
                        }
                        if (connIp > -1)
                        {
                            connection.IpAddress = cells[connIp];
                        }
                        if (connCustom1 > -1)
                        {
                            connection.Custom1 = cells[connCustom1];
                        }
                        if (connCustom2 > -1)
                        {
                            connection.Custom2 = cells[connCustom2];
                        }
                        if (connCustom3 > -1)
                        {
                            connection.Custom3 = cells[connCustom3];
                        }
                        if (connExtId > -1)
                        {
                            connection.ExternalId = cells[connExtId];
                        }
                        // Guid.TryParse sets ImageId to Guid.Empty when the cell isn't a GUID, so
                        // an empty or malformed cell yields Guid.Empty.
                        if (connImageId > -1)
                        {
                            Guid.TryParse(cells[connImageId], out connection.ImageId);
                        }
                        if (folderName > -1)
                        {
                            connection.Folder = cells[folderName];
                        }
                        // A port that Convert.ToInt32 can't parse, that overflows Int32, or that
                        // is an empty cell throws and is ignored, so Port keeps its default.
                        if (connPort > -1)
                        {
                            try
                            {
                                connection.Port = Convert.ToInt32(cells[connPort]);
                            }
                            catch (Exception)
                            {
                            }
                        }

                        #region search folder
                        // The folder lookup runs only for a non-empty folder cell. GetFolderObject
                        // returns the deepest folder of a backslash path, creating missing levels
                        // inside syncList, and the connection goes into that folder's Childs; rows
                        // without a folder go to the root list.
                        SyncParameter folder = null;
                        if (!string.IsNullOrEmpty(connection.Folder))
                        {
                            folder = GetFolderObject(syncList, cells[folderName]);
                        }
                        if (folder == null)
                        {
                            // if empty add it to root
                            syncList.Add(GetConnectionObject(connection));
                        }
                        else
                        {
                            // add to specific folder
                            folder.Childs.Add(GetConnectionObject(connection));
                        }
                        #endregion
                    }
                }
                #endregion
                // The wrong rows are reported together, e.g. '2, 5', but they don't make the
                // method return false; the valid rows are still synced.
                if (linesWrong.Count > 0)
                {
                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, PlugInSync.Properties.Resources.Error_CSV_Import, string.Join(", ", linesWrong.ConvertAll(n => n.ToString()).ToArray()));
                }
            }
            catch (Exception ex)
            {
                // Posted with a null owner, like every other builder error in this class; syncList
                // may already hold rows added before the failure.
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, PlugInSync.Properties.Resources.Error_CSV_Import, ex);
                // file not available or access denied
                return false;
            }
            return true;
        }
        /// <summary>
        /// Maps a parsed CSV row onto a connection-type SyncParameter: Destination becomes
        /// ComputerName, ExternalId becomes ExternalIdentifier and IpAddress becomes IPv4; the
        /// other fields carry over under the same names.
        /// </summary>
        private static SyncParameter GetConnectionObject(CsvConnection conn)
        {
            return new SyncParameter()
            {
                ComputerName = conn.Destination,
                Description = conn.Description,
                ExternalIdentifier = conn.ExternalId,
                ImageId = conn.ImageId,
                Name = conn.Name,
                NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection,
                Protocol = conn.Protocol,
                Url = conn.Url,
                MACAddress = conn.MACAddress,
                IPv4 = conn.IpAddress,
                Port = conn.Port,
                Custom1 = conn.Custom1,
                Custom2 = conn.Custom2,
                Custom3 = conn.Custom3
            };
        }
        /// <summary>
        /// Resolves a backslash-separated path level by level. For 'Berlin\Office' it looks in
        /// syncList for a FolderConnections entry named exactly 'Berlin' (case-sensitive), creates
        /// it if missing, then recurses with 'Office' into Berlin's Childs and returns the folder
        /// found or created there.
        /// </summary>
        private static SyncParameter GetFolderObject(List<SyncParameter> syncList, string folderName)
        {
            string[] names = folderName.Split('\\');
            string firstName = names[0];
            SyncParameter folder = syncList.Find(cp => cp.Name == firstName && cp.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections);
            // New folders get an empty Childs list here; both the recursion and the caller add to
            // Childs, so a folder must always have a list.
            if (folder == null)
            {
                // folder does not exists - create it!
                folder = new SyncParameter();
                folder.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections;
                folder.Name = firstName;
                folder.Childs = new List<SyncParameter>();
                syncList.Add(folder);
            }
            if (names.GetLength(0) == 1)
            {
                return folder;
            }
            else
            {
                // Removes the first segment and its separator: 'Berlin\Office\Desk' becomes
                // 'Office\Desk'. A trailing backslash, as in 'Berlin\', leaves an empty remainder
                // and yields a child folder with an empty name.
                folderName = folderName.Remove(0, firstName.Length + 1);
                return GetFolderObject(folder.Childs, folderName);
            }
        }

        /// <summary>
        /// Creates the structure list Object to sync with database by given active directory groups
        /// </summary>
        /// <param name="props">properties holding the groups to sync with the database</param>
        /// <param name="syncList">current folder object which should be filled</param>
        /// <returns>true if operation was successful</returns>
        public static bool CreateADSourceStructureList_Groups(ActiveDirectoryProperties props, ref List<SyncParameter> syncList)
        {
            // Here props.OU lists group distinguished names, one per line. Each group is read
            // through its own DirProvider, and every member becomes a connection entry unless the
            // OS-type or disabled-account filter drops it. Members are read by binding each member
            // DN in turn with SetDirObject, so the Get...ForObject calls below refer to the
            // current member.
            try
            {
                string[] ous = props.OU.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string ou in ous)
                {
                    // Builds the DNS domain from the DC= parts in order:
                    // 'CN=Servers,OU=Groups,DC=corp,DC=example,DC=com' gives 'corp.example.com'.
                    // Only parts starting with an uppercase 'DC=' and no leading space count; with
                    // no DC= part the domain stays empty.
                    string[] ouSplitted = ou.Split(new char[] { ',' });
                    string domain = string.Empty;
                    foreach (string ouSplittedItem in ouSplitted)
                    {
                        if (ouSplittedItem.StartsWith("DC="))
                        {
                            string dc = ouSplittedItem.Replace("DC=", string.Empty);
                            domain += dc + ".";
                        }
                    }
                    if (domain.EndsWith("."))
                    {
                        domain = domain.Substring(0, domain.Length - 1);
                    }

                    // With a credentials item set, the user name comes from it, and the password
                    // is either the one prompted for in SyncAD (props.CredPwd) or the stored one
                    // passed through vSecureIT2.GetClearTextPassword. A missing credentials item
                    // throws, and the catch turns that into a false return.
                    DirProvider adCon = null;
                    if (!Guid.Empty.Equals(props.CredentialsId))
                    {
                        CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                        if (cred == null)
                        {
                            throw new Exception(CloudAdminResources.Resources.SyncErrorReadingCreds);
                        }
                        adCon = GetDirProvider.GetProvider(domain, cred.CredentialsProperties.Username, cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password));
                    }
                    else
                    {
                        adCon = GetDirProvider.GetProvider(domain);
                    }

                    // A group that can't be bound is skipped without a message, and the loop goes
                    // on with the next line.
                    if (adCon.SetDirObject(ou))
                    {
                        foreach (string user in adCon.GetStringCollectionForObject("member"))
                        {
                            adCon.SetDirObject(user);

                            // filter for only computers
                            if (props.SyncOnlyOSType != ActiveDirectoryProperties.SyncOSType.All)
                            {
                                // The OS filter reads the bound member like the other fields
                                // here; an entry without operatingSystem counts as an empty os.
                                string os = adCon.GetStringForObject("operatingSystem") ?? string.Empty;
                                // The OS test is a case-insensitive substring check for 'server':
                                // 'Enterprise Server Edition' counts as a server, 'Desktop
                                // Edition' as a client, and an empty operatingSystem as a client.
                                if (props.SyncOnlyOSType == ActiveDirectoryProperties.SyncOSType.Servers)
                                {
                                    if (!os.ToLower().Contains("server"))
                                    {
                                        continue;
                                    }
                                }
                                else if (props.SyncOnlyOSType == ActiveDirectoryProperties.SyncOSType.Clients)
                                {
                                    if (os.ToLower().Contains("server"))
                                    {
                                        continue;
                                    }
                                }
                            }

                            // filter for deactivated computers
                            int flags = adCon.GetInt32ForObject("userAccountControl");
                            // userAccountControl is read for every member that passed the OS
                            // filter but is tested only when deactivated objects are excluded.
                            if (!props.SyncDeactivatedObjects)
                            {
                                // Flags 0x0002 = Computer Disabled
                                if ((flags & 0x0002) > 0)
                                {
                                    continue;
                                }
                            }

                            #region get sid
                            // The SID becomes the concatenated decimal values of its bytes with no
                            // separator, e.g. bytes 1, 5, 21 give '1521'; this string is the
                            // entry's ExternalIdentifier. A member without objectSid gets an empty
                            // string.
                            byte[] sid = adCon.GetByteArrayForObject("objectSid");
                            string strSid = string.Empty;
                            if (sid != null)
                            {
                                foreach (byte part in sid)
                                {
                                    strSid += part.ToString();
                                }
                            }
                            #endregion

                            SyncParameter child = new SyncParameter();
                            child.Description = adCon.GetStringForObject("Description");

                            #region custom
                            // Custom1 to Custom3 hold attribute names from props; each is read
                            // from the member, and any exception leaves that Custom field unset,
                            // so a bad attribute name doesn't drop the member.
                            if (!string.IsNullOrEmpty(props.Custom1))
                            {
                                try
                                {
                                    child.Custom1 = adCon.GetStringForObject(props.Custom1);
                                }
                                catch (Exception ex)
                                {
                                }
                            }
                            if (!string.IsNullOrEmpty(props.Custom2))
                            {
                                try
                                {
                                    child.Custom2 = adCon.GetStringForObject(props.Custom2);
                                }
                                catch (Exception ex)
                                {
                                }
                            }
                            if (!string.IsNullOrEmpty(props.Custom3))
                            {
                                try
                                {
                                    child.Custom3 = adCon.GetStringForObject(props.Custom3);
                                }
                                catch (Exception ex)
                                {
                                }
                            }
                            #endregion

                            string name = adCon.GetStringForObject("Name");
                            string fqdn = adCon.GetStringForObject("dNSHostName");
                            // For Name 'PC01', dNSHostName 'pc01.corp.example.com' and Description
                            // 'Front desk': NameName gives 'PC01' for both fields, NameFQDN gives
                            // Name 'PC01' and ComputerName the FQDN, both Desc mappings give Name
                            // 'PC01 (Front desk)' and ComputerName the FQDN, and FQDNFQDN uses the
                            // FQDN for both. Any other value leaves both unset.
                            switch (props.NameMapping)
                            {
                                case ActiveDirectoryProperties.SyncNameMapping.NameName:
                                    child.Name = name;
                                    child.ComputerName = child.Name;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameFQDN:
                                    child.Name = name;
                                    child.ComputerName = fqdn;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameDescName:
                                    child.Name = name;
                                    if (!string.IsNullOrEmpty(child.Description)) {
                                        child.Name += " (" + child.Description + ")";
                                    }
                                    child.ComputerName = fqdn;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameDescFQDN:
                                    child.Name = name;
                                    if (!string.IsNullOrEmpty(child.Description))
                                    {
                                        child.Name += " (" + child.Description + ")";
                                    }
                                    child.ComputerName = fqdn;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.FQDNFQDN:
                                    child.Name = fqdn;
                                    child.ComputerName = child.Name;
                                    break;
                            }
                            child.ExternalIdentifier = strSid;
                            child.Protocol = props.Protocol;
                            child.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection;
                            // syncList is passed by ref and may be null on entry; it is created on
                            // the first member that passes the filters, so a caller that passes
                            // null gets null back when none does.
                            if (syncList == null)
                            {
                                syncList = new List<SyncParameter>();
                            }
                            // A child is added only if Contains finds no equal entry under
                            // SyncParameter's equality; this is the only duplicate check across
                            // the listed groups.
                            if (!syncList.Contains(child))
                            {
                                syncList.Add(child);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // One failing group stops the remaining groups. Entries from earlier groups stay
                // in syncList, but SyncAD returns on false without syncing them.
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, PlugInSync.Properties.Resources.SyncErrorReadingFromAD, ex);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Creates the structure list Object to sync with database by given active directory items
        /// </summary>
        /// <returns>true if operation was successful</returns>
        public static bool CreateADSourceStructureList_OU(ActiveDirectoryProperties props, ref List<SyncParameter> syncList)
        {
            // Recursive walk of props.OU. The first block lists the OU's direct sub-containers
            // (organizational units, containers, builtInDomain) and recurses into each; the second
            // adds the computers directly in props.OU. With FlatSync all levels add to the same
            // syncList; otherwise each sub-container becomes a FolderConnections entry whose
            // Childs receive its contents. An OU listed in ExcludeOU is skipped together with
            // everything below it.
            try
            {
                if (!OUInExcludes(props.OU, props.ExcludeOU))
                {
                    #region get list of OUs/Containers/builtIn Items and add them additional as structure
                    // Same DC= to DNS-domain derivation as in the group builder; the recursion
                    // only prepends OU= or CN= parts, so every level computes the same domain but
                    // opens its own provider.
                    string[] ouSplitted = props.OU.Split(new char[] { ',' });
                    string domain = string.Empty;
                    foreach (string ouSplittedItem in ouSplitted)
                    {
                        if (ouSplittedItem.StartsWith("DC="))
                        {
                            string dc = ouSplittedItem.Replace("DC=", string.Empty);
                            domain += dc + ".";
                        }
                    }
                    if (domain.EndsWith("."))
                    {
                        domain = domain.Substring(0, domain.Length - 1);
                    }

                    DirProvider adCon = null;
                    if (!Guid.Empty.Equals(props.CredentialsId))
                    {
                        CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                        if (cred == null)
                        {
                            throw new Exception(CloudAdminResources.Resources.SyncErrorReadingCreds);
                        }
                        adCon = GetDirProvider.GetProvider(domain, cred.CredentialsProperties.Username, cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password));
                    }
                    else
                    {
                        adCon = GetDirProvider.GetProvider(domain);
                    }
                    // The OneLevel search returns only direct children. After a positive count the
                    // first result is read directly, and SetNextSearchObject advances until it
                    // returns false.
                    if (adCon.SearchDirObject("(|(objectClass=organizationalUnit)(objectClass=Container)(objectClass=builtInDomain))", props.OU, DirSearchType.OneLevel, new string[] { "Name", "objectGuid", "Description", "objectClass" }, true) > 0)
                    {
                        do
                        {
                            #region get external guid
                            // The objectGuid bytes become a decimal string the same way as SIDs,
                            // and that string is the folder's ExternalIdentifier.
                            byte[] guid = adCon.GetByteArrayForSearchObject("objectGuid");
                            string strGuid = string.Empty;
                            foreach (byte part in guid)
                            {
                                strGuid += part.ToString();
                            }
                            #endregion
                            #region get object class
                            System.Collections.Specialized.StringCollection col = CommonHelper.Helper.Helper.StringCollectionToUpper(adCon.GetStringCollectionForSearchObject("objectClass"));
                            #endregion
                            SyncParameter child = new SyncParameter();

                            string objectNameIdentifier = string.Empty;
                            // objectClass values are upper-cased before the test, so the RDN
                            // prefix is 'OU=' for organizational units and 'CN=' for containers
                            // and builtInDomain objects; it is needed to rebuild the child's
                            // distinguished name below.
                            if (col.Contains("ORGANIZATIONALUNIT"))
                            {
                                objectNameIdentifier = "OU=";
                            }
                            else if (col.Contains("CONTAINER"))
                            {
                                objectNameIdentifier = "CN=";
                            }
                            else
                            {
                                objectNameIdentifier = "CN=";
                            }

                            child.Description = adCon.GetStringForSearchObject("Description");
                            child.Name = adCon.GetStringForSearchObject("Name");
                            child.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections;
                            child.ExternalIdentifier = strGuid;
                            child.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections;

                            // Inside a do-while, continue jumps to the while condition, so
                            // SetNextSearchObject still advances. Without IncludeStructure no
                            // sub-container is entered at all, and only computers directly in
                            // props.OU are collected.
                            if (!props.IncludeStructure)
                            {
                                continue;
                            }

                            // Rebuilds the child DN from its Name: 'Berlin' under
                            // 'OU=Sales,DC=corp,DC=com' gives 'OU=Berlin,OU=Sales,DC=corp,DC=com',
                            // and 'Smith, Jones' becomes 'OU=Smith\, Jones,...' because commas are
                            // escaped. An ExcludeOU entry must equal this exact string to exclude
                            // the branch.
                            string objectPath = objectNameIdentifier + child.Name.Replace(@",", @"\,") + "," + props.OU;

                            if (OUInExcludes(objectPath, props.ExcludeOU))
                            {
                                continue;
                            }

                            // clone for childs
                            ActiveDirectoryProperties childs = (ActiveDirectoryProperties)props.Clone();
                            // The clone's OU is replaced with the child path, so the caller's
                            // props keeps its own OU for the computer search that follows.
                            childs.OU = objectPath;

                            // In flat mode the folder entry built above is dropped, and the
                            // sub-container's computers and deeper levels go into the same
                            // syncList; otherwise the folder is added first and its new Childs
                            // list is filled by the recursive call. The recursive call's return
                            // value isn't checked: a failing level has already posted its error,
                            // and the loop continues with the next sibling.
                            if (props.FlatSync)
                            {
                                // flat sync.. use same node
                                CreateADSourceStructureList_OU(childs, ref syncList);
                            }
                            else
                            {
                                // add to current node
                                syncList.Add(child);
                                child.Childs = new List<SyncParameter>();
                                CreateADSourceStructureList_OU(childs, ref child.Childs);
                            }
                        }
                        while (adCon.SetNextSearchObject());
                    }
                    #endregion
                }

                // Second pass over the same OU: the exclusion test is repeated and a new provider
                // is opened for the computer search.
                if (!OUInExcludes(props.OU, props.ExcludeOU))
                {
                    #region add computers in current OU to structure
                    string[] ouSplitted = props.OU.Split(new char[] { ',' });
                    string domain = string.Empty;
                    foreach (string ouSplittedItem in ouSplitted)
                    {
                        if (ouSplittedItem.StartsWith("DC="))
                        {
                            string dc = ouSplittedItem.Replace("DC=", string.Empty);
                            domain += dc + ".";
                        }
                    }
                    if (domain.EndsWith("."))
                    {
                        domain = domain.Substring(0, domain.Length - 1);
                    }

                    DirProvider adCon = null;
                    if (!Guid.Empty.Equals(props.CredentialsId))
                    {
                        CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                        if (cred == null)
                        {
                            throw new Exception(CloudAdminResources.Resources.SyncErrorReadingCreds);
                        }
                        adCon = GetDirProvider.GetProvider(domain, cred.CredentialsProperties.Username, cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password));
                    }
                    else
                    {
                        adCon = GetDirProvider.GetProvider(domain);
                    }
                    // searchFields always contains operatingSystem and userAccountControl plus any
                    // Custom attribute names, so the filters and custom reads below find their
                    // values in the search result.
                    string[] searchFields = GetComputerSearchFieldsList(props);
                    if (adCon.SearchDirObject("objectCategory=computer", props.OU, DirSearchType.OneLevel, searchFields, true) > 0)
                    {
                        do
                        {
                            #region filter for deactivated computers
                            // The disabled test comes before the SID and OS reads, so when
                            // SyncDeactivatedObjects is false a disabled computer is skipped
                            // before either is read.
                            int flags = adCon.GetInt32ForSearchObject("userAccountControl");
                            if (!props.SyncDeactivatedObjects)
                            {
                                // Flags 0x0002 = Computer Disabled
                                if ((flags & 0x0002) > 0)
                                {
                                    continue;
                                }
                            }
                            #endregion

                            #region get sid
                            byte[] sid = adCon.GetByteArrayForSearchObject("objectSid");
                            string strSid = string.Empty;
                            foreach (byte part in sid)
                            {
                                strSid += part.ToString();
                            }
                            #endregion

                            #region filter for only computers
                            if (props.SyncOnlyOSType != ActiveDirectoryProperties.SyncOSType.All)
                            {
                                // A computer without operatingSystem is treated as having an empty
                                // string, so it counts as a client and not as a server.
                                string os = adCon.GetStringForSearchObject("operatingSystem") ?? string.Empty;
                                if (props.SyncOnlyOSType == ActiveDirectoryProperties.SyncOSType.Servers)
                                {
                                    if (!os.ToLower().Contains("server"))
                                    {
                                        continue;
                                    }
                                }
                                else if (props.SyncOnlyOSType == ActiveDirectoryProperties.SyncOSType.Clients)
                                {
                                    if (os.ToLower().Contains("server"))
                                    {
                                        continue;
                                    }
                                }
                            }
                            #endregion

                            SyncParameter child = new SyncParameter();

                            #region get description, name and fqdn
                            child.Description = adCon.GetStringForSearchObject("Description");

                            #region custom
                            if (!string.IsNullOrEmpty(props.Custom1))
                            {
                                try
                                {
                                    child.Custom1 = adCon.GetStringForSearchObject(props.Custom1);
                                }
                                catch (Exception ex)
                                {
                                }
                            }
                            if (!string.IsNullOrEmpty(props.Custom2))
                            {
                                try
                                {
                                    child.Custom2 = adCon.GetStringForSearchObject(props.Custom2);
                                }
                                catch (Exception ex)
                                {
                                }
                            }
                            if (!string.IsNullOrEmpty(props.Custom3))
                            {
                                try
                                {
                                    child.Custom3 = adCon.GetStringForSearchObject(props.Custom3);
                                }
                                catch (Exception ex)
                                {
                                }
                            }
                            #endregion

                            // Same name mapping as in the group builder, here read from the search
                            // result instead of a bound object.
                            string name = adCon.GetStringForSearchObject("Name");
                            string fqdn = adCon.GetStringForSearchObject("dNSHostName");
                            switch (props.NameMapping)
                            {
                                case ActiveDirectoryProperties.SyncNameMapping.NameName:
                                    child.Name = name;
                                    child.ComputerName = child.Name;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameFQDN:
                                    child.Name = name;
                                    child.ComputerName = fqdn;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameDescName:
                                    child.Name = name;
                                    if (!string.IsNullOrEmpty(child.Description)) {
                                        child.Name += " (" + child.Description + ")";
                                    }
                                    child.ComputerName = fqdn;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameDescFQDN:
                                    child.Name = name;
                                    if (!string.IsNullOrEmpty(child.Description))
                                    {
                                        child.Name += " (" + child.Description + ")";
                                    }
                                    child.ComputerName = fqdn;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.FQDNFQDN:
                                    child.Name = fqdn;
                                    child.ComputerName = child.Name;
                                    break;
                            }
                            #endregion
                            child.ExternalIdentifier = strSid;
                            child.Protocol = props.Protocol;
                            child.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection;
                            // Unlike the group builder there is no Contains check here; every
                            // search result that passes the filters is added.
                            if (syncList == null)
                            {
                                syncList = new List<SyncParameter>();
                            }
                            syncList.Add(child);
                        }
                        while (adCon.SetNextSearchObject());
                    }
                    #endregion
                }
            }
            catch (Exception ex)
            {
                // Any failure at this level, such as a missing credentials item or a search error,
                // posts a message and returns false; in recursive calls the parent then continues
                // with its next sibling.
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, PlugInSync.Properties.Resources.SyncErrorReadingFromAD, ex);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Builds the attribute list for the computer search: six fixed attributes followed by the
        /// non-empty Custom names in order. With Custom1 'department', Custom2 empty and Custom3
        /// 'location', count is 8, and positions 6 and 7 hold 'department' and 'location'. The
        /// counting pass and the filling pass test the same three conditions, which keeps count and
        /// pos in step.
        /// </summary>
        private static string[] GetComputerSearchFieldsList(ActiveDirectoryProperties props)
        {
            int count = 6;
            if (!string.IsNullOrEmpty(props.Custom1))
            {
                count++;
            }
            if (!string.IsNullOrEmpty(props.Custom2))
            {
                count++;
            }
            if (!string.IsNullOrEmpty(props.Custom3))
            {
                count++;
            }
            string[] retVal = new string[count];

            retVal[0] = "Name";
            retVal[1] = "dNSHostName";
            retVal[2] = "objectSid";
            retVal[3] = "Description";
            retVal[4] = "userAccountControl";
            retVal[5] = "operatingSystem";

            int pos = 6;
            if (!string.IsNullOrEmpty(props.Custom1))
            {
                retVal[pos] = props.Custom1;
                pos++;
            }
            if (!string.IsNullOrEmpty(props.Custom2))
            {
                retVal[pos] = props.Custom2;
                pos++;
            }
            if (!string.IsNullOrEmpty(props.Custom3))
            {
                retVal[pos] = props.Custom3;
                pos++;
            }

            return retVal;
        }

        /// <summary>
        /// Reads the computers and sub folders of an AD folder
        /// </summary>
        /// <param name="itemId">unique node ID</param>
        /// <param name="props">properties for the active directory sync folder</param>
        public static bool SyncADFolder(Guid itemId, ActiveDirectoryProperties props)
        {
            // Reads the computers directly in props.OU into entries. Then, if IncludeStructure is
            // set, it lists the OU's direct sub-containers not in ExcludeOU into dirInfo, keyed by
            // the objectGuid string or by Name depending on CompareField. The return value reports
            // whether both directory reads succeeded.
            List<SyncParameter> entries = new List<SyncParameter>();
            IBaseItem fItem = DataAccessor.BaseItemGet(itemId);

            #region sync structure
            try
            {
                if (!OUInExcludes(props.OU, props.ExcludeOU))
                {
                    #region add computers in current OU to structure
                    string[] ouSplitted = props.OU.Split(new char[] { ',' });
                    string domain = string.Empty;
                    foreach (string ouSplittedItem in ouSplitted)
                    {
                        if (ouSplittedItem.StartsWith("DC="))
                        {
                            string dc = ouSplittedItem.Replace("DC=", string.Empty);
                            domain += dc + ".";
                        }
                    }
                    if (domain.EndsWith("."))
                    {
                        domain = domain.Substring(0, domain.Length - 1);
                    }

                    DirProvider adCon = null;
                    if (!Guid.Empty.Equals(props.CredentialsId))
                    {
                        CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                        adCon = GetDirProvider.GetProvider(domain, cred.CredentialsProperties.Username, cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password));
                    }
                    else
                    {
                        adCon = GetDirProvider.GetProvider(domain);
                    }
                    // Only Name, dNSHostName, objectSid and Description are requested, and neither
                    // the OS-type nor the disabled filter is applied here.
                    if (adCon.SearchDirObject("objectCategory=computer", props.OU, DirSearchType.OneLevel, new string[] { "Name", "dNSHostName", "objectSid", "Description" }, true) > 0)
                    {
                        do
                        {
                            #region get sid
                            byte[] sid = adCon.GetByteArrayForSearchObject("objectSid");
                            string strSid = string.Empty;
                            foreach (byte part in sid)
                            {
                                strSid += part.ToString();
                            }
                            #endregion
                            SyncParameter child = new SyncParameter();
                            child.Description = adCon.GetStringForSearchObject("Description");
                            // Only three name mappings are handled here; NameDescName and
                            // NameDescFQDN leave Name and ComputerName unset.
                            switch (props.NameMapping)
                            {
                                case ActiveDirectoryProperties.SyncNameMapping.NameName:
                                    child.Name = adCon.GetStringForSearchObject("Name");
                                    child.ComputerName = child.Name;
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.NameFQDN:
                                    child.Name = adCon.GetStringForSearchObject("Name");
                                    child.ComputerName = adCon.GetStringForSearchObject("dNSHostName");
                                    break;
                                case ActiveDirectoryProperties.SyncNameMapping.FQDNFQDN:
                                    child.Name = adCon.GetStringForSearchObject("dNSHostName");
                                    child.ComputerName = child.Name;
                                    break;
                            }
                            child.ExternalIdentifier = strSid;
                            child.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection;
                            child.Protocol = props.Protocol;
                            entries.Add(child);
                        }
                        while (adCon.SetNextSearchObject());
                    }
                    #endregion
                }
            }
            catch (Exception ex)
            {
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, PlugInSync.Properties.Resources.SyncErrorReadingFromAD, ex);
                return false;
            }
            #endregion

            if (props.IncludeStructure)
            {
                #region add current OU to structure with get objectguid as external id
                // dirInfo maps each sub-container key to the props object of the current OU.
                Dictionary<string, object> dirInfo = new Dictionary<string, object>();
                try
                {
                    if (!OUInExcludes(props.OU, props.ExcludeOU))
                    {
                        #region get list of OUs/Containers/builtIn Items and add them additional as structure
                        string[] ouSplitted = props.OU.Split(new char[] { ',' });
                        string domain = string.Empty;
                        foreach (string ouSplittedItem in ouSplitted)
                        {
                            if (ouSplittedItem.StartsWith("DC="))
                            {
                                string dc = ouSplittedItem.Replace("DC=", string.Empty);
                                domain += dc + ".";
                            }
                        }
                        if (domain.EndsWith("."))
                        {
                            domain = domain.Substring(0, domain.Length - 1);
                        }

                        DirProvider adCon = null;
                        if (!Guid.Empty.Equals(props.CredentialsId))
                        {
                            CredentialsParameter cred = StandardItemHelper.GetCredentials(props.CredentialsId);
                            if (cred == null)
                            {
                                throw new Exception(CloudAdminResources.Resources.SyncErrorReadingCreds);
                            }
                            adCon = GetDirProvider.GetProvider(domain, cred.CredentialsProperties.Username, cred.CredentialsProperties.AlwaysPromptForPassword ? props.CredPwd : prileno.vSIT2.vSecureIT2.GetClearTextPassword(cred.CredentialsProperties.Password));
                        }
                        else
                        {
                            adCon = GetDirProvider.GetProvider(domain);
                        }
                        if (adCon.SearchDirObject("(|(objectClass=organizationalUnit)(objectClass=Container)(objectClass=builtInDomain))", props.OU, DirSearchType.OneLevel, new string[] { "Name", "objectGuid", "Description", "objectClass" }, true) > 0)
                        {
                            do
                            {
                                #region get external guid
                                byte[] guid = adCon.GetByteArrayForSearchObject("objectGuid");
                                string strGuid = string.Empty;
                                foreach (byte part in guid)
                                {
                                    strGuid += part.ToString();
                                }
                                #endregion
                                #region get object class
                                System.Collections.Specialized.StringCollection col = CommonHelper.Helper.Helper.StringCollectionToUpper(adCon.GetStringCollectionForSearchObject("objectClass"));
                                #endregion
                                SyncParameter child = new SyncParameter();

                                string objectNameIdentifier = string.Empty;
                                if (col.Contains("ORGANIZATIONALUNIT"))
                                {
                                    objectNameIdentifier = "OU=";
                                }
                                else if (col.Contains("CONTAINER"))
                                {
                                    objectNameIdentifier = "CN=";
                                }
                                else
                                {
                                    objectNameIdentifier = "CN=";
                                }

                                child.Description = adCon.GetStringForSearchObject("Description");
                                child.Name = adCon.GetStringForSearchObject("Name");
                                child.ExternalIdentifier = strGuid;
                                child.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections;

                                string objectPath = objectNameIdentifier + adCon.GetStringForSearchObject("Name").Replace(@",", @"\,") + "," + props.OU;

                                if (!OUInExcludes(objectPath, props.ExcludeOU))
                                {
                                    // With CompareField objectGuid the key is the decimal GUID
                                    // string, otherwise the container Name. Dictionary.Add throws
                                    // on a duplicate key, e.g. two containers with the same Name,
                                    // and the catch then posts an error and returns false.
                                    if (props.CompareField == ActiveDirectoryProperties.ADCompareField.objectGuid)
                                    {
                                        dirInfo.Add(strGuid, props);
                                    }
                                    else
                                    {
                                        dirInfo.Add(child.Name, props);
                                    }
                                }
                            }
                            while (adCon.SetNextSearchObject());
                        }
                        #endregion
                    }
                }
                catch (Exception ex)
                {
                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, PlugInSync.Properties.Resources.SyncErrorReadingFromAD, ex);
                    return false;
                }
                #endregion
            }
            return true;
        }

        /// <summary>
        /// Exact, case-sensitive match of ou against each entry of excludes split on '||', with
        /// empty entries dropped. For 'OU=Test,DC=corp,DC=com||OU=Old,DC=corp,DC=com',
        /// 'OU=Test,DC=corp,DC=com' matches, but 'ou=test,dc=corp,dc=com' and
        /// 'OU=A,OU=Test,DC=corp,DC=com' don't; in CreateADSourceStructureList_OU a child is left
        /// out only because the recursion stops at its excluded parent.
        /// </summary>
        private static bool OUInExcludes(string ou, string excludes)
        {
            string[] lst = excludes.Split(new string[] { "||" }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string item in lst)
            {
                if (item == ou)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
