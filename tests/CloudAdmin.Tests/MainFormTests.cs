/*
 * Tests that drive the real main window through MainFormHarness. Each test seeds items through
 * DataAccessor in the harness's setup delegate, so they exist before the form builds its tree. It
 * then clicks nodes, presses keys, chooses menu entries or drags nodes, and checks both the
 * navigation tree and the stored data. Dialog and message answers are registered with the harness
 * before the action that opens them, and Answered confirms afterwards that they ran. The shared
 * collection name keeps these tests from running in parallel with others in that xUnit collection,
 * which share the static DataAccessor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminUI.Dialogs;
using CloudAdminUI.DockControls;
using DevComponents.DotNetBar.Controls;
using DevComponents.AdvTree;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The main window's jobs, driven through the real MainForm behind the licence check.</summary>
    [Collection("DataAccessor")]
    public class MainFormTests
    {
        /// <summary>
        /// Stores a new item with a fresh id under parentId and returns that id. An item added
        /// after the form has started is not in the tree until the tree is built again.
        /// </summary>
        static Guid Add(string text, Guid parentId, Guid nodeTypeId)
        {
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        /// <summary>
        /// Returns the id of the root item for the given folder type; seeded folders and items are
        /// hung below it.
        /// </summary>
        static Guid Root(Guid folderTypeId)
        {
            return DataAccessor.GetRootItem(folderTypeId).ItemId;
        }

        /// <summary>
        /// Depth-first, parent before children, over expanded and collapsed nodes alike. It returns
        /// the first node whose text matches exactly, so with duplicate texts the one earliest in
        /// tree order wins; it returns null when none matches.
        /// </summary>
        static Node Find(NodeCollection nodes, string text)
        {
            foreach (Node node in nodes)
            {
                if (node.Text == text)
                    return node;
                Node found = Find(node.Nodes, text);
                if (found != null)
                    return found;
            }
            return null;
        }

        /// <summary>
        /// Only the direct children are listed, in display order, so callers compare order as well
        /// as content.
        /// </summary>
        static string[] Texts(NodeCollection nodes)
        {
            return nodes.Cast<Node>().Select(cp => cp.Text).ToArray();
        }

        [Fact]
        public void TreeShowsFoldersAndItemsF5RebuildsItAndLayoutsViewsTreeShowsItsViews()
        {
            // Captured by the setup delegate so the test can add a further item under this folder
            // later.
            Guid folder = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                folder = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                Add("srv1", folder, NodeTypeIds.Connection);
            }))
            {
                AdvTree tree = h.Form.NavigationTree;
                // Top-level order of the navigation tree: the four root folders, with Favorites
                // last.
                Assert.Equal(new[] { "Credentials", "Connections", "Applications", "Favorites" }, h.Run(() => Texts(tree.Nodes)));
                Assert.Equal(new[] { "srv1" }, h.Run(() => Texts(Find(tree.Nodes, "Servers").Nodes)));

                // an item the tree does not show yet: F5 builds the tree again
                Add("srv2", folder, NodeTypeIds.Connection);
                // Still one child, because Add writes only to the data and the tree has not been
                // rebuilt yet.
                Assert.Equal(new[] { "srv1" }, h.Run(() => Texts(Find(tree.Nodes, "Servers").Nodes)));
                h.Press(Keys.F5);
                Assert.Equal(new[] { "srv1", "srv2" }, h.Run(() => Texts(Find(tree.Nodes, "Servers").Nodes)));

                // Ctrl+U shows the layouts views tree, whose top-level nodes must equal those of
                // the navigation tree.
                h.Press(Keys.Control | Keys.U);
                Assert.Equal(h.Run(() => Texts(tree.Nodes)), h.Run(() => Texts(h.Form.LayoutsViewsTree.Nodes)));
                Assert.True(h.Run(() => h.Form.LayoutsViewsTree.Visible));
            }
        }

        /// <summary>Clicks the node of that text in the navigation tree.</summary>
        static void Select(MainFormHarness h, string text)
        {
            // The node is passed as a lookup rather than as a node, so the harness resolves it
            // when it makes the click.
            h.Click(h.Form.NavigationTree, () => Find(h.Form.NavigationTree.Nodes, text));
        }

        /// <summary>Chooses the menu entry along the path in the main window's menu bar (texts without '&amp;').</summary>
        static void Menu(MainFormHarness h, params string[] path)
        {
            // Walks the path one level at a time; each text must match exactly one available item
            // once ampersands are removed, and every step must be enabled. Only the last item is
            // clicked, and a path that names a missing entry makes Single throw.
            h.Run(() =>
            {
                ToolStripItemCollection items = MainFormHarness.Controls(h.Form).OfType<ToolStrip>().Single(cp => cp.Name == "barMenu").Items;
                ToolStripItem item = null;
                foreach (string text in path)
                {
                    item = items.Cast<ToolStripItem>().Single(cp => cp.Available && cp.Text.Replace("&", "") == text);
                    Assert.True(item.Enabled, text);
                    // For an item without a drop-down this becomes null, so such an item can only
                    // be the last in the path.
                    items = (item as ToolStripDropDownItem)?.DropDownItems;
                }
                item.PerformClick();
            });
        }

        /// <summary>Answers the next properties dialog: sets the item's name and presses OK.</summary>
        static void AnswerProperties(MainFormHarness h, string name)
        {
            // Registers a handler for the next CustomPropertiesDialog, so it must come before the
            // menu action that opens it. The first visible TextBoxX is taken to be the name field.
            h.Answer<CustomPropertiesDialog>(form =>
            {
                MainFormHarness.Controls(form).OfType<TextBoxX>().First(cp => cp.Visible).Text = name;
                form.AcceptButton.PerformClick();
            });
        }

        [Fact]
        public void NewMenuCreatesFolderConnectionAndCredentialThroughThePropertiesDialog()
        {
            using (MainFormHarness h = new MainFormHarness())
            {
                // The pattern is the same each time: select the parent node, register the dialog
                // answer, then choose New.
                Select(h, "Connections");
                AnswerProperties(h, "Prod");
                Menu(h, "Edit", "New", "Folder");
                Select(h, "Prod");
                AnswerProperties(h, "web1");
                Menu(h, "Edit", "New", "Connection");
                Select(h, "Credentials");
                AnswerProperties(h, "admin");
                Menu(h, "Edit", "New", "Credentials");
                // Confirms that the last registered dialog answer was actually used.
                Assert.True(h.Answered);

                Assert.Equal(new[] { "web1" }, h.Run(() => Texts(Find(h.Form.NavigationTree.Nodes, "Prod").Nodes)));
                Assert.Equal(new[] { "admin" }, h.Run(() => Texts(Find(h.Form.NavigationTree.Nodes, "Credentials").Nodes)));
                // Single also proves that exactly one folder was created under the connections
                // root.
                IBaseItem prod = DataAccessor.BaseItemGetChilds(Root(NodeTypeIds.FolderConnections)).Single();
                Assert.Equal(new[] { "Prod", "web1" }, new[] { prod.Text, DataAccessor.BaseItemGetChilds(prod.ItemId).Single().Text });
                // A credential created through the menu is stored as Private.
                Assert.True(DataAccessor.BaseItemGetChilds(Root(NodeTypeIds.FolderCredentials)).Single().Private);
            }
        }

        /// <summary>The field after the label of that text on the dialog's page of that name.</summary>
        static Control Field(Form dialog, string page, string label)
        {
            // The dialog's first AdvTree lists the pages as children of its first node. Selecting
            // a page fills panelDetailControl, and the field is the control that directly follows
            // its label in that panel's control order.
            AdvTree pages = MainFormHarness.Controls(dialog).OfType<AdvTree>().First();
            pages.SelectedNode = pages.Nodes[0].Nodes.Cast<Node>().Single(cp => cp.Text == page);
            List<Control> fields = MainFormHarness.Controls(dialog.Controls["panelDetailControl"]).ToList();
            return fields[fields.FindIndex(cp => cp is Label && cp.Text == label) + 1];
        }

        [Fact]
        public void PropertiesMultiEditDefaultPropertiesAndSettingsAreStoredAndShown()
        {
            // Ids kept so the stored text and description can be read back after the dialog edits.
            Guid web1 = Guid.Empty, web2 = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                Guid folder = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                web1 = Add("web1", folder, NodeTypeIds.Connection);
                web2 = Add("web2", folder, NodeTypeIds.Connection);
            }))
            {
                Select(h, "web1");
                h.Answer<CustomPropertiesDialog>(form =>
                {
                    Field(form, "General", "Name:").Text = "web1a";
                    form.AcceptButton.PerformClick();
                });
                Menu(h, "Edit", "Properties...");
                // Renaming through the dialog shows up in the tree without a rebuild.
                Assert.Equal(new[] { "web1a", "web2" }, h.Run(() => Texts(Find(h.Form.NavigationTree.Nodes, "Servers").Nodes)));

                // two items of one type: only the changed field is written to both
                h.Run(() => h.Form.NavigationTree.SelectedNodes.Add(Find(h.Form.NavigationTree.Nodes, "web2")));
                h.Answer<CustomPropertiesDialog>(form =>
                {
                    Field(form, "General", "Description:").Text = "both";
                    form.AcceptButton.PerformClick();
                });
                Menu(h, "Edit", "Properties...");
                // Flattens each item's text and description pairs. Description "both" was written
                // to each item, while the names web1a and web2 stay unchanged.
                Assert.Equal(new[] { "web1a", "both", "web2", "both" }, new[] { web1, web2 }.SelectMany(cp => new[] { DataAccessor.BaseItemGet(cp).Text, DataAccessor.BaseItemGet(cp).Description }));

                h.Answer<CustomPropertiesDialog>(form =>
                {
                    ((NumericUpDown)Field(form, "Connection", "Port:")).Value = 2222;
                    form.AcceptButton.PerformClick();
                });
                Menu(h, "Administration", "Default Properties");
                // Default connection properties are stored as XML under ID_DEFAULT_CONNECTION, and
                // no base item exists for that id.
                Assert.Contains("<Port>2222</Port>", DataAccessor.PropertiesGet(DataAccessor.ID_DEFAULT_CONNECTION, NodeTypeIds.Connection, NodeRolePropertyIds.ConnectionProperties));
                Assert.Null(DataAccessor.BaseItemGet(DataAccessor.ID_DEFAULT_CONNECTION));

                // The current value is read first so the test flips it whatever the starting state
                // is.
                bool saveTreeView = ConfigDataAccessor.ApplicationSettings.SaveTreeView;
                h.Answer<CustomPropertiesDialog>(form =>
                {
                    ((CheckBox)Field(form, "Application", "Save Tree View:")).Checked = !saveTreeView;
                    form.AcceptButton.PerformClick();
                });
                // F11 opens the application settings in the same dialog type.
                h.Press(Keys.F11);
                Assert.True(h.Answered);
                Assert.NotEqual(saveTreeView, ConfigDataAccessor.ApplicationSettings.SaveTreeView);
            }
        }

        [Fact]
        public void RenameDeleteCutCopyPasteDragAndDropAndMoveUpDownChangeTreeAndData()
        {
            // Ids kept so the data can be checked after each tree operation.
            Guid old = Guid.Empty, sub = Guid.Empty, servers = Guid.Empty, other = Guid.Empty, srv1 = Guid.Empty, srv2 = Guid.Empty, srv3 = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                Guid connections = Root(NodeTypeIds.FolderConnections);
                old = Add("Old", connections, NodeTypeIds.FolderConnections);
                sub = Add("Sub", old, NodeTypeIds.FolderConnections);
                Add("a2", sub, NodeTypeIds.Connection);
                servers = Add("Servers", connections, NodeTypeIds.FolderConnections);
                srv1 = Add("srv1", servers, NodeTypeIds.Connection);
                srv2 = Add("srv2", servers, NodeTypeIds.Connection);
                srv3 = Add("srv3", servers, NodeTypeIds.Connection);
                other = Add("Other", connections, NodeTypeIds.FolderConnections);
            }))
            {
                AdvTree tree = h.Form.NavigationTree;
                // Returns the direct child texts of the first node with that text.
                Func<string, string[]> childs = text => h.Run(() => Texts(Find(tree.Nodes, text).Nodes));

                Select(h, "srv1");
                // F2 starts the in-place edit; the visible TextBox inside the tree is the editor,
                // and Enter commits the edit to the data.
                h.Press(Keys.F2, tree);
                TextBox editor = h.Run(() => tree.Controls.OfType<TextBox>().Single(cp => cp.Visible));
                h.Run(() => editor.Text = "srv1b");
                h.Press(Keys.Enter, editor);
                Assert.Equal("srv1b", DataAccessor.BaseItemGet(srv1).Text);

                Select(h, "srv3");
                // Ctrl+Minus moves srv3 up one place, from third to second.
                h.Press(Keys.Control | Keys.OemMinus, tree);
                Assert.Equal(new[] { "srv1b", "srv3", "srv2" }, childs("Servers"));
                // Sorted by the items' own comparison, the stored children must follow the new
                // tree order.
                Assert.Equal(new[] { srv1, srv3, srv2 }, DataAccessor.BaseItemGetChilds(servers).OrderBy(cp => cp).Select(cp => cp.ItemId));
                // Ctrl+Plus moves srv3 back down to its starting place.
                h.Press(Keys.Control | Keys.Oemplus, tree);
                Assert.Equal(new[] { "srv1b", "srv2", "srv3" }, childs("Servers"));

                Select(h, "srv2");
                // srv2 is copied to Other and srv1b is cut to Other; then srv3 is dragged there.
                // Drag returns whether the drop was accepted.
                h.Press(Keys.Control | Keys.C, tree);
                Select(h, "Other");
                h.Press(Keys.Control | Keys.V, tree);
                Select(h, "srv1b");
                h.Press(Keys.Control | Keys.X, tree);
                Select(h, "Other");
                h.Press(Keys.Control | Keys.V, tree);
                Assert.True(h.Drag(tree, () => Find(Find(tree.Nodes, "Servers").Nodes, "srv3"), () => Find(tree.Nodes, "Other")));
                Assert.Equal(new[] { "srv2" }, childs("Servers"));
                // Sorted, because only membership in Other is asserted, not where pasted and
                // dropped nodes land.
                Assert.Equal(new[] { "srv1b", "srv2", "srv3" }, childs("Other").OrderBy(cp => cp));
                Assert.Equal(new[] { "srv1b", "srv2", "srv3" }, DataAccessor.BaseItemGetChilds(other).Select(cp => cp.Text).OrderBy(cp => cp));
                // The copy gets a new id, while the original srv2 stays in Servers.
                Assert.NotEqual(srv2, DataAccessor.BaseItemGetChilds(other).Single(cp => cp.Text == "srv2").ItemId);

                // dropped on the favorites a link is made and the item stays
                Assert.True(h.Drag(tree, () => Find(Find(tree.Nodes, "Servers").Nodes, "srv2"), () => Find(tree.Nodes, "Favorites")));
                IBaseItem link = DataAccessor.BaseItemGetChilds(Root(NodeTypeIds.FolderFavorites)).Single();
                // The link has type FavoritesLink and its ExternalId holds the source item's id.
                Assert.Equal(new[] { NodeTypeIds.FavoritesLink.ToString(), srv2.ToString() }, new[] { link.NodeTypeId.ToString(), link.ExternalId });
                Assert.Equal(new[] { "srv2" }, childs("Favorites"));
                Assert.Equal(new[] { "srv2" }, childs("Servers"));

                Select(h, "Old");
                // The confirmation answer is registered before Delete opens the message box.
                h.Answer(null, "Yes");
                h.Press(Keys.Delete, tree);
                // Polled, because the node is not gone right after the key press.
                Assert.True(h.WaitUntil(() => Find(tree.Nodes, "Old") == null));
                // Deleting a folder also deletes its subfolders and their items from the data.
                Assert.Null(DataAccessor.BaseItemGet(old));
                Assert.Null(DataAccessor.BaseItemGet(sub));
                Assert.DoesNotContain(DataAccessor.BaseItemGetAll(), cp => cp.Text == "a2");
            }
        }

        [Fact]
        public void AFavoritesFolderCopiedIntoAnotherKeepsItsName()
        {
            Guid daily = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                Add("Admin", Root(NodeTypeIds.FolderFavorites), NodeTypeIds.FolderFavorites);
                daily = Add("Daily", Root(NodeTypeIds.FolderFavorites), NodeTypeIds.FolderFavorites);
            }))
            {
                AdvTree tree = h.Form.NavigationTree;
                // The drag is made with true as the last argument; the node that lands under Daily
                // must keep the name Admin.
                Assert.True(h.Drag(tree, () => Find(tree.Nodes, "Admin"), () => Find(tree.Nodes, "Daily"), true));
                Assert.Equal("Admin", DataAccessor.BaseItemGetChilds(daily).Single().Text);
            }
        }

        [Fact]
        public void FindListsTheItemsMatchingTheNameAndGoesToTheChosenOneInTheTree()
        {
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                Guid folder = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                Add("web-1", folder, NodeTypeIds.Connection);
                Add("db-1", folder, NodeTypeIds.Connection);
                Add("Web admin", Root(NodeTypeIds.FolderCredentials), NodeTypeIds.Credential);
            }))
            {
                // Ctrl+F shows the FindControl. The search "WEB" matches without regard to case
                // across connections and credentials, but not db-1.
                h.Press(Keys.Control | Keys.F);
                FindControl find = h.Run(() => MainFormHarness.Controls(h.Form).OfType<FindControl>().Single());
                DataGridView grid = h.Run(() => MainFormHarness.Controls(find).OfType<DataGridView>().Single());
                h.Run(() => find.Controls.Find("textBoxFind", true).Single().Text = "WEB");
                // The results are polled until the grid holds the two matches.
                Assert.True(h.WaitUntil(() => grid.Rows.Count == 2));
                Assert.Equal(new[] { "Web admin", "web-1" }, h.Run(() => grid.Rows.Cast<DataGridViewRow>().Select(cp => ((FindItem)cp.DataBoundItem).DisplayName).OrderBy(cp => cp).ToArray()));

                h.Run(() =>
                {
                    // Rows are picked by the bound FindItem's DisplayName. The selection is
                    // cleared first so that only this row is selected when Goto is pressed.
                    DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single(cp => ((FindItem)cp.DataBoundItem).DisplayName == "web-1");
                    grid.ClearSelection();
                    row.Selected = true;
                    ((Button)find.Controls.Find("buttonXGoto", true).Single()).PerformClick();
                });
                // Goto selects the matching node in the navigation tree.
                Assert.Equal("web-1", h.Run(() => h.Form.NavigationTree.SelectedNode.Text));
            }
        }

        [Fact]
        public void ClosingSavesLayoutAndTreeStateWhichTheNextStartRestores()
        {
            using (MainFormHarness first = new MainFormHarness(() =>
            {
                Guid folder = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                Add("srv1", folder, NodeTypeIds.Connection);
            }))
            {
                first.Run(() =>
                {
                    // The window is set to normal state so that the bounds set next are its own.
                    first.Form.WindowState = FormWindowState.Normal;
                    first.Form.Bounds = new System.Drawing.Rectangle(20, 30, 900, 600);
                    MainFormHarness.Controls(first.Form).Single(cp => cp.Name == "barWindows").Visible = false;
                    Find(first.Form.NavigationTree.Nodes, "Credentials").Expanded = false;
                });
                Select(first, "srv1");
                // Closing saves the layout and the tree state. The next harness opens the same
                // data file without seeding and is given the first harness.
                first.Close();

                using (MainFormHarness next = new MainFormHarness(first.DataFile, null, first))
                {
                    Assert.Equal("srv1", next.Run(() => next.Form.NavigationTree.SelectedNode?.Text));
                    // Credentials stays collapsed as set, while Connections and Servers, which
                    // lead to the selected srv1, are expanded.
                    Assert.Equal(new[] { false, true, true }, next.Run(() => new[] { "Credentials", "Connections", "Servers" }.Select(cp => Find(next.Form.NavigationTree.Nodes, cp).Expanded).ToArray()));
                    Assert.False(next.Run(() => MainFormHarness.Controls(next.Form).Single(cp => cp.Name == "barWindows").Visible));
                    Assert.Equal(new System.Drawing.Rectangle(20, 30, 900, 600), next.Run(() => next.Form.Bounds));
                }
            }
        }

        [Fact]
        public void TreeRefusesWhatTheNodeTypesAndTheStructureDoNotAllow()
        {
            Guid servers = Guid.Empty;
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                servers = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                Add("srv1", Add("Sub", servers, NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
                Add("admin", Root(NodeTypeIds.FolderCredentials), NodeTypeIds.Credential);
            }))
            {
                AdvTree tree = h.Form.NavigationTree;
                // Reads the texts of Edit > New each time it is called, so they reflect the
                // current selection; the menu texts still contain their ampersands here.
                Func<string[]> newMenu = () => h.Run(() => MainFormHarness.Controls(h.Form).OfType<ToolStrip>().Single(cp => cp.Name == "barMenu").Items.OfType<ToolStripMenuItem>()
                    .Single(cp => cp.Text == "&Edit").DropDownItems.OfType<ToolStripMenuItem>().Single(cp => cp.Text == "&New").DropDownItems.Cast<ToolStripItem>().Select(cp => cp.Text).ToArray());
                Select(h, "Credentials");
                // The New menu offers only what the selected root accepts.
                Assert.Equal(new[] { "Folder", "Credentials" }, newMenu());
                Select(h, "Favorites");
                Assert.Equal(new[] { "Favorites folder" }, newMenu());

                // Neither drop is accepted: a connection onto the credentials root, or a root
                // folder onto Favorites.
                Assert.False(h.Drag(tree, () => Find(tree.Nodes, "srv1"), () => Find(tree.Nodes, "Credentials")));
                Assert.False(h.Drag(tree, () => Find(tree.Nodes, "Connections"), () => Find(tree.Nodes, "Favorites")));

                // a folder pasted into its own subfolder
                Select(h, "Servers");
                h.Press(Keys.Control | Keys.X, tree);
                Select(h, "Sub");
                // The refusal message is answered before the paste that shows it.
                h.Answer("Paste not possible", "OK");
                h.Press(Keys.Control | Keys.V, tree);
                // items of two types edited together
                h.Run(() => tree.SelectedNodes.Add(Find(tree.Nodes, "admin")));
                // Properties refuses a selection that mixes a credential and a connection.
                h.Answer("Items of different types selected", "OK");
                Menu(h, "Edit", "Properties...");
                Assert.True(h.Answered);
                // After both refusals, Servers still hangs under the connections root and Sub
                // still holds srv1.
                Assert.Equal(Root(NodeTypeIds.FolderConnections), DataAccessor.BaseItemGet(servers).ParentItemId);
                Assert.Equal(new[] { "srv1" }, h.Run(() => Texts(Find(tree.Nodes, "Sub").Nodes)));
            }
        }
    }
}
