/*
 * Drives the HTTP connection plug-in end to end. Each test fills the data store with HTTP
 * connection items and opens the main window through UserSteps.Run. It then acts as a user would
 * and checks what the tab shows, what a local web site received, or what was written back to the
 * data file. WebSite is an HttpListener on a free loopback port that records every POST body and
 * every served path with its status, so tests can count requests. Work on controls is wrapped in
 * h.Run, Invoke or BeginInvoke, and pages load asynchronously, so the tests poll with h.WaitUntil
 * instead of asserting at once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Interfaces;
using CloudAdminConsole;
using CloudAdminUI.Dialogs;
using CloudAdminUI.DockControls;
using CommonHelper.Helper;
using DevComponents.AdvTree;
using PlugInHttp.Controls;
using PlugInHttp.DataObjects;
using PlugInHttp.Dialogs;
using PlugInHttp.Helper;
using Xunit;
using BrowserTypes = PlugInHttp.DataObjects.BrowserTypes;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The steps of a user in the running main window (MainFormHarness) that the connection plug-in
    /// tests take: items opened from the navigation tree, the properties dialog, menu entries, and
    /// the data file read again.
    /// </summary>
    internal static class UserSteps
    {
        /// <summary>Runs the steps in a main window opened on the data that <paramref name="fill"/> puts in;
        /// the tabs and dialogs left open are closed before the window closes.</summary>
        public static void Run(Action fill, Action<MainFormHarness> steps)
        {
            // The harness is disposed only after the finally block, so the cleanup below still has
            // a live form to Invoke on, even when a step threw.
            using (MainFormHarness h = new MainFormHarness(fill))
            {
                try
                {
                    steps(h);
                }
                finally
                {
                    // Invoke is synchronous, so every dialog and tab is closed before the harness
                    // starts closing the main window.
                    h.Form.Invoke((Action)(() =>
                    {
                        // ToList copies the open forms first, because closing a form removes it
                        // from Application.OpenForms and the live collection must not change while
                        // it is enumerated. The main window itself is left for the harness.
                        foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(cp => cp != h.Form).ToList())
                            dialog.Close();
                        foreach (IConnectionDocument document in ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments)
                            document.CloseDocument();
                    }));
                }
            }
        }

        /// <summary>A connection item with its connection properties and role, in the folder (default: the connections root).</summary>
        public static Guid AddConnection(string text, ConnectionProperties connection, Guid roleId, Guid folder = default(Guid))
        {
            // Guid.Empty as the folder means the root item of the connections tree, so callers
            // that pass no folder get a top-level item.
            Guid id = SyncTestEnvironment.AddItem(text, folder == Guid.Empty ? DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId : folder, NodeTypeIds.Connection);
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.ConnectionProperties, connection);
            // The item gets exactly one base role, the one passed in; AddWeb passes the HTTP
            // remote-access role.
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.BaseRoles, new List<Guid> { roleId });
            return id;
        }

        /// <summary>Assigns a new stored credential to the item.</summary>
        public static Guid AssignCredential(Guid itemId, string user, string password)
        {
            // Each call creates a new stored credential, even for the same user and password. The
            // item references it by id, and that credential id is returned, not the item id.
            Guid credential = SyncTestEnvironment.AddCredential(user, password);
            SyncTestEnvironment.SetProperties(itemId, NodeRolePropertyIds.CredAssignment, new AssignedCredentialsProperties { CredentialsId = credential });
            return credential;
        }

        /// <summary>Clicks the item in the navigation tree.</summary>
        public static void Select(MainFormHarness h, string text)
        {
            // The node is handed over as a delegate, so the tree is searched when the harness
            // performs the click, not when Select is called.
            h.Click(h.Form.NavigationTree, () => Find(h.Form.NavigationTree.Nodes, text));
        }

        /// <summary>
        /// Depth-first search by Text. A node is checked before its children and earlier siblings
        /// before later ones, so with duplicate texts the first in that order wins. Returns null
        /// when nothing matches.
        /// </summary>
        static Node Find(NodeCollection nodes, string text)
        {
            foreach (Node node in nodes)
            {
                Node found = node.Text == text ? node : Find(node.Nodes, text);
                if (found != null)
                    return found;
            }
            return null;
        }

        /// <summary>Opens the item as the user does, by Enter on it in the navigation tree; the tab it opened.</summary>
        public static IConnectionDocument Open(MainFormHarness h, string text)
        {
            // Counted before opening, so the assertion below demands exactly one new tab. The last
            // tab in the list is then taken to be the new one.
            int before = ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments.Count;
            Select(h, text);
            h.Press(Keys.Enter, h.Form.NavigationTree);
            List<IConnectionDocument> documents = ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments;
            Assert.Equal(before + 1, documents.Count);
            return documents.Last();
        }

        /// <summary>An entry of the tab's toolbar.</summary>
        public static ToolStripItem TabItem(IConnectionDocument tab, string name)
        {
            // Collects the items of every ToolStrip among the tab's controls. Single throws when
            // the name is missing or appears twice.
            return MainFormHarness.Controls((Control)tab).OfType<ToolStrip>().SelectMany(cp => cp.Items.Cast<ToolStripItem>()).Single(cp => cp.Name == name);
        }

        /// <summary>Clicks an entry of the main window's menus or toolbars (on the UI thread).</summary>
        public static void Click(MainForm form, string buttonItem)
        {
            // The menu entry is a private field of MainForm looked up by name, so a wrong name
            // fails here with a null reference rather than a missing control.
            object item = typeof(MainForm).GetField(buttonItem, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            // Invoking the non-public OnItemClick of the DotNetBar base item raises the entry's
            // click handling without a mouse event.
            typeof(DevComponents.DotNetBar.BaseItem).GetMethod("OnItemClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(item, null);
        }

        /// <summary>Starts the click on the UI thread and returns the dialog it opens, without waiting for it to close.</summary>
        public static T Dialog<T>(MainFormHarness h, Action click) where T : Form
        {
            // Counting the dialogs of this type that are already open lets the wait below skip
            // them; with one properties dialog already open, before is 1 and only a second one
            // counts.
            int before = h.Run(() => Application.OpenForms.OfType<T>().Count());
            // BeginInvoke queues the click and returns at once. A modal dialog opened by the click
            // would otherwise keep the caller waiting until the dialog closed.
            h.Form.BeginInvoke(click);
            T dialog = null;
            // The lambda assigns dialog as a side effect, so the matched form is what is returned.
            // Only a new form that is already Visible counts.
            Assert.True(h.WaitUntil(() => (dialog = Application.OpenForms.OfType<T>().Skip(before).FirstOrDefault(cp => cp.Visible)) != null), typeof(T).Name + " did not show");
            return dialog;
        }

        /// <summary>The properties dialog of the item, opened by Properties in the main window's menu.</summary>
        public static CustomPropertiesDialog Properties(MainFormHarness h, string text)
        {
            Select(h, text);
            // The item is selected first, so the Properties command acts on it and not on whatever
            // was selected before.
            return Dialog<CustomPropertiesDialog>(h, () => Click(h.Form, "buttonItemProperties"));
        }

        /// <summary>Shows the page in the properties dialog (its node in the dialog's tree); its control (on the UI thread).</summary>
        public static Control Page(Form dialog, Guid propertiesId)
        {
            // The dialog's pages are the second-level nodes of its tree, each carrying its
            // INodeRoleProperties in Tag; exactly one must match the id.
            AdvTree tree = (AdvTree)dialog.Controls.Find("advTree1", true).Single();
            Node node = tree.Nodes.Cast<Node>().SelectMany(cp => cp.Nodes.Cast<Node>()).Single(cp => ((INodeRoleProperties)cp.Tag).RolePropertiesId == propertiesId);
            // Selecting the node makes the dialog show that page, whose control is then returned
            // for the test to edit.
            tree.SelectedNode = node;
            return (Control)((INodeRoleProperties)node.Tag).PropertyControl;
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            // Searches all descendants, not just direct children; the name must occur exactly
            // once.
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>OK in the properties dialog; waits until it closed.</summary>
        public static void Ok(MainFormHarness h, Form dialog)
        {
            // The click is performed through h.Run, and the wait then polls until the form is no
            // longer Visible, since saving and closing may finish after PerformClick returns.
            h.Run(() => Find<Button>(dialog, "buttonXOK").PerformClick());
            Assert.True(h.WaitUntil(() => !dialog.Visible), "dialog still open");
        }

        /// <summary>The object stored with the item, read again from the data file.</summary>
        public static T FromFile<T>(MainFormHarness h, Guid itemId, Guid propertiesId)
        {
            // A fresh FileDataAccessor on the harness's data file reads what was actually written,
            // not an in-memory copy.
            IPropertiesItemData data = new CloudAdminDataAccess.FileDataAccessor(h.DataFile).PropertiesGet(Guid.Empty, itemId, propertiesId);
            Assert.NotNull(data);
            // The stored XML is deserialized into T; a type that does not match the stored data
            // fails here.
            return (T)SerializerFunctions.GetObjectFromXmlString(typeof(T), data.XmlData);
        }
    }

    /// <summary>
    /// The HTTP plug-in's jobs from the running main window against a small web site on
    /// 127.0.0.1, with the Gecko and Chromium stand-in engines. (IE, the default engine, is the
    /// WinForms WebBrowser, which does not navigate under Mono.)
    /// </summary>
    [Collection("DataAccessor")]
    public class PlugInHttpTests : IDisposable
    {
        /// <summary>A login form posting to /welcome, a second page and a page behind basic authentication.</summary>
        sealed class WebSite : IDisposable
        {
            /// <summary>
            /// Answers on two prefixes of the same port, so the site can be reached under two host
            /// names.
            /// </summary>
            readonly HttpListener m_Listener = new HttpListener();
            public readonly string Address;
            /// <summary>The same site by another host name.</summary>
            public readonly string OtherHost;
            /// <summary>
            /// Posts holds the raw body of each POST in arrival order. Served holds one "path
            /// status" entry per request. Both are filled on the serving thread, which is why Serve
            /// and Count lock them.
            /// </summary>
            public readonly List<string> Posts = new List<string>();
            public readonly List<string> Served = new List<string>();

            public WebSite()
            {
                // Binding to port 0 lets the system pick a free port. The probe is stopped at once
                // so the HttpListener can take that port through its prefixes.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                int port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Address = "http://127.0.0.1:" + port + "/";
                // The same port under the name localhost, so a URL that differs only in host name
                // still reaches this listener.
                OtherHost = "http://localhost:" + port + "/";
                m_Listener.Prefixes.Add(Address);
                m_Listener.Prefixes.Add(OtherHost);
                m_Listener.Start();
                // A background thread does not keep the test process alive once the tests end.
                new Thread(Serve) { IsBackground = true }.Start();
            }

            void Serve()
            {
                while (m_Listener.IsListening)
                {
                    HttpListenerContext context;
                    // GetContext blocks until a request comes. Dispose closes the listener, which
                    // makes it throw, and the thread then ends.
                    try { context = m_Listener.GetContext(); }
                    catch (Exception) { return; }
                    string path = context.Request.Url.AbsolutePath, page;
                    if (context.Request.HttpMethod == "POST")
                        lock (Posts) Posts.Add(new StreamReader(context.Request.InputStream).ReadToEnd());
                    // Any request to /basic without exactly the header for alice:s3cret, including
                    // none at all, gets 401 with a Basic challenge. A browser that holds the
                    // credential then retries, so one successful visit is logged as "/basic 401"
                    // followed by "/basic 200".
                    if (path == "/basic" && context.Request.Headers["Authorization"] != "Basic " + Convert.ToBase64String(Encoding.ASCII.GetBytes("alice:s3cret")))
                    {
                        context.Response.StatusCode = 401;
                        context.Response.AddHeader("WWW-Authenticate", "Basic realm=\"test\"");
                        page = "<html><head><title>Denied</title></head></html>";
                    }
                    else if (path == "/login")
                        page = "<html><head><title>Login</title></head><body><form method=\"post\" action=\"/welcome\">" +
                               "<input id=\"username\" name=\"username\" autofocus><input id=\"password\" name=\"password\" type=\"password\">" +
                               "<input id=\"submit\" name=\"submit\" type=\"submit\" value=\"Go\"></form></body></html>";
                    else if (path == "/signin")
                        page = "<html><head><title>Sign in</title></head><body><form method=\"post\" action=\"/welcome\">" +
                               "<input id=\"username\" name=\"username\"><input id=\"go\" name=\"go\" type=\"submit\" value=\"Sign in\"></form></body></html>";
                    else
                        page = "<html><head><title>" + path.Trim('/') + "</title></head><body></body></html>";
                    // Logged after the status is set, so the entry shows the status actually sent;
                    // an unchanged response is logged with 200.
                    lock (Served) Served.Add(path + " " + context.Response.StatusCode);
                    byte[] bytes = Encoding.UTF8.GetBytes(page);
                    context.Response.ContentType = "text/html; charset=utf-8";
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            }

            /// <summary>
            /// Counts exact entries, so "/first 200" does not match a 401 or another path.
            /// </summary>
            public int Count(string served)
            {
                lock (Served) return Served.Count(cp => cp == served);
            }

            public void Dispose()
            {
                m_Listener.Close();
            }
        }

        /// <summary>
        /// xUnit creates a new test-class instance per test and disposes it afterwards, so every
        /// test gets its own site, port and empty logs.
        /// </summary>
        readonly WebSite m_Site = new WebSite();

        public void Dispose()
        {
            m_Site.Dispose();
        }

        /// <summary>An HTTP item showing the page with these HTTP properties.</summary>
        Guid AddWeb(string text, string page, HttpConnectionProperties http)
        {
            Guid id = UserSteps.AddConnection(text, new ConnectionProperties { Protocol = ConnectionProtocols.HTTP, Url = m_Site.Address + page }, NodeRoleIds.RemoteAccessHTTP);
            SyncTestEnvironment.SetProperties(id, NodeRolePropertyIds.HTTP_General, http);
            return id;
        }

        static HttpConnectionProperties Engine(BrowserTypes engine)
        {
            // Clearing UseStandardBrowser makes the item use BrowserType instead of the global
            // standard browser; the properties-dialog test shows that a default
            // HttpConnectionProperties has it set.
            return new HttpConnectionProperties { UseStandardBrowser = false, BrowserType = engine };
        }

        static HttpClientControl Client(IConnectionDocument tab)
        {
            return (HttpClientControl)tab.ClientControl;
        }

        static string Address(IConnectionDocument tab)
        {
            // The address box shows the tab's current address, so tests poll it to learn where the
            // engine has navigated.
            return UserSteps.TabItem(tab, "txtHttpUrl").Text;
        }

        /// <summary>Types the address into the tab's address box and presses Return.</summary>
        static void TypeAddress(IConnectionDocument tab, string url)
        {
            var address = (ToolStripTextBox)UserSteps.TabItem(tab, "txtHttpUrl");
            address.Text = url;
            // Calling the protected OnKeyUp on the inner TextBox raises KeyUp with Return, as if
            // the user had pressed the key in the box.
            typeof(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(address.TextBox, new object[] { new KeyEventArgs(Keys.Return) });
        }

        [Fact]
        public void OpenItem_TheTabShowsThePageWithTheEngineItsPropertiesChoose()
        {
            UserSteps.Run(() =>
            {
                // The standard item uses default properties, so its engine comes from the global
                // HTTP settings.
                AddWeb("standard", "first", new HttpConnectionProperties());
                AddWeb("gecko", "first", Engine(BrowserTypes.Gecko));
                AddWeb("chromium", "second", Engine(BrowserTypes.Chromium));
            }, h =>
            {
                IConnectionDocument standard = UserSteps.Open(h, "standard"), gecko = UserSteps.Open(h, "gecko"), chromium = UserSteps.Open(h, "chromium");

                // the standard browser of the global HTTP settings: IE by default
                Assert.IsType<CustomIEControl>(Client(standard).m_CustomBrowser);
                Assert.IsType<CustomGeckoControl>(Client(gecko).m_CustomBrowser);
                Assert.IsType<CustomChromiumControl>(Client(chromium).m_CustomBrowser);
                // Only the Gecko and Chromium tabs are waited for; on failure the message shows
                // the addresses they actually reached.
                Assert.True(h.WaitUntil(() => Address(gecko) == m_Site.Address + "first" && Address(chromium) == m_Site.Address + "second"),
                    h.Run(() => Address(gecko) + " " + Address(chromium)));
                // Tab titles are the item texts, in the order the tabs were opened.
                Assert.Equal(new[] { "standard", "gecko", "chromium" }, h.Run(() => ConnectionManagerAccessor.ConnectionManager.ConnectionDocuments.Select(cp => cp.Title)));
            });
        }

        [Fact]
        public void FormLogin_PostsTheStoredCredentialInTheAssignedFields_AWrongFieldLeavesThePage()
        {
            // The username and password rows carry placeholders for the assigned credential; the
            // button row has no content and is what submits the form.
            List<HtmlRowData> fields = new List<HtmlRowData>
            {
                new HtmlRowData { FieldId = "username", FieldContent = "%Username%" },
                new HtmlRowData { FieldId = "password", FieldContent = "%Password%" },
                new HtmlRowData { FieldId = "submit", FieldType = HtmlRowType.Button }
            };
            UserSteps.Run(() =>
            {
                // One item per engine, named by the enum value, for example "login Gecko".
                foreach (BrowserTypes engine in new[] { BrowserTypes.Gecko, BrowserTypes.Chromium })
                {
                    HttpConnectionProperties http = Engine(engine);
                    http.AuthType = HttpAuthTypes.FormBased;
                    http.AutoSubmit = true;
                    http.Arguments = fields;
                    UserSteps.AssignCredential(AddWeb("login " + engine, "login", http), "alice", "s3cret");
                }
                HttpConnectionProperties wrong = Engine(BrowserTypes.Gecko);
                wrong.AuthType = HttpAuthTypes.FormBased;
                wrong.AutoSubmit = true;
                // Keeps the username row but names a button that the login page does not have.
                wrong.Arguments = new List<HtmlRowData> { fields[0], new HtmlRowData { FieldId = "nosuchbutton", FieldType = HtmlRowType.Button } };
                UserSteps.AssignCredential(AddWeb("wrong", "login", wrong), "alice", "s3cret");
            }, h =>
            {
                IConnectionDocument gecko = UserSteps.Open(h, "login " + BrowserTypes.Gecko);
                Assert.True(h.WaitUntil(() => Address(gecko) == m_Site.Address + "welcome"));
                IConnectionDocument chromium = UserSteps.Open(h, "login " + BrowserTypes.Chromium);
                Assert.True(h.WaitUntil(() => Address(chromium) == m_Site.Address + "welcome"));
                // Both engines posted the same body, with the credential put in place of the
                // placeholders and the named submit button included, in field order.
                Assert.Equal(new[] { "username=alice&password=s3cret&submit=Go", "username=alice&password=s3cret&submit=Go" }, m_Site.Posts);

                // The user field is filled on the page's load, no button is found: the page stays.
                IConnectionDocument wrongTab = UserSteps.Open(h, "wrong");
                var page = (Gecko.GeckoWebBrowser)Client(wrongTab).m_CustomBrowser.BrowserControl;
                // Waiting until the username input holds "alice" shows the fields were filled
                // before the missing button was looked for.
                Assert.True(h.WaitUntil(() => Address(wrongTab) == m_Site.Address + "login" && ((Gecko.DOM.GeckoInputElement)page.Document.GetElementById("username")).Value == "alice"));
                // Pumping the message queue gives any queued work a chance to run before the post
                // count is checked.
                h.Run(() => Application.DoEvents());
                // Still the two posts from the earlier tabs: the item with the unknown button
                // posted nothing.
                Assert.Equal(2, m_Site.Posts.Count);
                Assert.Equal(m_Site.Address + "login", h.Run(() => Client(wrongTab).CurrentUrl));
            });
        }

        [Fact]
        public void BasicAuthentication_WithTheStoredCredential_ReachesTheProtectedPage_AWrongOneOrAnotherHostStaysAtThe401()
        {
            UserSteps.Run(() =>
            {
                UserSteps.AssignCredential(AddWeb("gecko", "basic", Engine(BrowserTypes.Gecko)), "alice", "s3cret");
                UserSteps.AssignCredential(AddWeb("chromium", "basic", Engine(BrowserTypes.Chromium)), "alice", "s3cret");
                UserSteps.AssignCredential(AddWeb("wrong", "basic", Engine(BrowserTypes.Chromium)), "alice", "guess");
            }, h =>
            {
                IConnectionDocument gecko = UserSteps.Open(h, "gecko");
                // One 200 means the Gecko tab got through the challenge with the stored
                // credential.
                Assert.True(h.WaitUntil(() => Address(gecko) == m_Site.Address + "basic" && m_Site.Count("/basic 200") == 1));
                IConnectionDocument chromium = UserSteps.Open(h, "chromium");
                Assert.True(h.WaitUntil(() => Address(chromium) == m_Site.Address + "basic" && m_Site.Count("/basic 200") == 2), "chromium");
                // Each engine is first refused, then retries with the credential and succeeds, and
                // the engines run in turn, giving this exact sequence.
                Assert.Equal(new[] { "/basic 401", "/basic 200", "/basic 401", "/basic 200" }, m_Site.Served);

                // The wrong password is sent and refused; the page stays at the server's 401.
                IConnectionDocument wrong = UserSteps.Open(h, "wrong");
                Assert.True(h.WaitUntil(() => Address(wrong) == m_Site.Address + "basic"), "wrong");
                // The 200 count stays at 2 while the 401 count grows past the three refusals
                // already logged, so the wrong password was refused.
                Assert.Equal(2, m_Site.Count("/basic 200"));
                Assert.True(m_Site.Count("/basic 401") > 3);

                // The same page by another host name, typed in the address box, gets no stored credential.
                foreach (IConnectionDocument tab in new[] { gecko, chromium })
                {
                    // Only the host name differs from the stored address, and the stored
                    // credential is not sent there, so no new 200 appears.
                    h.Run(() => TypeAddress(tab, m_Site.OtherHost + "basic"));
                    Assert.True(h.WaitUntil(() => Client(tab).CurrentUrl == m_Site.OtherHost + "basic"), "other host");
                }
                Assert.Equal(2, m_Site.Count("/basic 200"));
            });
        }

        [Fact]
        public void BackForwardRefreshHomeAndTheAddressBox_Navigate()
        {
            UserSteps.Run(() =>
            {
                AddWeb("gecko", "first", Engine(BrowserTypes.Gecko));
                AddWeb("chromium", "first", Engine(BrowserTypes.Chromium));
            }, h =>
            {
                foreach (string item in new[] { "gecko", "chromium" })
                {
                    // Both items open /first on the same site, so the expected count is carried
                    // across iterations. Gecko starts at 0 and expects 1; its open, Home and
                    // Refresh leave 3, so Chromium expects 4.
                    int homes = m_Site.Count("/first 200") + 1;
                    IConnectionDocument tab = UserSteps.Open(h, item);
                    Func<string, ToolStripItem> button = name => UserSteps.TabItem(tab, name);
                    Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "first" && m_Site.Count("/first 200") == homes), item);

                    // Return in the address box goes to the address typed.
                    h.Run(() => TypeAddress(tab, m_Site.Address + "second"));
                    // After the typed navigation, Back is enabled and Forward is not, since there
                    // is nothing to go forward to.
                    Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "second" && button("btnHttpBack").Enabled && !button("btnHttpForward").Enabled), item + " address box");
                    h.Run(() => button("btnHttpBack").PerformClick());
                    // The count of /first requests is not checked after Back; the Home step below
                    // expects exactly one more, so Back must not add a /first request.
                    Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "first" && button("btnHttpForward").Enabled), item + " back");
                    h.Run(() => button("btnHttpForward").PerformClick());
                    Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "second"), item + " forward");
                    h.Run(() => button("btnHttpHome").PerformClick());
                    // Home loads the item's own page again, adding exactly one /first request.
                    Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "first" && m_Site.Count("/first 200") == homes + 1), item + " home");
                    h.Run(() => button("btnHttpRefresh").PerformClick());
                    // Refresh requests the current page again, adding a second one.
                    Assert.True(h.WaitUntil(() => m_Site.Count("/first 200") == homes + 2), item + " refresh");
                }
            });
        }

        [Fact]
        public void AcquireFields_ParseFillsTheGridWithThePagesFields_CaptureAssignsTheFocusedOne()
        {
            Guid itemId = Guid.Empty;
            // The item id is taken while the data is filled, so it can be read back from the data
            // file afterwards.
            UserSteps.Run(() => itemId = AddWeb("web", "login", Engine(BrowserTypes.Gecko)), h =>
            {
                IConnectionDocument tab = UserSteps.Open(h, "web");
                Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "login"));

                // The dialog is opened from the tab's toolbar, so it works on the page the tab has
                // loaded.
                AquireHtmlFields dialog = UserSteps.Dialog<AquireHtmlFields>(h, () => UserSteps.TabItem(tab, "btnAquireFields").PerformClick());
                h.Run(() =>
                {
                    AssignedHtmlFields fields = dialog.Controls.OfType<AssignedHtmlFields>().Single();
                    DataGridView grid = fields.DataGrid;
                    // Parse lists the page's fields: the text and password inputs get the
                    // credential placeholders, and the submit input becomes a Button row with no
                    // content.
                    UserSteps.Find<Button>(dialog, "buttonParse").PerformClick();
                    Assert.Equal(new[] { "username|%Username%|Input", "password|%Password%|Input", "submit||Button" },
                        grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["FieldId"].Value + "|" + r.Cells["FieldContent"].Value + "|" + r.Cells["FieldType"].Value));

                    // The capture button of a new row takes the page's focused field.
                    fields.AddRow();
                    // AddRow appended a fourth row, index 3, and column 1 holds its capture
                    // button. The login page autofocuses the username input, so the capture takes
                    // that field together with its placeholder.
                    typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { new DataGridViewCellEventArgs(1, 3) });
                    Assert.Equal("username|%Username%", grid.Rows[3].Cells["FieldId"].Value + "|" + grid.Rows[3].Cells["FieldContent"].Value);
                    UserSteps.Find<Button>(dialog, "buttonOk").PerformClick();
                });
                // Read back from the data file after OK: the three parsed rows and the captured
                // one, in grid order.
                Assert.Equal("username password submit username", string.Join(" ",
                    UserSteps.FromFile<HttpConnectionProperties>(h, itemId, NodeRolePropertyIds.HTTP_General).Arguments.Select(r => r.FieldId)));
            });
        }

        [Fact]
        public void AcquireFields_ParseFindsASubmitInputByItsType_WhateverItsName()
        {
            // The sign-in page's submit input is named "go" and it has no password field.
            UserSteps.Run(() => AddWeb("web", "signin", Engine(BrowserTypes.Gecko)), h =>
            {
                IConnectionDocument tab = UserSteps.Open(h, "web");
                Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "signin"));

                AquireHtmlFields dialog = UserSteps.Dialog<AquireHtmlFields>(h, () => UserSteps.TabItem(tab, "btnAquireFields").PerformClick());
                h.Run(() =>
                {
                    DataGridView grid = dialog.Controls.OfType<AssignedHtmlFields>().Single().DataGrid;
                    UserSteps.Find<Button>(dialog, "buttonParse").PerformClick();
                    // The submit input is listed as a Button row under its own name "go", and no
                    // password row appears.
                    Assert.Equal(new[] { "username|%Username%|Input", "go||Button" },
                        grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["FieldId"].Value + "|" + r.Cells["FieldContent"].Value + "|" + r.Cells["FieldType"].Value));
                });
            });
        }

        [Fact]
        public void PropertiesDialog_EditsTheHttpPage_ParsesTheCurrentPage_AndSavesToTheDataFile_AMultiEditAppliesTheTickedFields()
        {
            Guid itemId = Guid.Empty, multi1 = Guid.Empty, multi2 = Guid.Empty;
            UserSteps.Run(() =>
            {
                itemId = AddWeb("web", "login", new HttpConnectionProperties());
                multi1 = AddWeb("multi1", "first", new HttpConnectionProperties());
                multi2 = AddWeb("multi2", "first", new HttpConnectionProperties());
            }, h =>
            {
                CustomPropertiesDialog dialog = UserSteps.Properties(h, "web");
                DataGridView grid = null;
                h.Run(() =>
                {
                    // Index 1 of the browser box is expected to store Gecko, and index 1 of the
                    // authentication box FormBased, as the assertions on the stored object check.
                    Control page = UserSteps.Page(dialog, NodeRolePropertyIds.HTTP_General);
                    UserSteps.Find<CheckBox>(page, "checkBoxStandardBrowser").Checked = false;
                    UserSteps.Find<ComboBox>(page, "comboBoxExBrowser").SelectedIndex = 1;
                    UserSteps.Find<ComboBox>(page, "comboBoxExAuthentication").SelectedIndex = 1;
                    UserSteps.Find<CheckBox>(page, "checkBoxSubmit").Checked = true;
                    grid = ((AssignedHtmlFields)page.Controls.Find("AssignedHtmlFields", true).Single()).DataGrid;
                    // "Parse document" saves the page and loads the item's page with the engine chosen.
                    UserSteps.Find<Button>(page, "buttonParseDoc").PerformClick();
                });
                // Parsing loads the page first, so the test waits until the grid holds the three
                // fields before checking it.
                Assert.True(h.WaitUntil(() => grid.Rows.Count == 3), "parse");
                Assert.Equal(new[] { "username", "password", "submit" }, h.Run(() => grid.Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells["FieldId"].Value).ToList()));
                UserSteps.Ok(h, dialog);

                HttpConnectionProperties stored = UserSteps.FromFile<HttpConnectionProperties>(h, itemId, NodeRolePropertyIds.HTTP_General);
                Assert.False(stored.UseStandardBrowser);
                Assert.Equal(BrowserTypes.Gecko, stored.BrowserType);
                Assert.Equal(HttpAuthTypes.FormBased, stored.AuthType);
                Assert.True(stored.AutoSubmit);
                // The submit row is stored with empty content.
                Assert.Equal("username|%Username% password|%Password% submit|", string.Join(" ", stored.Arguments.Select(r => r.FieldId + "|" + r.FieldContent)));

                // A multi-edit of two items with only the authentication's box ticked changes the
                // authentication and leaves the standard-browser flag.
                h.Run(() =>
                {
                    // Two items are selected at once, so the Properties command opens one dialog
                    // for both.
                    h.Form.NavigationTree.SelectedNode = ProgramUi.Find(h.Form.NavigationTree.Nodes, multi1);
                    h.Form.NavigationTree.SelectedNodes.Add(ProgramUi.Find(h.Form.NavigationTree.Nodes, multi2));
                });
                dialog = UserSteps.Dialog<CustomPropertiesDialog>(h, () => UserSteps.Click(h.Form, "buttonItemProperties"));
                h.Run(() =>
                {
                    Control page = UserSteps.Page(dialog, NodeRolePropertyIds.HTTP_General);
                    UserSteps.Find<CheckBox>(page, "checkBoxStandardBrowser").Checked = false;
                    UserSteps.Find<ComboBox>(page, "comboBoxExAuthentication").SelectedIndex = 1;
                    // Only this box is ticked, so only the authentication value is applied to both
                    // items; the unticked standard-browser change is dropped.
                    UserSteps.Find<CheckBox>(page, "checkBoxX3").Checked = true;
                });
                UserSteps.Ok(h, dialog);
                foreach (Guid multi in new[] { multi1, multi2 })
                {
                    stored = UserSteps.FromFile<HttpConnectionProperties>(h, multi, NodeRolePropertyIds.HTTP_General);
                    Assert.Equal(HttpAuthTypes.FormBased, stored.AuthType);
                    // Both items keep UseStandardBrowser true, the value of the default properties
                    // they were created with.
                    Assert.True(stored.UseStandardBrowser);
                }
            });
        }

        [Fact]
        public void GlobalHttpSettings_AreSavedFromTheSettingsDialog_AndTheComponentsCheckReportsEachEngine()
        {
            UserSteps.Run(() => AddWeb("gecko", "first", Engine(BrowserTypes.Gecko)), h =>
            {
                // The settings dialog is opened from the main menu's settings entry; its HTTP page
                // is a user-settings page, not an item's.
                CustomPropertiesDialog dialog = UserSteps.Dialog<CustomPropertiesDialog>(h, () => UserSteps.Click(h.Form, "buttonItemSettings"));
                h.Run(() =>
                {
                    Control page = UserSteps.Page(dialog, NodeRolePropertyIds.UserSettings_Http);
                    // Index 2 is expected to store Chromium as the standard browser, per the
                    // assertions below.
                    UserSteps.Find<ComboBox>(page, "comboBoxExBrowser").SelectedIndex = 2;
                    UserSteps.Find<CheckBox>(page, "checkBoxEnableHighDPI").Checked = false;
                });
                UserSteps.Ok(h, dialog);
                // Global settings are stored under the settings id instead of an item id.
                HttpSettings stored = UserSteps.FromFile<HttpSettings>(h, ConfigDataAccessor.SettingsId, NodeRolePropertyIds.UserSettings_Http);
                Assert.Equal(BrowserTypes.Chromium, stored.StandardBrowser);
                Assert.False(stored.EnableHighDPIChromium);
                // Besides the file, the in-memory accessor also returns the new standard browser.
                Assert.Equal(BrowserTypes.Chromium, HttpConfigDataAccessor.HttpSettings.StandardBrowser);

                // Mono has no Internet Explorer and no Visual C++ runtime (Chromium offers its
                // download); the Gecko runtime runs once a Gecko page was opened.
                IConnectionDocument tab = UserSteps.Open(h, "gecko");
                Assert.True(h.WaitUntil(() => Address(tab) == m_Site.Address + "first"));
                h.Run(() => UserSteps.Click(h.Form, "buttonItemComponentsCheck"));
                // The harness's Controls helper finds the components-check control in the main
                // window. Only the three browser-engine results are kept, in the order the check
                // reported them.
                List<ComponentCheckData> check = h.Run(() => MainFormHarness.Controls(h.Form).OfType<ComponentsCheckControl>().Single().Results
                    .Where(cp => cp.Category.Contains("Internet Explorer") || cp.Category.Contains("Chromium") || cp.Category.Contains("Gecko")).ToList());
                Assert.Equal("Error Error OK", string.Join(" ", check.Select(cp => cp.Result)));
                // The second of those results offers a fix button.
                Assert.True(check[1].ShowFixButton);
            });
        }
    }
}
