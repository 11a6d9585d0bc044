/*
 * Tests the shared core that the tree, the properties dialog and the connections rest on, against
 * a fresh data file in a temporary folder. The constructor points the static DataAccessor at that
 * file and initializes it, and each test then builds items through the Add and SetDisplay helpers
 * before querying plug-ins, node types, inherited display values or the built tree. The class sits
 * in the "DataAccessor" xUnit collection so that it never runs in parallel with other classes
 * sharing that static state. Dispose deletes the folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using DevComponents.AdvTree;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The shared core the tree, the properties dialog and the connections rest on.</summary>
    [Collection("DataAccessor")]
    public class CoreTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for every test, so each test gets its own folder and data
        /// file.
        /// </summary>
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "CoreTests-" + Guid.NewGuid());

        public CoreTests()
        {
            Directory.CreateDirectory(m_Dir);
            // Offline is static and another test in the collection may have left it set, so it is
            // reset before the file is opened.
            DataAccessor.Offline = false;
            DataAccessor.EnvironmentFile = Path.Combine(m_Dir, "data.xml");
            // The file does not exist yet, and the test requires that initializing with an empty
            // password still succeeds.
            Assert.True(DataAccessor.Initialize(string.Empty));
        }

        public void Dispose()
        {
            // The recursive delete also removes anything the data access wrote next to the data
            // file.
            Directory.Delete(m_Dir, true);
        }

        /// <summary>
        /// The new item gets a fresh Guid, and its id is returned so callers can use it as a parent
        /// or as a link target; externalId is left null except for links, which store their
        /// target's id as text.
        /// </summary>
        static Guid Add(string text, Guid parentId, Guid nodeTypeId, string externalId = null)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text, ExternalId = externalId };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        static void SetDisplay(Guid itemId, int resolutionX)
        {
            // Only ResolutionX is set, so tests can tell from that one number which level of the
            // hierarchy a display value came from.
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = itemId, PropertiesId = NodeRolePropertyIds.BaseDisplay, XmlData = SerializerFunctions.GetXmlStringForObject(typeof(DisplayProperties), new DisplayProperties { ResolutionX = resolutionX }) });
        }

        [Fact]
        public void PlugInsBesideTheProgramAreFoundWithTheirRolesPagesImagesAndClients()
        {
            PlugInAccessor.Initialize();

            Assert.Contains(PlugInAccessor.PlugIns, cp => cp.GetType().FullName == "PlugInHttp.PlugInHttp");
            Assert.NotNull(NodeRolesAccessor.GetNodeRole(NodeRoleIds.RemoteAccessHTTP));
            Assert.NotNull(ImagesAccessor.GetImage16(ImageIds.NodeRole_HTTP));
            // The same properties entry is looked up twice so that the two PropertyControl
            // instances can be compared below.
            INodeRoleProperties first = NodeRolePropertiesAccessor.GetNodeTypeProperties(NodeTypeIds.Connection).Single(cp => cp.RolePropertiesId == NodeRolePropertyIds.HTTP_General);
            INodeRoleProperties second = NodeRolePropertiesAccessor.GetNodeTypeProperties(NodeTypeIds.Connection).Single(cp => cp.RolePropertiesId == NodeRolePropertyIds.HTTP_General);
            Assert.Equal("PlugInHttp.Controls.ConnectionPropertiesControl", first.PropertyControl.GetType().FullName);
            // Each lookup must yield its own control instance rather than a shared one.
            Assert.NotSame(first.PropertyControl, second.PropertyControl);
            Assert.IsAssignableFrom<Control>(PlugInAccessor.GetConnectionControl(ConnectionProtocols.HTTP));
            // No control is registered for ICA, so null is expected rather than an exception.
            Assert.Null(PlugInAccessor.GetConnectionControl(ConnectionProtocols.ICA));
            // An unknown sync name yields -1.
            Assert.Equal(-1, PlugInAccessor.SyncSilent(Guid.Empty, "NoSuchSync", null));
        }

        [Fact]
        public void NodeTypesOfferOnlyTheirOwnKindsAsChilds()
        {
            // With offeredNew set, child types marked ReadOnlyNew are dropped, which is why
            // Favorites offers only its own folder type there.
            Guid[] Childs(Guid type, bool offeredNew) => NodeTypesAccessor.GetNodeType(type).Childs.Where(cp => !offeredNew || !cp.ReadOnlyNew).Select(cp => cp.NodeTypeId).ToArray();

            Assert.Equal(new[] { NodeTypeIds.FolderConnections, NodeTypeIds.Connection }, Childs(NodeTypeIds.FolderConnections, false));
            Assert.Equal(new[] { NodeTypeIds.FolderCredentials, NodeTypeIds.Credential }, Childs(NodeTypeIds.FolderCredentials, false));
            Assert.Equal(new[] { NodeTypeIds.FolderFavorites, NodeTypeIds.FavoritesLink, NodeTypeIds.FolderLink }, Childs(NodeTypeIds.FolderFavorites, false));
            Assert.Equal(new[] { NodeTypeIds.FolderFavorites }, Childs(NodeTypeIds.FolderFavorites, true));
            Assert.Empty(Childs(NodeTypeIds.Connection, false));
        }

        [Fact]
        public void AConnectionTakesItsOwnValueElseItsFoldersElseTheDefaultConnections()
        {
            Guid connections = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId;
            Guid folder = Add("Servers", connections, NodeTypeIds.FolderConnections);
            // srv1 has no display value of its own, so it should take the folder's.
            Guid inherits = Add("srv1", folder, NodeTypeIds.Connection);
            Guid own = Add("srv2", folder, NodeTypeIds.Connection);
            // srv3 gets its own value (1280), but its usage is then set to Inherited, so that
            // value must be ignored.
            Guid forcedInherit = Add("srv3", folder, NodeTypeIds.Connection);
            // srv4 sits directly under the root, which has no display value, so it falls through
            // to the default connection.
            Guid outside = Add("srv4", connections, NodeTypeIds.Connection);
            SetDisplay(DataAccessor.ID_DEFAULT_CONNECTION, 640);
            SetDisplay(folder, 800);
            SetDisplay(own, 1024);
            SetDisplay(forcedInherit, 1280);
            DataAccessor.PropertiesUsageSet(new PropertiesItemUsage { ItemId = forcedInherit, PropertiesId = NodeRolePropertyIds.BaseDisplay, UsageType = PropertiesUsageTypes.Inherited });
            // The default connection's value was written above, so the cached defaults are reread
            // here before any ConnectionParameter reads them.
            DataAccessor.ReadAndCacheDefaultParameters();

            // Traced: srv1 → folder 800; srv2 → own 1024; srv3 → own 1280 ignored → folder 800;
            // srv4 → root has none → default 640.
            Assert.Equal(800, new ConnectionParameter(inherits).DisplayProperties.ResolutionX);
            Assert.Equal(1024, new ConnectionParameter(own).DisplayProperties.ResolutionX);
            Assert.Equal(800, new ConnectionParameter(forcedInherit).DisplayProperties.ResolutionX);
            Assert.Equal(640, new ConnectionParameter(outside).DisplayProperties.ResolutionX);
            // The item whose data is active for srv1 is the folder itself, named "Servers".
            Assert.Equal("Servers", DataAccessor.GetActiveDataForItemProperties(inherits, NodeRolePropertyIds.BaseDisplay).BaseItem.Text);
        }

        [Fact]
        public void TheTreeShowsFavoritesAsTheirTargetAndFolderLinksWithCopiesOfTheFolder()
        {
            Guid folder = Add("Servers", DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeIds.FolderConnections);
            Guid connection = Add("srv1", folder, NodeTypeIds.Connection);
            Guid favorites = DataAccessor.GetRootItem(NodeTypeIds.FolderFavorites).ItemId;
            // The favorite link is given empty text, so the tree must show the target's text
            // instead.
            Add(string.Empty, favorites, NodeTypeIds.FavoritesLink, connection.ToString());
            Add("Linked", favorites, NodeTypeIds.FolderLink, folder.ToString());

            AdvTree tree = new AdvTree();
            // ExpandedNodes is static, so it is cleared to keep earlier expansion state from
            // affecting this build.
            TreeBuilder.ExpandedNodes = null;
            TreeBuilder.CreateRootNodes(DataAccessor.GetRootItems(NavigatorContext.Navigator), tree, null, 16, false);

            Node[] links = TreeHelper.GetNodeById(tree.Nodes, favorites).Nodes.ToArray();
            Assert.Equal(new[] { "srv1", "Linked" }, links.Select(cp => cp.Text));
            Node copy = links[1].Nodes.Single();
            // The node under the folder link is a copy with a new Tag id, not the connection's own
            // id.
            Assert.NotEqual(connection, (Guid)copy.Tag);
            // m_LinkedItems maps the copy's id back to the real connection.
            Assert.Equal(connection, TreeBuilder.m_LinkedItems[(Guid)copy.Tag]);
            // The item's assigned node must stay the original node under "Servers", not the copy
            // shown under the link.
            Assert.Same(TreeHelper.GetNodeById(tree.Nodes, connection), DataAccessor.BaseItemGet(connection).GetAssignedNode());
        }
    }
}
