/*
 * Keeps the whole data set of the program (items, per-item properties and usage, role assignments,
 * logs, security lists) in one in-memory XmlDataStruct and writes it through SettingsHelper to a
 * single settings file. The constructors call Init, which loads the file or creates it empty, and
 * can offer to restore a ".bak" copy when loading fails. Every mutating method works on the
 * in-memory lists and then calls SaveXml, which writes the full data set. Saving can be held off
 * between StartTransaction and EndTransaction. Some mutators never call SaveXml, so their changes
 * reach disk only with the next save.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using CloudAdminAPI.Security;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI;
using CloudAdminAPI.Interfaces;

namespace CloudAdminDataAccess
{
    /// <summary>
    /// File-backed IDataAccessor: lookups are linear searches over the lists of xmlData, and any
    /// user, security and connection concepts without file storage are answered with fixed values.
    /// </summary>
    public class FileDataAccessor : IDataAccessor
    {
        /// <summary>
        /// Scheme version read from the file by ReadXml; stays 0 if no file was read.
        /// </summary>
        private int m_EnvironmentVersion = 0;
        public int EnvironmentVersion { get { return m_EnvironmentVersion; } }
        /// <summary>
        /// Set once a backup has been copied over the main file, so a second read failure ends with
        /// an error dialog instead of offering the backup again.
        /// </summary>
        private bool m_TryBackup = false;

        /// <summary>
        /// The complete in-memory data set; it is null until Init loads or creates it, and can stay
        /// null after a failed or header-only read.
        /// </summary>
        private XmlDataStruct xmlData;
        /// <summary>
        /// Only created lazily by SaveXml; nothing shown loads it from the file, so its Encrypted
        /// flag comes from the current password.
        /// </summary>
        private SettingsData settingsData = null;
        /// <summary>
        /// Replaces the whole data set without saving; the next SaveXml writes it.
        /// </summary>
        public void SetXmlData(XmlDataStruct data)
        {
            xmlData = data;
        }

        /// <summary>
        /// Scheme version this code writes; CheckVersion treats it as current.
        /// </summary>
        private int FileVersion = 4;
        /// <summary>
        /// Older scheme versions that CheckVersion reports as upgradable through UpgradeFile.
        /// </summary>
        private List<int> VersionUpdatePossible = new List<int>() { 0, 1, 2, 3 };

        private string m_FileLocation = string.Empty;
        /// <summary>
        /// When false (inside StartTransaction/EndTransaction), SaveXml returns without writing.
        /// </summary>
        private bool m_SaveImmediately = true;
        private string m_EnvironmentPassword = string.Empty;
        /// <summary>
        /// Cleared by ReadXml when the data could not be decrypted or loaded; callers must check it
        /// because the constructors discard the result of Init.
        /// </summary>
        public bool InitializedSuccessfully = true;

        public FileDataAccessor(string fileLocation)
        {
            m_FileLocation = fileLocation;
            m_EnvironmentPassword = string.Empty;

            Init(false);
        }

        /// <summary>
        /// With doNotReadContent true only the file header is read to get EnvironmentVersion;
        /// xmlData stays null, so the data methods cannot be used on this instance.
        /// </summary>
        public FileDataAccessor(string fileLocation, bool doNotReadContent)
        {
            m_FileLocation = fileLocation;
            m_EnvironmentPassword = string.Empty;

            Init(doNotReadContent);
        }

        /// <summary>
        /// The password is used both to decrypt on load and, when not empty, to mark the saved file
        /// as encrypted.
        /// </summary>
        public FileDataAccessor(string fileLocation, string password)
        {
            m_FileLocation = fileLocation;
            m_EnvironmentPassword = password;

            Init(false);
        }

        private System.Exception m_InitError;
        private bool m_FileError = false;

        /// <summary>
        /// Returns false when the file can be read neither directly nor from its backup, or when
        /// the folder cannot be created. If the read fails and no ".bak" exists, control falls
        /// through and returns true, leaving the flags ReadXml set. A missing file is not an error:
        /// the folder is created and an empty data set is written right away.
        /// </summary>
        private bool Init(bool doNotReadContent)
        {
            if (File.Exists(m_FileLocation))
            {
                if (!ReadXml(doNotReadContent))
                {
                    // A wrong password is reported through InitializedSuccessfully and
                    // PwdReadError rather than through the return value, and the backup is not
                    // offered.
                    if (WrongPwd)
                        return true;

                    if (!m_TryBackup)
                    {
                        string fileLocationBak = m_FileLocation + ".bak";
                        if (File.Exists(fileLocationBak))
                        {
                            string msg = Properties.Resources.FileCouldNotBeRead_UseBackup;
                            eTaskDialogResult dr = TaskDialog.Show(
                                new TaskDialogInfo(
                                    "JALVOTRO-RemoteDesktop",
                                    eTaskDialogIcon.Exclamation,
                                    Properties.Resources.FileCouldNotBeRead_Title,
                                    msg,
                                    eTaskDialogButton.Yes | eTaskDialogButton.No));

                            if (dr == eTaskDialogResult.Yes)
                            {
                                // Overwrites the main file with the backup, then clears the error
                                // state left by the failed read so the recursive Init starts
                                // fresh. m_TryBackup limits this to one attempt.
                                File.Copy(fileLocationBak, m_FileLocation, true);
                                m_TryBackup = true;
                                InitializedSuccessfully = true; PwdReadError = false; m_ReadXmlException = null;
                                return Init(doNotReadContent);
                            }

                            // The user declined the backup; NoFileRead tells callers that nothing
                            // was loaded.
                            NoFileRead = true;
                            return false;
                        }
                    }
                    else
                    {
                        TaskDialog.Show(
                            new TaskDialogInfo(
                                "JALVOTRO-RemoteDesktop",
                                eTaskDialogIcon.Exclamation,
                                Properties.Resources.BackupCouldNotBeRead_Title,
                                Properties.Resources.BackupCouldNotBeRead_Exit,
                                eTaskDialogButton.Ok));
                        return false;
                    }
                }

                return true;
            }
            else
            {
                try
                {
                    // Creates the target folder so the first SaveXml below can write the new file;
                    // a failure is remembered for CheckDataSourceAvailable.
                    string fileDir = System.IO.Path.GetDirectoryName(m_FileLocation);
                    if (!System.IO.Directory.Exists(fileDir))
                        System.IO.Directory.CreateDirectory(fileDir);
                }
                catch (System.Exception ex)
                {
                    m_InitError = ex;
                    m_FileError = true;
                    return false;
                }
            }

            // Starts with an empty data set and forces an immediate write, so a fresh file exists
            // after construction.
            xmlData = new XmlDataStruct();
            m_SaveImmediately = true;
            SaveXml();

            return true;
        }

        /// <summary>
        /// Updates the encrypted flag only if settings were already created; otherwise SaveXml
        /// derives it from the new password. Nothing is written until the next save.
        /// </summary>
        public void ChangeEnvironmentPassword(string password)
        {
            m_EnvironmentPassword = password;
            if (settingsData != null)
            {
                settingsData.Encrypted = !string.IsNullOrEmpty(m_EnvironmentPassword);
            }
        }

        public bool OpenConnection()
        {
            return true;
        }

        /// <summary>
        /// For version 0 every item is marked private; for any version the scheme number is stamped
        /// as FileVersion and the data saved. The save is skipped inside a transaction.
        /// </summary>
        public bool UpgradeFile(int currentVersion)
        {
            if (currentVersion == 0)
            {
                foreach (BaseItem item in xmlData.BaseItems)
                {
                    if (!item.Private)
                        item.Private = true;
                }
            }

            if (settingsData != null)
            {
                settingsData.SchemeVersion = FileVersion;
            }

            SaveXml();

            return true;
        }

        /// <summary>
        /// Example: version 4 gives Valid, 2 gives UpdateNeeded, 5 gives NotSupported.
        /// storedProcVersion is not used here.
        /// </summary>
        public VersionCheck CheckVersion(int version, int storedProcVersion)
        {
            if (version == FileVersion)
                return VersionCheck.Valid;

            if (VersionUpdatePossible.Contains(version))
                return VersionCheck.UpdateNeeded;

            return VersionCheck.NotSupported;
        }

        /// <summary>
        /// Only fails when Init could not create the folder; ex is left as passed in.
        /// </summary>
        public bool CheckDataSourceAvailable(ref System.Exception ex)
        {
            return !m_FileError;
        }

        public DateTime GetCreateDate()
        {
            return DateTime.Now;
        }

        public DateTime GetCurrentDate()
        {
            return DateTime.Now;
        }

        public string GetLicenseText()
        {
            return string.Empty;
        }

        /// <summary>
        /// Public entry point that forces a write even if a transaction had suspended saving, and
        /// ends that suspension.
        /// </summary>
        public void _SaveXml()
        {
            m_SaveImmediately = true;
            SaveXml();
        }

        /// <summary>
        /// Writes the full data set each time. The first call creates the settings header with
        /// SchemeVersion = FileVersion and encryption on when a password is set.
        /// </summary>
        private void SaveXml()
        {
            if (!m_SaveImmediately)
                return;

            if (settingsData == null)
            {
                settingsData = new SettingsData();
                settingsData.Encrypted = !string.IsNullOrEmpty(m_EnvironmentPassword);
                settingsData.SchemeVersion = FileVersion;
            }

            SettingsHelper.SaveDataToSettings(null, xmlData, settingsData, settingsData.Encrypted, m_EnvironmentPassword, m_FileLocation);
        }

        /// <summary>
        /// Exception from the last failed read, kept for callers to show or inspect.
        /// </summary>
        public System.Exception m_ReadXmlException;
        /// <summary>
        /// Set when the loader reports a password problem, or when reading throws while a password
        /// is set.
        /// </summary>
        public bool PwdReadError = false;
        private bool WrongPwd = false;
        /// <summary>
        /// Returns false on an exception or when no data came back. It returns true on a wrong
        /// password, with InitializedSuccessfully false, so Init does not offer the backup then.
        /// </summary>
        private bool ReadXml(bool doNotReadContent)
        {
            try
            {
                if (doNotReadContent)
                {
                    var data = SettingsHelper.LoadSettingsData(null, m_FileLocation);
                    m_EnvironmentVersion = data.SchemeVersion;
                }
                else
                {
                    int version = 0;
                    bool pwdReadError = false;
                    // The loader reports the stored scheme version and a password-read flag
                    // through out parameters.
                    xmlData = SettingsHelper.LoadDataFromSettingsFile(null, m_FileLocation, m_EnvironmentPassword, doNotReadContent, out version, out pwdReadError);
                    PwdReadError = pwdReadError;

                    // No data without a reported password error is treated as a wrong password.
                    if (!pwdReadError && xmlData == null)
                    {
                        WrongPwd = true;
                    }

                    // CreateBackup is static, so the ".bak" copy is made once per process after
                    // the first successful full load, whichever instance does it. A failed copy is
                    // ignored.
                    if (CreateBackup && xmlData != null)
                    {
                        CreateBackup = false;

                        try
                        {
                            File.Copy(m_FileLocation, m_FileLocation + ".bak", true);
                        }
                        catch (Exception)
                        {
                        }
                    }

                    m_EnvironmentVersion = version;
                }
            }
            catch (Exception ex)
            {
                if (!string.IsNullOrEmpty(m_EnvironmentPassword))
                {
                    PwdReadError = true;
                }

                m_ReadXmlException = ex;
                return false;
            }

            if (WrongPwd)
            {
                InitializedSuccessfully = false;
                return true;
            }

            if (xmlData == null && !doNotReadContent)
            {
                InitializedSuccessfully = false;
                return false;
            }

            if (CreateBackup && !doNotReadContent)
            {
                CreateBackup = false;
                try
                {
                    File.Copy(m_FileLocation, m_FileLocation + ".bak", true);
                }
                catch (Exception)
                {
                }
            }

            return true;
        }

        /// <summary>
        /// Suspends saving until EndTransaction or _SaveXml; methods called in between change only
        /// memory.
        /// </summary>
        public void StartTransaction()
        {
            m_SaveImmediately = false;
        }

        /// <summary>
        /// Resumes saving and writes once; commit is not looked at, so changes are kept either way.
        /// </summary>
        public void EndTransaction(bool commit)
        {
            m_SaveImmediately = true;
            SaveXml();
        }

        /// <summary>
        /// Removes the item with its properties, role assignments and usage entries; the item's
        /// children are not touched. BaseItemRolesRemove saves in the middle, and the final SaveXml
        /// writes the rest.
        /// </summary>
        public bool BaseItemRemove(Guid itemId)
        {
            IBaseItem item = xmlData.BaseItems.Find(cp => cp.ItemId == itemId);
            if (item != null)
            {
                xmlData.BaseItems.Remove((BaseItem)item);
            }

            PropertiesRemove(itemId);
            BaseItemRolesRemove(itemId);
            PropertiesUsageRemove(itemId);
            SaveXml();
            return true;
        }

        /// <summary>
        /// Upsert by ItemId: an existing entry is removed and the new object is appended, so the
        /// item moves to the end of the list. The cast needs the concrete BaseItem type, and a null
        /// argument is accepted as a no-op.
        /// </summary>
        public bool BaseItemSet(IBaseItem baseItem)
        {
            if (baseItem == null)
                return true;

            BaseItem item = xmlData.BaseItems.Find(cp => cp.ItemId == baseItem.ItemId);
            if (item != null)
            {
                xmlData.BaseItems.Remove(item);
            }

            xmlData.BaseItems.Add((BaseItem)baseItem);
            SaveXml();
            return true;
        }

        /// <summary>
        /// Same replace-by-id as BaseItemSet but without saving; userId is not used.
        /// </summary>
        public bool BaseItemSortSet(IBaseItem baseItem, Guid userId)
        {
            IBaseItem item = xmlData.BaseItems.Find(cp => cp.ItemId == baseItem.ItemId);
            if (item != null)
            {
                xmlData.BaseItems.Remove((BaseItem)item);
            }

            xmlData.BaseItems.Add((BaseItem)baseItem);
            return true;
        }

        /// <summary>
        /// Same replace-by-id as BaseItemSet, not saved; userId is not used.
        /// </summary>
        public bool BaseItemSequenceSet(IBaseItem baseItem, Guid userId)
        {
            IBaseItem item = xmlData.BaseItems.Find(cp => cp.ItemId == baseItem.ItemId);
            if (item != null)
            {
                xmlData.BaseItems.Remove((BaseItem)item);
            }

            xmlData.BaseItems.Add((BaseItem)baseItem);
            return true;
        }

        /// <summary>
        /// Returns the stored object itself, or null; userId is not used.
        /// </summary>
        public IBaseItem BaseItemGet(Guid itemId, Guid userId)
        {
            return xmlData.BaseItems.Find(cp => cp.ItemId == itemId);
        }

        /// <summary>
        /// Makes sure the four fixed root folders (Credentials, Connections, Applications,
        /// Favorites, with Sequence 0 to 3) exist, and creates and saves any that are missing. It
        /// then returns every item sorted.
        /// </summary>
        public List<IBaseItem> BaseItemGetAll(Guid userId)
        {
            List<IBaseItem> retValue;
            BaseItem item;

            if (this.BaseItemGet(new Guid("16C28A47-16AD-42B9-85BA-9DE886E1A1C9"), Guid.Empty) == null)
            {
                item = new BaseItem();
                item.ItemId = new Guid("16C28A47-16AD-42B9-85BA-9DE886E1A1C9");
                item.NodeTypeId = BaseIds.NodeTypeIds.FolderCredentials;
                item.Text = "Credentials";
                item.Private = true;
                item.Sequence = 0;
                item.ParentSort = false;
                item.ImageId = new Guid("CFEC3AD2-3FD8-4F43-B0EB-DE71E2C5949F");

                this.BaseItemSet(item);
            }

            if (this.BaseItemGet(new Guid("A49EC8A7-829D-4F7B-93CC-45212E2C2A0C"), Guid.Empty) == null)
            {
                item = new BaseItem();
                item.ItemId = new Guid("A49EC8A7-829D-4F7B-93CC-45212E2C2A0C");
                item.NodeTypeId = BaseIds.NodeTypeIds.FolderConnections;
                item.Text = "Connections";
                item.Private = true;
                item.Sequence = 1;
                item.ParentSort = false;
                item.ImageId = new Guid("5CE4F004-5D7B-41CC-92C6-B5F44FB3D0DB");

                this.BaseItemSet(item);
            }

            if (this.BaseItemGet(new Guid("547F8066-BB00-45C0-85B7-98B4F73B9477"), Guid.Empty) == null)
            {
                item = new BaseItem();
                item.ItemId = new Guid("547F8066-BB00-45C0-85B7-98B4F73B9477");
                item.NodeTypeId = BaseIds.NodeTypeIds.FolderApplications;
                item.Text = "Applications";
                item.Private = true;
                item.Sequence = 2;
                item.ParentSort = false;
                item.ImageId = new Guid("4372B065-0E1C-488F-A913-C353C1E16431");

                this.BaseItemSet(item);
            }

            if (this.BaseItemGet(new Guid("DD8F83D8-5F59-4F4D-A164-71D47FD8ABF2"), Guid.Empty) == null)
            {
                item = new BaseItem();
                item.ItemId = new Guid("DD8F83D8-5F59-4F4D-A164-71D47FD8ABF2");
                item.NodeTypeId = BaseIds.NodeTypeIds.FolderFavorites;
                item.Text = "Favorites";
                item.Private = true;
                item.Sequence = 3;
                item.ParentSort = false;
                item.ImageId = new Guid("CEBE0C92-EDFE-420E-B861-39ABD9BBDB15");

                this.BaseItemSet(item);
            }

            retValue = new List<IBaseItem>();
            foreach (BaseItem nextItem in xmlData.BaseItems)
            {
                // Top-level items always get ParentSort false; this changes the stored objects,
                // not copies.
                if (nextItem.ParentItemId == Guid.Empty)
                    nextItem.ParentSort = false;

                retValue.Add(nextItem);
            }

            // Sorting uses BaseItem's own comparison; if it throws, the list is returned in
            // whatever order it was left.
            try
            {
                retValue.Sort();
            }
            catch (System.Exception)
            {
            }

            return retValue;
        }

        /// <summary>
        /// Passing Guid.Empty returns the top-level items; the stored objects are returned and
        /// userId is not used.
        /// </summary>
        public List<IBaseItem> BaseItemGetChilds(Guid parentId, Guid userId)
        {
            List<BaseItem> items = xmlData.BaseItems.FindAll(cp => cp.ParentItemId == parentId);

            List<IBaseItem> retValue = new List<IBaseItem>();
            foreach (BaseItem nextItem in items)
            {
                retValue.Add(nextItem);
            }

            return retValue;
        }

        /// <summary>
        /// Copies one item under a new id and parent, together with its properties, usage entries
        /// and role assignments; children are not copied. Properties come through _PropertiesGet
        /// with userId Guid.Empty, so outside OfflineMode the copies get an empty UserId.
        /// </summary>
        public bool ItemCopy(IBaseItem item, Guid copyItemId, Guid parentCopyItemId)
        {
            if (item == null)
                return false;

            Guid oldItemId = item.ItemId;

            BaseItem copyItem = (BaseItem)((BaseItem)item).Clone();
            copyItem.ItemId = copyItemId;
            copyItem.ParentItemId = parentCopyItemId;
            xmlData.BaseItems.Add(copyItem);

            foreach (var next in this.PropertiesGet(Guid.Empty, oldItemId))
            {
                PropertiesItemData data = (PropertiesItemData)((PropertiesItemData)next).Clone();
                data.ItemId = copyItemId;
                xmlData.Properties.Add(data);
            }

            foreach (var next in this.PropertiesUsageGet(Guid.Empty, oldItemId))
            {
                PropertiesItemUsage data = (PropertiesItemUsage)((PropertiesItemUsage)next).Clone();
                data.ItemId = copyItemId;
                xmlData.PropertiesUsage.Add(data);
            }

            foreach (var next in this.BaseItemRolesGet(oldItemId))
            {
                BaseItemRoleAssignments data = (BaseItemRoleAssignments)((BaseItemRoleAssignments)next).Clone();
                data.ItemId = copyItemId;
                xmlData.Roles.Add(data);
            }

            this.SaveXml();
            return true;
        }

        /// <summary>
        /// Guid.Empty returns all assignments; otherwise only those of the item. The list is new,
        /// but its entries are the stored objects.
        /// </summary>
        public List<IBaseItemRoleAssignments> BaseItemRolesGet(Guid itemId)
        {
            List<BaseItemRoleAssignments> roleAssignments;

            if (itemId == Guid.Empty)
            {
                roleAssignments = xmlData.Roles;
            }
            else
            {
                roleAssignments = xmlData.Roles.FindAll(cp => cp.ItemId == itemId);
            }

            List<IBaseItemRoleAssignments> retValue = new List<IBaseItemRoleAssignments>();
            foreach (BaseItemRoleAssignments item in roleAssignments)
            {
                retValue.Add(item);
            }

            return retValue;
        }

        /// <summary>
        /// Each item has one assignment record holding a list of role ids: the first call creates
        /// it, later calls add to it, and a role already present is not added twice.
        /// </summary>
        public bool BaseItemRolesAdd(Guid itemId, Guid roleId)
        {
            IBaseItemRoleAssignments item = xmlData.Roles.Find(cp => cp.ItemId == itemId);
            if (item == null)
            {
                BaseItemRoleAssignments role = new BaseItemRoleAssignments();
                role.ItemId = itemId;
                role.RoleIds = new List<Guid>();
                role.RoleIds.Add(roleId);

                xmlData.Roles.Add(role);
            }
            else
            {
                if (!item.RoleIds.Contains(roleId))
                    item.RoleIds.Add(roleId);
            }

            this.SaveXml();
            return true;
        }

        /// <summary>
        /// Drops every assignment record of the item and saves.
        /// </summary>
        public bool BaseItemRolesRemove(Guid itemId)
        {
            xmlData.Roles.RemoveAll(cp => cp.ItemId == itemId);
            this.SaveXml();
            return true;
        }

        /// <summary>
        /// Removes a single role from the item's record and saves even when nothing changed; the
        /// empty record stays.
        /// </summary>
        public bool BaseItemRolesRemove(Guid itemId, Guid roleId)
        {
            IBaseItemRoleAssignments item = xmlData.Roles.Find(cp => cp.ItemId == itemId);
            if (item != null)
            {
                if (item.RoleIds.Contains(roleId))
                    item.RoleIds.Remove(roleId);
            }

            this.SaveXml();
            return true;
        }

        /// <summary>
        /// Removes all properties of an item without saving; BaseItemRemove saves afterwards.
        /// </summary>
        private bool PropertiesRemove(Guid itemId)
        {
            xmlData.Properties.RemoveAll(cp => cp.ItemId == itemId);
            return true;
        }

        /// <summary>
        /// Removes the first property with this item, property and user key; not saved here.
        /// </summary>
        public bool PropertiesRemove(Guid itemId, Guid rolePropertyId, Guid userId)
        {
            PropertiesItemData item = xmlData.Properties.Find(cp => cp.ItemId == itemId && cp.PropertiesId == rolePropertyId && cp.UserId == userId);
            if (item != null)
            {
                xmlData.Properties.Remove(item);
            }

            return true;
        }

        /// <summary>
        /// Upsert keyed on (ItemId, PropertiesId, UserId). A new PropertiesItemData holding these
        /// four fields is stored, so the caller's object is not kept in the list.
        /// </summary>
        public bool PropertiesSet(IPropertiesItemData data)
        {
            PropertiesItemData item = xmlData.Properties.Find(cp => cp.ItemId == data.ItemId && cp.PropertiesId == data.PropertiesId && cp.UserId == data.UserId);
            if (item != null)
            {
                xmlData.Properties.Remove(item);
            }

            PropertiesItemData newData = new PropertiesItemData();
            newData.ItemId = data.ItemId;
            newData.UserId = data.UserId;
            newData.PropertiesId = data.PropertiesId;
            newData.XmlData = data.XmlData;

            xmlData.Properties.Add(newData);
            this.SaveXml();
            return true;
        }

        /// <summary>
        /// Removes all usage entries of an item; not saved here.
        /// </summary>
        public bool PropertiesUsageRemove(Guid itemId)
        {
            xmlData.PropertiesUsage.RemoveAll(cp => cp.ItemId == itemId);
            return true;
        }

        /// <summary>
        /// Upsert on the same three-part key as PropertiesSet, but stores the caller's object
        /// itself and does not save.
        /// </summary>
        public bool PropertiesUsageSet(IPropertiesItemUsage data)
        {
            PropertiesItemUsage item = xmlData.PropertiesUsage.Find(cp => cp.ItemId == data.ItemId && cp.PropertiesId == data.PropertiesId && cp.UserId == data.UserId);
            if (item != null)
            {
                xmlData.PropertiesUsage.Remove(item);
            }

            xmlData.PropertiesUsage.Add((PropertiesItemUsage)data);
            return true;
        }

        /// <summary>
        /// Removes the first usage entry matching the key; not saved here.
        /// </summary>
        public bool PropertiesUsageRemove(IPropertiesItemUsage data)
        {
            PropertiesItemUsage item = xmlData.PropertiesUsage.Find(cp => cp.ItemId == data.ItemId && cp.PropertiesId == data.PropertiesId && cp.UserId == data.UserId);
            if (item != null)
            {
                xmlData.PropertiesUsage.Remove(item);
            }

            return true;
        }

        #region Helper
        public List<IPropertiesItemData> PropertiesGet(Guid userId)
        {
            return _PropertiesGet(userId, Guid.Empty, Guid.Empty);
        }

        public List<IPropertiesItemData> PropertiesGet(Guid userId, Guid itemId)
        {
            return _PropertiesGet(userId, itemId, Guid.Empty);
        }

        /// <summary>
        /// First match or null. With itemId Guid.Empty the role property id is ignored and the
        /// first property in the file is returned.
        /// </summary>
        public IPropertiesItemData PropertiesGet(Guid userId, Guid itemId, Guid rolePropertyId)
        {
            List<IPropertiesItemData> ret = _PropertiesGet(userId, itemId, rolePropertyId);
            if (ret.Count > 0)
                return ret[0];

            return null;
        }

        /// <summary>
        /// Returns copies, not stored objects. Guid.Empty for itemId means all properties, and for
        /// rolePropertyId means all properties of the item. Stored entries are not filtered by
        /// userId; instead each copy is stamped with userId, unless OfflineMode keeps the stored
        /// UserId. Errors are swallowed and give a partial or empty list.
        /// </summary>
        public List<IPropertiesItemData> _PropertiesGet(Guid userId, Guid itemId, Guid rolePropertyId)
        {
            string logMessage = string.Empty;
            List<IPropertiesItemData> retValue = new List<IPropertiesItemData>();
            try
            {
                Guid oldItemId = Guid.Empty;
                Guid oldRolePropertyId = Guid.Empty;
                PropertiesItemData data = null;

                List<PropertiesItemData> tmpList;
                if (itemId.Equals(Guid.Empty))
                {
                    tmpList = xmlData.Properties;
                }
                else
                {
                    if (!rolePropertyId.Equals(Guid.Empty))
                    {
                        tmpList = xmlData.Properties.FindAll(cp => cp.ItemId == itemId && cp.PropertiesId == rolePropertyId);
                    }
                    else
                    {
                        tmpList = xmlData.Properties.FindAll(cp => cp.ItemId == itemId);
                    }
                }

                foreach (PropertiesItemData next in tmpList)
                {
                    // oldItemId and oldRolePropertyId stay Guid.Empty, so every entry is copied
                    // unless both its item id and property id are empty.
                    if (oldItemId != next.ItemId || oldRolePropertyId != next.PropertiesId)
                    {
                        data = new PropertiesItemData();
                        data.ItemId = next.ItemId;
                        data.PropertiesId = next.PropertiesId;
                        if (OfflineMode)
                            data.UserId = next.UserId;
                        else
                            data.UserId = userId;
                        data.XmlData = next.XmlData;
                        retValue.Add(data);
                    }
                }
            }
            catch (Exception)
            {
            }

            return retValue;
        }

        /// <summary>
        /// Always filters on rolePropertyId; Guid.Empty for itemId searches all items. The copies
        /// do not carry UserId.
        /// </summary>
        public List<IPropertiesItemData> PropertiesGetAllUsers(Guid itemId, Guid rolePropertyId)
        {
            List<IPropertiesItemData> retValue = new List<IPropertiesItemData>();
            string logMessage = string.Empty;
            try
            {
                Guid oldItemId = Guid.Empty;
                Guid oldRolePropertyId = Guid.Empty;
                PropertiesItemData data = null;

                List<PropertiesItemData> tmpList;
                if (!itemId.Equals(Guid.Empty))
                {
                    tmpList = xmlData.Properties.FindAll(cp => cp.ItemId == itemId && cp.PropertiesId == rolePropertyId);
                }
                else
                {
                    tmpList = xmlData.Properties.FindAll(cp => cp.PropertiesId == rolePropertyId);
                }

                foreach (PropertiesItemData next in tmpList)
                {
                    data = new PropertiesItemData();
                    data.ItemId = next.ItemId;
                    data.PropertiesId = next.PropertiesId;
                    data.XmlData = next.XmlData;
                    retValue.Add(data);
                }
            }
            catch (Exception)
            {
            }

            return retValue;
        }

        public List<IPropertiesItemUsage> PropertiesUsageGet(Guid userId)
        {
            return _PropertiesUsageGet(userId, Guid.Empty, Guid.Empty);
        }

        public List<IPropertiesItemUsage> PropertiesUsageGet(Guid userId, Guid itemId)
        {
            return _PropertiesUsageGet(userId, itemId, Guid.Empty);
        }

        public IPropertiesItemUsage PropertiesUsageGet(Guid userId, Guid itemId, Guid rolePropertyId)
        {
            List<IPropertiesItemUsage> ret = _PropertiesUsageGet(userId, itemId, rolePropertyId);
            if (ret.Count > 0)
                return ret[0];

            return null;
        }

        /// <summary>
        /// Same selection rules as _PropertiesGet, but returns the stored usage objects and does
        /// not use userId. On an exception tmpList stays null and the list comes back empty.
        /// </summary>
        public List<IPropertiesItemUsage> _PropertiesUsageGet(Guid userId, Guid itemId, Guid rolePropertyId)
        {
            List<IPropertiesItemUsage> retValue = new List<IPropertiesItemUsage>();

            List<PropertiesItemUsage> tmpList = null;
            string logMessage = string.Empty;
            try
            {
                Guid oldItemId = Guid.Empty;
                Guid oldRolePropertyId = Guid.Empty;

                if (itemId.Equals(Guid.Empty))
                {
                    tmpList = xmlData.PropertiesUsage;
                }
                else
                {
                    if (!rolePropertyId.Equals(Guid.Empty))
                    {
                        tmpList = xmlData.PropertiesUsage.FindAll(cp => cp.ItemId == itemId && cp.PropertiesId == rolePropertyId);
                    }
                    else
                    {
                        tmpList = xmlData.PropertiesUsage.FindAll(cp => cp.ItemId == itemId);
                    }
                }
            }
            catch (Exception)
            {
            }

            if (tmpList != null)
            {
                foreach (var next in tmpList)
                {
                    retValue.Add(next);
                }
            }

            return retValue;
        }
        #endregion

        #region users
        public void ConsoleUserAdd(ConsoleUser user)
        {
        }

        /// <summary>
        /// No user store in file mode; always returns Guid.Empty.
        /// </summary>
        public System.Guid InitializeUser(string username, string domain, string sid, int type)
        {
            return Guid.Empty;
        }

        public void InitializeUser(Guid userId, string username, string domain, string sid, int type)
        {
        }

        /// <summary>
        /// Returns null, not an empty list, so callers must check for null.
        /// </summary>
        public List<ConsoleUser> ConsoleUserGetAll()
        {
            return null;
        }
        #endregion

        #region security groups
        /// <summary>
        /// Returns the stored list itself; the set and remove methods below report success without
        /// changing it.
        /// </summary>
        public List<SecurityGroup> SecurityGroupGetAll()
        {
            return xmlData.SecurityGroups;
        }

        public bool SecurityGroupRemove(Guid groupId)
        {
            return true;
        }

        public bool SecurityGroupSet(SecurityGroup group)
        {
            return true;
        }

        public bool SecurityGroupUsersRemove(SecurityGroupUsers groupUsers)
        {
            return true;
        }

        public bool SecurityGroupUsersAdd(SecurityGroupUsers groupUsers)
        {
            return true;
        }

        public bool SecurityIdentsOfGroupSet(SecurityGroupAssignments assignments)
        {
            return true;
        }

        /// <summary>
        /// Returns null rather than a list.
        /// </summary>
        public List<string> SecurityAssignmentsGroupItemGet(Guid groupId, Guid itemId)
        {
            return null;
        }

        public List<SecurityGroupAssignments> SecurityAssignmentsAllGet()
        {
            return xmlData.SecurityGroupAssignments;
        }

        public bool SecurityAssignmentsGroupItemRemoveAll(Guid itemId)
        {
            return true;
        }
        #endregion

        #region log
        /// <summary>
        /// Stamps the time unless the caller set it (SetTimestampByCode), always assigns a new
        /// LogId, creates the log list if missing, and saves.
        /// </summary>
        public bool LogsAdd(LogItem item)
        {
            if (!item.SetTimestampByCode)
                item.Timestamp = DateTime.Now;

            item.LogId = Guid.NewGuid();

            if (xmlData.Logs == null) xmlData.Logs = new List<LogItem>();

            xmlData.Logs.Add(item);

            SaveXml();

            return true;
        }

        /// <summary>
        /// Guid.Empty for itemId removes across all items of the log type; a null logIds removes
        /// every matching entry instead of only the listed ids.
        /// </summary>
        public bool LogsRemove(LogTypes logType, Guid itemId, List<Guid> logIds)
        {
            if (xmlData.Logs == null) xmlData.Logs = new List<LogItem>();

            Guid itemIdAll = Guid.Empty;

            if (!itemIdAll.Equals(itemId))
            {
                if (logIds == null)
                {
                    xmlData.Logs.RemoveAll(cp => cp.ItemId == itemId && cp.LogType == logType);
                }
                else
                {
                    xmlData.Logs.RemoveAll(cp => cp.ItemId == itemId && cp.LogType == logType && logIds.Contains(cp.LogId));
                }
            }
            else
            {
                if (logIds == null)
                {
                    xmlData.Logs.RemoveAll(cp => cp.LogType == logType);
                }
                else
                {
                    xmlData.Logs.RemoveAll(cp => cp.LogType == logType && logIds.Contains(cp.LogId));
                }
            }


            xmlData.Logs.RemoveAll(cp => cp.ItemId == itemId && cp.LogType == logType && logIds.Contains(cp.LogId));
            SaveXml();
            return true;
        }

        /// <summary>
        /// Removes entries of the type older than days. Example: days 30 removes an entry from 40
        /// days ago, because its timestamp plus 30 days is still before now; days 0 removes every
        /// entry stamped before now.
        /// </summary>
        public void LogsRemoveByDays(LogTypes logType, int days)
        {
            if (xmlData.Logs == null) xmlData.Logs = new List<LogItem>();

            xmlData.Logs.RemoveAll(cp => cp.LogType == logType && cp.Timestamp.AddDays(days) < DateTime.Now);
            SaveXml();
        }

        /// <summary>
        /// Keeps the first count entries of the type in LogItem's sort order and removes the rest.
        /// Example: 10 entries and count 3 keep 3 and remove 7. A count above the number of
        /// entries, or not above 0, removes nothing.
        /// </summary>
        public void LogsRemoveByCount(LogTypes logType, int count)
        {
            if (count <= 0)
                return;

            if (xmlData.Logs == null) xmlData.Logs = new List<LogItem>();

            List<LogItem> logs = xmlData.Logs.FindAll(cp => cp.LogType == logType);

            if (count > logs.Count)
                return;

            logs.Sort();

            // The local list now holds exactly the entries to delete; they are removed from the
            // stored list one by one.
            logs.RemoveRange(0, count);

            foreach (LogItem item in logs)
            {
                xmlData.Logs.Remove(item);
            }

            SaveXml();
        }

        /// <summary>
        /// Filters step by step on the type. Guid.Empty for itemId and DateTime.MaxValue for either
        /// date mean no filter. Both date bounds are exclusive, and the text filters are
        /// case-sensitive substring matches.
        /// </summary>
        public List<LogItem> LogsGet(LogTypes logType, Guid itemId, DateTime startDate, DateTime endDate, string itemName, string username, string computer)
        {
            if (xmlData.Logs == null) xmlData.Logs = new List<LogItem>();

            List<LogItem> retValue = xmlData.Logs.FindAll(cp => cp.LogType == logType);

            Guid nullItemId = Guid.Empty;
            if (!nullItemId.Equals(itemId))
            {
                retValue = retValue.FindAll(cp => cp.ItemId == itemId);
            }

            if (!startDate.Equals(DateTime.MaxValue))
            {
                retValue = retValue.FindAll(cp => cp.Timestamp > startDate);
            }

            if (!endDate.Equals(DateTime.MaxValue))
            {
                retValue = retValue.FindAll(cp => cp.Timestamp < endDate);
            }

            if (!string.IsNullOrEmpty(itemName))
            {
                retValue = retValue.FindAll(cp => cp.ItemName.Contains(itemName));
            }

            if (!string.IsNullOrEmpty(username))
            {
                retValue = retValue.FindAll(cp => cp.Username.Contains(username));
            }

            if (!string.IsNullOrEmpty(computer))
            {
                retValue = retValue.FindAll(cp => cp.Computername.Contains(computer));
            }

            return retValue;
        }
        #endregion

        /// <summary>
        /// Empties items, logs, properties, usage and roles in memory only; nothing is saved here,
        /// and the security lists and assigned groups are kept. currentUserId is not used.
        /// </summary>
        public void ClearAll(Guid currentUserId)
        {
            this.xmlData.BaseItems.Clear();
            if (this.xmlData.Logs != null) this.xmlData.Logs.Clear();
            this.xmlData.Properties.Clear();
            this.xmlData.PropertiesUsage.Clear();
            this.xmlData.Roles.Clear();
        }

        public void UserDelete(Guid userId)
        {
        }

        #region location
        /// <summary>
        /// Static and shared by all instances: when set, the next successful full load writes a
        /// ".bak" copy of the file and clears it.
        /// </summary>
        public static bool CreateBackup = false;
        #endregion

        /// <summary>
        /// Makes _PropertiesGet keep each property's stored UserId instead of the requested one.
        /// </summary>
        public bool OfflineMode = false;
        public bool ExportImportData = false;
        /// <summary>
        /// Set by Init when the user declines restoring the backup after a failed read.
        /// </summary>
        public bool NoFileRead = false;

        #region Assigned Groups
        /// <summary>
        /// Returns the stored list itself, so changes by the caller go into the data set.
        /// </summary>
        public List<Guid> GetAssignedGroups()
        {
            return xmlData.AssignedGroups;
        }
        #endregion
    }
}
