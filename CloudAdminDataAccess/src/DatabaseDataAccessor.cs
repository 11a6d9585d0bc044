/*
 * Maps each data-access request onto parameterised SQL statements. Those statements run through
 * Execute, Scalar or Query, and all three go through Use to pick a connection. Between
 * StartTransaction and EndTransaction, every statement shares one open connection and transaction
 * held in two fields. Otherwise each statement opens and disposes a connection of its own. Reads
 * turn rows into the API data objects, and some lists are rebuilt by grouping rows that arrive
 * sorted. Guid.Empty serves as a wildcard in item and property filters and as the user id of
 * shared rows.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using MySqlConnector;

namespace CloudAdminDataAccess
{
    /// <summary>
    /// The store of a database environment: the data a file environment keeps in its file (items,
    /// properties, usages, roles, logs, security groups with their users and assignments, console
    /// users), in the tables of DatabaseSchema.sql on a MariaDB/MySQL server named by the
    /// environment's connection string. Nothing is kept in memory: each call reads or writes the
    /// database, so several programs on one database see each other's changes. CheckDataSourceAvailable
    /// gives an empty database the tables.
    /// </summary>
    public class DatabaseDataAccessor : IDataAccessor
    {
        /// <summary>Version of DatabaseSchema.sql, stored in scheme_version.</summary>
        public const int SchemeVersion = 1;

        /// <summary>
        /// Column order here must match the ordinals ReadItem reads (0 to 11) and the order of the
        /// values in BaseItemSet's VALUES list.
        /// </summary>
        private const string ItemColumns = "item_id, parent_item_id, node_type_id, image_id, user_id, external_id, item_text, description, private_item, sort_childs, parent_sort, item_sequence";

        /// <summary>The four fixed root folders a file environment has too: id, node type, text, image.</summary>
        private static readonly Guid[][] RootFolders =
        {
            new[] { new Guid("16C28A47-16AD-42B9-85BA-9DE886E1A1C9"), BaseIds.NodeTypeIds.FolderCredentials, new Guid("CFEC3AD2-3FD8-4F43-B0EB-DE71E2C5949F") },
            new[] { new Guid("A49EC8A7-829D-4F7B-93CC-45212E2C2A0C"), BaseIds.NodeTypeIds.FolderConnections, new Guid("5CE4F004-5D7B-41CC-92C6-B5F44FB3D0DB") },
            new[] { new Guid("547F8066-BB00-45C0-85B7-98B4F73B9477"), BaseIds.NodeTypeIds.FolderApplications, new Guid("4372B065-0E1C-488F-A913-C353C1E16431") },
            new[] { new Guid("DD8F83D8-5F59-4F4D-A164-71D47FD8ABF2"), BaseIds.NodeTypeIds.FolderFavorites, new Guid("CEBE0C92-EDFE-420E-B861-39ABD9BBDB15") }
        };
        /// <summary>
        /// Parallel to RootFolders: index i gives the text of the folder in row i, and i also
        /// becomes that folder's Sequence, so both arrays must keep the same length and order.
        /// </summary>
        private static readonly string[] RootFolderTexts = { "Credentials", "Connections", "Applications", "Favorites" };

        /// <summary>
        /// Kept as given and used to open every connection, both the per-call ones and the
        /// transaction's.
        /// </summary>
        private readonly string m_ConnectionString;
        /// <summary>
        /// Non-null only between StartTransaction and EndTransaction, always together with
        /// m_Transaction; Use reuses it instead of opening a new connection.
        /// </summary>
        private MySqlConnection m_TransactionConnection;
        /// <summary>
        /// Also passed to every command built by Command, so while it is set each statement joins
        /// the open transaction; outside one it is null and each statement commits on its own.
        /// </summary>
        private MySqlTransaction m_Transaction;

        /// <summary>
        /// Nothing connects here; the first database call opens the first connection.
        /// </summary>
        public DatabaseDataAccessor(string connectionString)
        {
            m_ConnectionString = connectionString;
        }

        #region environment

        /// <summary>The scheme version stored in the database; 0 when it has none.</summary>
        public int EnvironmentVersion
        {
            get
            {
                // MAX over an empty scheme_version table yields one row holding NULL, which
                // arrives as DBNull.
                object version = Scalar("SELECT MAX(version) FROM scheme_version");
                return version == null || version is DBNull ? 0 : Convert.ToInt32(version);
            }
        }

        /// <summary>The database is protected by its own logon; there is no environment password.</summary>
        public void ChangeEnvironmentPassword(string password)
        {
        }

        /// <summary>Adds what the schema lacks and stamps the current scheme version.</summary>
        public bool UpgradeFile(int currentVersion)
        {
            // Runs the whole schema script again and then rewrites scheme_version, so after
            // success the table holds exactly one row with SchemeVersion.
            CreateSchema();
            return true;
        }

        /// <summary>
        /// With SchemeVersion 1, a version of 1 is Valid, 0 needs an update, and 2 or any negative
        /// value is not supported.
        /// </summary>
        public VersionCheck CheckVersion(int version, int storedProcVersion)
        {
            if (version == SchemeVersion)
                return VersionCheck.Valid;
            if (version >= 0 && version < SchemeVersion)
                return VersionCheck.UpdateNeeded;
            return VersionCheck.NotSupported;
        }

        /// <summary>
        /// Connects to the database; an empty one (no scheme_version table) gets the schema. False,
        /// with the error in ex, when the server cannot be reached or refuses the logon.
        /// </summary>
        public bool CheckDataSourceAvailable(ref Exception ex)
        {
            try
            {
                // Looks in information_schema for the scheme_version table in the connection's
                // current database; a count of 0 means the database has never been given the
                // schema. A failed logon or unreachable server throws here and lands in the catch.
                if (Convert.ToInt32(Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = DATABASE() AND table_name = 'scheme_version'")) == 0)
                    CreateSchema();
                return true;
            }
            catch (Exception error)
            {
                // The error is handed back through ex instead of being rethrown, so callers test
                // the return value.
                ex = error;
                return false;
            }
        }

        /// <summary>The database server's date.</summary>
        public DateTime GetCurrentDate()
        {
            // This is the server's clock; LogsAdd and the log cleanup methods use the local clock
            // instead.
            return Convert.ToDateTime(Scalar("SELECT NOW()"));
        }

        private void CreateSchema()
        {
            // The script is an embedded resource of this assembly and is sent as one command, so
            // all its statements run in a single Execute call.
            using (Stream stream = typeof(DatabaseDataAccessor).Assembly.GetManifestResourceStream("CloudAdminDataAccess.DatabaseSchema.sql"))
            using (StreamReader reader = new StreamReader(stream))
                Execute(reader.ReadToEnd());
            // Clearing first keeps a single version row, whether the script created the table or
            // it already existed.
            Execute("DELETE FROM scheme_version");
            Execute("INSERT INTO scheme_version (version) VALUES (@version)", "@version", SchemeVersion);
        }

        /// <summary>Until EndTransaction every call runs in one database transaction.</summary>
        public void StartTransaction()
        {
            // A second start while a transaction is open changes nothing, so one EndTransaction
            // ends it; starts are not counted.
            if (m_Transaction != null)
                return;
            m_TransactionConnection = new MySqlConnection(m_ConnectionString);
            m_TransactionConnection.Open();
            // From here until EndTransaction, Use hands this connection to every statement.
            m_Transaction = m_TransactionConnection.BeginTransaction();
        }

        /// <summary>Commits (or with commit false rolls back) the open transaction.</summary>
        public void EndTransaction(bool commit)
        {
            // Ending when no transaction is open does nothing.
            if (m_Transaction == null)
                return;
            if (commit)
                m_Transaction.Commit();
            else
                m_Transaction.Rollback();
            // Both fields go back to null so that Use and Command return to per-call connections
            // with no transaction.
            m_Transaction.Dispose();
            m_TransactionConnection.Dispose();
            m_Transaction = null;
            m_TransactionConnection = null;
        }

        #endregion

        #region items

        /// <summary>Removes the item with its properties, property usages and roles.</summary>
        public bool BaseItemRemove(Guid itemId)
        {
            // Only rows whose item_id is this item are deleted; child items and security
            // assignments of the item stay. Outside a transaction each of the four DELETEs commits
            // separately.
            foreach (string table in new[] { "base_items", "properties", "properties_usage", "item_roles" })
                Execute("DELETE FROM " + table + " WHERE item_id = @item", "@item", itemId);
            return true;
        }

        public bool BaseItemSet(IBaseItem baseItem)
        {
            // A null item writes nothing and still reports success.
            if (baseItem == null)
                return true;
            // The item must be a BaseItem; any other IBaseItem implementation makes this cast
            // throw.
            BaseItem item = (BaseItem)baseItem;
            // REPLACE removes a row that shares a key with the new one and then inserts, so this
            // both creates and overwrites. The values follow the order of ItemColumns.
            Execute("REPLACE INTO base_items (" + ItemColumns + ") VALUES (@item, @parent, @type, @image, @user, @external, @text, @description, @private, @sort, @parentSort, @sequence)",
                "@item", item.ItemId, "@parent", item.ParentItemId, "@type", item.NodeTypeId, "@image", item.ImageId, "@user", item.UserId,
                "@external", item.ExternalId, "@text", item.Text, "@description", item.Description, "@private", item.Private, "@sort", item.Sort,
                "@parentSort", item.ParentSort, "@sequence", item.Sequence);
            return true;
        }

        public bool BaseItemSequenceSet(IBaseItem baseItem, Guid userId)
        {
            // The whole row is rewritten, the sequence with the rest.
            return BaseItemSet(baseItem);
        }

        public IBaseItem BaseItemGet(Guid itemId, Guid userId)
        {
            // Returns null when no row has this id.
            List<IBaseItem> items = Query("SELECT " + ItemColumns + " FROM base_items WHERE item_id = @item", ReadItem, "@item", itemId);
            return items.Count > 0 ? items[0] : null;
        }

        /// <summary>All items, sorted; the four root folders are created when missing.</summary>
        public List<IBaseItem> BaseItemGetAll(Guid userId)
        {
            // Root folders are made on first read: a missing one is written with its fixed id,
            // node type and image, the text at the same index, Private set, parent left at
            // Guid.Empty, and Sequence 0 to 3 by position.
            for (int i = 0; i < RootFolders.Length; i++)
            {
                if (BaseItemGet(RootFolders[i][0], Guid.Empty) == null)
                    BaseItemSet(new BaseItem { ItemId = RootFolders[i][0], NodeTypeId = RootFolders[i][1], ImageId = RootFolders[i][2], Text = RootFolderTexts[i], Private = true, Sequence = i });
            }
            List<IBaseItem> items = Query("SELECT " + ItemColumns + " FROM base_items", ReadItem);
            // The order comes from the items' own comparison, not from SQL.
            items.Sort();
            return items;
        }

        public List<IBaseItem> BaseItemGetChilds(Guid parentId, Guid userId)
        {
            // Only direct children; passing Guid.Empty returns items stored with an empty parent,
            // which includes the root folders.
            return Query("SELECT " + ItemColumns + " FROM base_items WHERE parent_item_id = @parent", ReadItem, "@parent", parentId);
        }

        /// <summary>Stores a copy of the item (not its children) with its properties, usages and roles under the new ids.</summary>
        public bool ItemCopy(IBaseItem item, Guid copyItemId, Guid parentCopyItemId)
        {
            if (item == null)
                return false;
            // The clone takes every field of the original; only the two ids are then changed
            // before it is stored.
            BaseItem copy = (BaseItem)((BaseItem)item).Clone();
            copy.ItemId = copyItemId;
            copy.ParentItemId = parentCopyItemId;
            BaseItemSet(copy);
            // Copies each properties row of the original, with its user id, under the copy's id,
            // so shared and per-user values both come along.
            Execute("INSERT INTO properties (item_id, properties_id, user_id, xml_data) SELECT @copy, properties_id, user_id, xml_data FROM properties WHERE item_id = @item", "@copy", copyItemId, "@item", item.ItemId);
            Execute("INSERT INTO properties_usage (item_id, properties_id, user_id, usage_type) SELECT @copy, properties_id, user_id, usage_type FROM properties_usage WHERE item_id = @item", "@copy", copyItemId, "@item", item.ItemId);
            // The copy starts with the same roles; security assignments are not copied.
            Execute("INSERT INTO item_roles (item_id, role_id) SELECT @copy, role_id FROM item_roles WHERE item_id = @item", "@copy", copyItemId, "@item", item.ItemId);
            return true;
        }

        /// <summary>
        /// Text columns are checked for NULL; the Guid, flag and sequence columns are read directly
        /// and so are expected to be non-NULL.
        /// </summary>
        private static IBaseItem ReadItem(MySqlDataReader reader)
        {
            return new BaseItem
            {
                ItemId = reader.GetGuid(0),
                ParentItemId = reader.GetGuid(1),
                NodeTypeId = reader.GetGuid(2),
                ImageId = reader.GetGuid(3),
                UserId = reader.GetGuid(4),
                ExternalId = reader.IsDBNull(5) ? null : reader.GetString(5),
                Text = reader.IsDBNull(6) ? null : reader.GetString(6),
                Description = reader.IsDBNull(7) ? null : reader.GetString(7),
                Private = reader.GetBoolean(8),
                Sort = reader.GetBoolean(9),
                ParentSort = reader.GetBoolean(10),
                Sequence = reader.GetInt32(11)
            };
        }

        #endregion

        #region roles

        /// <summary>The role assignments of the item (Guid.Empty: of every item).</summary>
        public List<IBaseItemRoleAssignments> BaseItemRolesGet(Guid itemId)
        {
            List<IBaseItemRoleAssignments> result = new List<IBaseItemRoleAssignments>();
            // When itemId is Guid.Empty the first condition is true for every row. ORDER BY
            // item_id keeps each item's rows adjacent, which the grouping below relies on.
            foreach (Guid[] row in Query("SELECT item_id, role_id FROM item_roles WHERE @item = @empty OR item_id = @item ORDER BY item_id",
                cp => new[] { cp.GetGuid(0), cp.GetGuid(1) }, "@item", itemId, "@empty", Guid.Empty))
            {
                // Starts a new entry whenever the item id changes; for rows (A,r1), (A,r2), (B,r3)
                // this gives A with r1 and r2, then B with r3.
                if (result.Count == 0 || result[result.Count - 1].ItemId != row[0])
                    result.Add(new BaseItemRoleAssignments { ItemId = row[0] });
                // Adds the role to the entry for the current item, which is always the last in the
                // list.
                result[result.Count - 1].RoleIds.Add(row[1]);
            }
            return result;
        }

        public bool BaseItemRolesAdd(Guid itemId, Guid roleId)
        {
            // INSERT IGNORE skips a row that would duplicate a unique key instead of failing, so
            // adding an existing role still returns true.
            Execute("INSERT IGNORE INTO item_roles (item_id, role_id) VALUES (@item, @role)", "@item", itemId, "@role", roleId);
            return true;
        }

        public bool BaseItemRolesRemove(Guid itemId, Guid roleId)
        {
            // Removing a role the item does not have deletes nothing and still returns true.
            Execute("DELETE FROM item_roles WHERE item_id = @item AND role_id = @role", "@item", itemId, "@role", roleId);
            return true;
        }

        #endregion

        #region properties and usages

        public bool PropertiesRemove(Guid itemId, Guid rolePropertyId, Guid userId)
        {
            // Only the row of exactly this user is removed; removing a user's own value leaves the
            // shared one (user Guid.Empty) in place.
            Execute("DELETE FROM properties WHERE item_id = @item AND properties_id = @properties AND user_id = @user", "@item", itemId, "@properties", rolePropertyId, "@user", userId);
            return true;
        }

        public bool PropertiesSet(IPropertiesItemData data)
        {
            // One row per item, properties id and user; REPLACE overwrites an existing value for
            // that combination.
            Execute("REPLACE INTO properties (item_id, properties_id, user_id, xml_data) VALUES (@item, @properties, @user, @xml)",
                "@item", data.ItemId, "@properties", data.PropertiesId, "@user", data.UserId, "@xml", data.XmlData);
            return true;
        }

        /// <summary>The shared values (UserId Guid.Empty) and the user's own ones, each with the user it belongs to.</summary>
        public List<IPropertiesItemData> PropertiesGet(Guid userId)
        {
            // Guid.Empty for item and properties id turns both filters off.
            return PropertiesQuery(userId, Guid.Empty, Guid.Empty);
        }

        public List<IPropertiesItemData> PropertiesGet(Guid userId, Guid itemId)
        {
            return PropertiesQuery(userId, itemId, Guid.Empty);
        }

        public IPropertiesItemData PropertiesGet(Guid userId, Guid itemId, Guid rolePropertyId)
        {
            // Up to two rows can match, the shared one and the user's own; with no ORDER BY the
            // server decides which comes first.
            List<IPropertiesItemData> values = PropertiesQuery(userId, itemId, rolePropertyId);
            return values.Count > 0 ? values[0] : null;
        }

        private List<IPropertiesItemData> PropertiesQuery(Guid userId, Guid itemId, Guid rolePropertyId)
        {
            // user_id IN (@empty, @user) returns shared rows plus the user's own; with userId
            // Guid.Empty only shared rows come back. An argument equal to @empty disables its
            // filter.
            return Query("SELECT item_id, properties_id, user_id, xml_data FROM properties WHERE user_id IN (@empty, @user) AND (@item = @empty OR item_id = @item) AND (@properties = @empty OR properties_id = @properties)",
                cp => (IPropertiesItemData)new PropertiesItemData { ItemId = cp.GetGuid(0), PropertiesId = cp.GetGuid(1), UserId = cp.GetGuid(2), XmlData = cp.IsDBNull(3) ? null : cp.GetString(3) },
                "@empty", Guid.Empty, "@user", userId, "@item", itemId, "@properties", rolePropertyId);
        }

        public bool PropertiesUsageSet(IPropertiesItemUsage data)
        {
            // The usage type enum is stored as its integer value and cast back in
            // PropertiesUsageGet.
            Execute("REPLACE INTO properties_usage (item_id, properties_id, user_id, usage_type) VALUES (@item, @properties, @user, @usage)",
                "@item", data.ItemId, "@properties", data.PropertiesId, "@user", data.UserId, "@usage", (int)data.UsageType);
            return true;
        }

        public bool PropertiesUsageRemove(IPropertiesItemUsage data)
        {
            // Only the row whose item, properties id and user all match is deleted.
            Execute("DELETE FROM properties_usage WHERE item_id = @item AND properties_id = @properties AND user_id = @user", "@item", data.ItemId, "@properties", data.PropertiesId, "@user", data.UserId);
            return true;
        }

        /// <summary>The shared usages and the user's own ones.</summary>
        public List<IPropertiesItemUsage> PropertiesUsageGet(Guid userId)
        {
            return PropertiesUsageGet(userId, Guid.Empty);
        }

        public List<IPropertiesItemUsage> PropertiesUsageGet(Guid userId, Guid itemId)
        {
            // Uses the same shared-plus-own and Guid.Empty wildcard rules as PropertiesQuery.
            return Query("SELECT item_id, properties_id, user_id, usage_type FROM properties_usage WHERE user_id IN (@empty, @user) AND (@item = @empty OR item_id = @item)",
                cp => (IPropertiesItemUsage)new PropertiesItemUsage { ItemId = cp.GetGuid(0), PropertiesId = cp.GetGuid(1), UserId = cp.GetGuid(2), UsageType = (PropertiesUsageTypes)cp.GetInt32(3) },
                "@empty", Guid.Empty, "@user", userId, "@item", itemId);
        }

        #endregion

        #region users and security

        public List<ConsoleUser> ConsoleUserGetAll()
        {
            // Type is read as a plain integer, as InitializeUser stores it.
            return Query("SELECT id, username, domain, sid, user_type FROM console_users",
                cp => new ConsoleUser { Id = cp.GetGuid(0), Username = cp.IsDBNull(1) ? null : cp.GetString(1), Domain = cp.IsDBNull(2) ? null : cp.GetString(2), Sid = cp.IsDBNull(3) ? null : cp.GetString(3), Type = cp.GetInt32(4) });
        }

        /// <summary>The id of the console user of that name, who is added when the database does not know him yet.</summary>
        public Guid InitializeUser(string username, string domain, string sid, int type)
        {
            // IFNULL makes a NULL stored domain equal to an empty one, and a null argument is
            // compared as empty, so a user without a domain is found either way. ExecuteScalar
            // returns null when no row matches.
            object id = Scalar("SELECT id FROM console_users WHERE username = @name AND IFNULL(domain, '') = @domain", "@name", username, "@domain", domain ?? string.Empty);
            // The id column may come back as a Guid or as another value whose text is parsed as
            // one.
            if (id != null)
                return id is Guid ? (Guid)id : new Guid(id.ToString());
            Guid userId = Guid.NewGuid();
            // The domain is stored as given, so a null argument becomes NULL in the table.
            Execute("INSERT INTO console_users (id, username, domain, sid, user_type) VALUES (@id, @name, @domain, @sid, @type)", "@id", userId, "@name", username, "@domain", domain, "@sid", sid, "@type", type);
            return userId;
        }

        /// <summary>The groups with their users.</summary>
        public List<SecurityGroup> SecurityGroupGetAll()
        {
            // Groups and members are read with two queries and joined in memory rather than in
            // SQL.
            List<SecurityGroup> groups = Query("SELECT group_id, groupname, description, built_in FROM security_groups",
                cp => new SecurityGroup { GroupId = cp.GetGuid(0), Groupname = cp.IsDBNull(1) ? null : cp.GetString(1), Description = cp.IsDBNull(2) ? null : cp.GetString(2), BuiltInGroup = cp.GetBoolean(3) });
            List<SecurityGroupUsers> users = Query("SELECT id, group_id, username, domain, sid, user_type FROM security_group_users",
                cp => new SecurityGroupUsers { Id = cp.GetGuid(0), GroupId = cp.GetGuid(1), Username = cp.IsDBNull(2) ? null : cp.GetString(2), Domain = cp.IsDBNull(3) ? null : cp.GetString(3), SID = cp.IsDBNull(4) ? null : cp.GetString(4), UserType = (SecurityGroupUserTypes)cp.GetInt32(5) });
            // FindAll returns an empty list for a group with no members, so GroupUsers is never
            // null here; members whose group_id matches no group are dropped.
            foreach (SecurityGroup group in groups)
                group.GroupUsers = users.FindAll(cp => cp.GroupId == group.GroupId);
            return groups;
        }

        /// <summary>Removes the group with its users and assignments.</summary>
        public bool SecurityGroupRemove(Guid groupId)
        {
            // Deletes the group row, every member row and every assignment of the group, in that
            // order.
            foreach (string table in new[] { "security_groups", "security_group_users", "security_assignments" })
                Execute("DELETE FROM " + table + " WHERE group_id = @group", "@group", groupId);
            return true;
        }

        /// <summary>Stores the group; its users become those of the group's list.</summary>
        public bool SecurityGroupSet(SecurityGroup group)
        {
            // Only the group row is replaced; its assignments are left as they are.
            Execute("REPLACE INTO security_groups (group_id, groupname, description, built_in) VALUES (@group, @name, @description, @builtIn)",
                "@group", group.GroupId, "@name", group.Groupname, "@description", group.Description, "@builtIn", group.BuiltInGroup);
            // All current members are deleted first, so the stored members become exactly the
            // list; a null list leaves the group with none.
            Execute("DELETE FROM security_group_users WHERE group_id = @group", "@group", group.GroupId);
            foreach (SecurityGroupUsers user in group.GroupUsers ?? new List<SecurityGroupUsers>())
                SecurityGroupUsersAdd(user);
            return true;
        }

        public bool SecurityGroupUsersRemove(SecurityGroupUsers groupUsers)
        {
            // Deletes by the member row's own id, not by group and name.
            Execute("DELETE FROM security_group_users WHERE id = @id", "@id", groupUsers.Id);
            return true;
        }

        public bool SecurityGroupUsersAdd(SecurityGroupUsers groupUsers)
        {
            // The user type enum is stored as its integer value. REPLACE overwrites a row that
            // shares a unique key with this one.
            Execute("REPLACE INTO security_group_users (id, group_id, username, domain, sid, user_type) VALUES (@id, @group, @name, @domain, @sid, @type)",
                "@id", groupUsers.Id, "@group", groupUsers.GroupId, "@name", groupUsers.Username, "@domain", groupUsers.Domain, "@sid", groupUsers.SID, "@type", (int)groupUsers.UserType);
            return true;
        }

        /// <summary>Replaces the group's idents on the item; no idents removes the assignment.</summary>
        public bool SecurityIdentsOfGroupSet(SecurityGroupAssignments assignments)
        {
            // Deleting first makes this a full replacement; with a null or empty list the group
            // ends up with no assignment on the item.
            Execute("DELETE FROM security_assignments WHERE item_id = @item AND group_id = @group", "@item", assignments.ItemId, "@group", assignments.GroupId);
            // INSERT IGNORE drops an ident that would duplicate a unique key instead of failing.
            foreach (string ident in assignments.SecurityIdents ?? new List<string>())
                Execute("INSERT IGNORE INTO security_assignments (item_id, group_id, group_name, security_ident) VALUES (@item, @group, @name, @ident)",
                    "@item", assignments.ItemId, "@group", assignments.GroupId, "@name", assignments.GroupName, "@ident", ident);
            return true;
        }

        public List<SecurityGroupAssignments> SecurityAssignmentsAllGet()
        {
            List<SecurityGroupAssignments> result = new List<SecurityGroupAssignments>();
            // Sorting by item then group keeps each pair's rows adjacent for the grouping below.
            foreach (object[] row in Query("SELECT item_id, group_id, group_name, security_ident FROM security_assignments ORDER BY item_id, group_id",
                cp => new object[] { cp.GetGuid(0), cp.GetGuid(1), cp.IsDBNull(2) ? null : cp.GetString(2), cp.GetString(3) }))
            {
                SecurityGroupAssignments last = result.Count > 0 ? result[result.Count - 1] : null;
                // A new entry starts when either the item or the group changes; the group name is
                // taken from the first row of that pair.
                if (last == null || last.ItemId != (Guid)row[0] || last.GroupId != (Guid)row[1])
                    result.Add(last = new SecurityGroupAssignments { ItemId = (Guid)row[0], GroupId = (Guid)row[1], GroupName = (string)row[2] });
                // last always points at the entry for the current pair, whether just added or
                // carried over.
                last.SecurityIdents.Add((string)row[3]);
            }
            return result;
        }

        public bool SecurityAssignmentsGroupItemRemoveAll(Guid itemId)
        {
            // Clears the assignments of every group on this item.
            Execute("DELETE FROM security_assignments WHERE item_id = @item", "@item", itemId);
            return true;
        }

        /// <summary>The groups that list the account the program runs as.</summary>
        public List<Guid> GetAssignedGroups()
        {
            // A member row with an empty or NULL domain matches the account in any domain.
            // DISTINCT keeps each group once when the account is listed in it more than once.
            return Query("SELECT DISTINCT group_id FROM security_group_users WHERE username = @name AND (IFNULL(domain, '') = '' OR domain = @domain)",
                cp => cp.GetGuid(0), "@name", System.Environment.UserName, "@domain", System.Environment.UserDomainName);
        }

        #endregion

        #region logs

        /// <summary>Stores the entry with a new LogId, stamped now unless SetTimestampByCode.</summary>
        public bool LogsAdd(LogItem item)
        {
            // Both LogId and, unless SetTimestampByCode is set, Timestamp are written back into
            // the caller's object.
            if (!item.SetTimestampByCode)
                item.Timestamp = DateTime.Now;
            item.LogId = Guid.NewGuid();
            // Timestamp comes from the local clock, not the server's.
            Execute("INSERT INTO logs (log_id, log_type, item_id, item_name, username, computername, details, log_timestamp) VALUES (@id, @type, @item, @name, @user, @computer, @details, @timestamp)",
                "@id", item.LogId, "@type", (int)item.LogType, "@item", item.ItemId, "@name", item.ItemName, "@user", item.Username,
                "@computer", item.Computername, "@details", item.Details, "@timestamp", item.Timestamp);
            return true;
        }

        /// <summary>Removes the listed entries (null: all) of the item (Guid.Empty: of every item).</summary>
        public bool LogsRemove(LogTypes logType, Guid itemId, List<Guid> logIds)
        {
            // itemId Guid.Empty removes entries of every item of this type.
            const string sql = "DELETE FROM logs WHERE log_type = @type AND (@item = @empty OR item_id = @item)";
            // null and an empty list differ: null removes every matching entry, an empty list
            // removes none.
            if (logIds == null)
                Execute(sql, "@type", (int)logType, "@item", itemId, "@empty", Guid.Empty);
            else
                foreach (Guid logId in logIds)
                    Execute(sql + " AND log_id = @id", "@type", (int)logType, "@item", itemId, "@empty", Guid.Empty, "@id", logId);
            return true;
        }

        public void LogsRemoveByDays(LogTypes logType, int days)
        {
            // The limit is the local time minus days; days 30 removes entries older than thirty
            // days, and days 0 removes everything stamped before now.
            Execute("DELETE FROM logs WHERE log_type = @type AND log_timestamp < @limit", "@type", (int)logType, "@limit", DateTime.Now.AddDays(-days));
        }

        /// <summary>Keeps the count newest entries of the type.</summary>
        public void LogsRemoveByCount(LogTypes logType, int count)
        {
            // A count of zero or less keeps every entry rather than removing them all.
            if (count <= 0)
                return;
            // The huge row limit is the largest unsigned 64-bit value, MySQL's way to write an
            // offset with no upper bound. With count 100 and 130 entries, the 30 oldest are
            // returned and deleted one at a time. The result is fully read before the deletes run.
            foreach (Guid logId in Query("SELECT log_id FROM logs WHERE log_type = @type ORDER BY log_timestamp DESC LIMIT @count, 18446744073709551615", cp => cp.GetGuid(0), "@type", (int)logType, "@count", count))
                Execute("DELETE FROM logs WHERE log_id = @id", "@id", logId);
        }

        /// <summary>
        /// Entries of the type, oldest first; Guid.Empty means every item, DateTime.MaxValue no date
        /// bound (bounds exclusive), the texts filter by substring.
        /// </summary>
        public List<LogItem> LogsGet(LogTypes logType, Guid itemId, DateTime startDate, DateTime endDate, string itemName, string username, string computer)
        {
            // Starts with the filters that are always present; each optional filter below adds
            // both its condition and its parameter pair.
            StringBuilder sql = new StringBuilder("SELECT log_id, log_type, item_id, item_name, username, computername, details, log_timestamp FROM logs WHERE log_type = @type AND (@item = @empty OR item_id = @item)");
            List<object> parameters = new List<object> { "@type", (int)logType, "@item", itemId, "@empty", Guid.Empty };
            // DateTime.MaxValue means no start bound; any other value keeps only entries strictly
            // after it.
            if (startDate != DateTime.MaxValue)
                Filter(sql, parameters, " AND log_timestamp > @start", "@start", startDate);
            if (endDate != DateTime.MaxValue)
                Filter(sql, parameters, " AND log_timestamp < @end", "@end", endDate);
            // The text is matched anywhere in the column; % or _ inside it act as LIKE wildcards.
            if (!string.IsNullOrEmpty(itemName))
                Filter(sql, parameters, " AND item_name LIKE CONCAT('%', @name, '%')", "@name", itemName);
            if (!string.IsNullOrEmpty(username))
                Filter(sql, parameters, " AND username LIKE CONCAT('%', @user, '%')", "@user", username);
            if (!string.IsNullOrEmpty(computer))
                Filter(sql, parameters, " AND computername LIKE CONCAT('%', @computer, '%')", "@computer", computer);
            sql.Append(" ORDER BY log_timestamp");
            // The parameter list already holds name, value pairs in the order the filters were
            // added, as Command expects.
            return Query(sql.ToString(), cp => new LogItem
            {
                LogId = cp.GetGuid(0),
                LogType = (LogTypes)cp.GetInt32(1),
                ItemId = cp.GetGuid(2),
                ItemName = cp.IsDBNull(3) ? null : cp.GetString(3),
                Username = cp.IsDBNull(4) ? null : cp.GetString(4),
                Computername = cp.IsDBNull(5) ? null : cp.GetString(5),
                Details = cp.IsDBNull(6) ? null : cp.GetString(6),
                Timestamp = cp.GetDateTime(7)
            }, parameters.ToArray());
        }

        /// <summary>
        /// Adds the condition and its name and value in one step, so the SQL text and parameter
        /// list cannot get out of step.
        /// </summary>
        private static void Filter(StringBuilder sql, List<object> parameters, string condition, string name, object value)
        {
            sql.Append(condition);
            parameters.Add(name);
            parameters.Add(value);
        }

        #endregion

        #region commands

        /// <summary>Runs the work on the transaction's connection, or on a connection of its own.</summary>
        private T Use<T>(Func<MySqlConnection, T> work)
        {
            // Inside a transaction the shared connection is used and not disposed here;
            // EndTransaction disposes it.
            if (m_Transaction != null)
                return work(m_TransactionConnection);
            // Outside a transaction each call opens its own connection, which is disposed when the
            // work returns.
            using (MySqlConnection connection = new MySqlConnection(m_ConnectionString))
            {
                connection.Open();
                // The work must finish reading before returning, because the connection closes
                // right after; Query therefore collects all rows into a list.
                return work(connection);
            }
        }

        /// <summary>A command with the parameters given as name, value pairs.</summary>
        private MySqlCommand Command(MySqlConnection connection, string sql, object[] parameters)
        {
            // m_Transaction is null outside a transaction; inside one it binds the command to the
            // open transaction.
            MySqlCommand command = new MySqlCommand(sql, connection, m_Transaction);
            // parameters alternates name and value, so it must have an even length; an odd one
            // makes parameters[i + 1] go out of range.
            for (int i = 0; i < parameters.Length; i += 2)
                command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1] ?? DBNull.Value);
            return command;
        }

        private int Execute(string sql, params object[] parameters)
        {
            // Returns the number of affected rows; the callers here ignore it.
            return Use(connection =>
            {
                using (MySqlCommand command = Command(connection, sql, parameters))
                    return command.ExecuteNonQuery();
            });
        }

        private object Scalar(string sql, params object[] parameters)
        {
            // Returns the first column of the first row, or null when there are no rows.
            return Use(connection =>
            {
                using (MySqlCommand command = Command(connection, sql, parameters))
                    return command.ExecuteScalar();
            });
        }

        private List<T> Query<T>(string sql, Func<MySqlDataReader, T> read, params object[] parameters)
        {
            return Use(connection =>
            {
                List<T> result = new List<T>();
                using (MySqlCommand command = Command(connection, sql, parameters))
                using (MySqlDataReader reader = command.ExecuteReader())
                {
                    // read is called once per row while the reader is open, with the reader
                    // positioned on that row.
                    while (reader.Read())
                        result.Add(read(reader));
                }
                // The list is complete before Use closes a per-call connection, so callers may run
                // more statements while going through it.
                return result;
            });
        }

        #endregion
    }
}
