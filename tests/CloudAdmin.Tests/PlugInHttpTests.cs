using System;
using System.Collections.Generic;
using System.Diagnostics;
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
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CommonHelper.Helper;
using PlugInHttp.Controls;
using PlugInHttp.DataObjects;
using PlugInHttp.Dialogs;
using PlugInHttp.Helper;
using PlugInHttp.Settings;
using Xunit;
using BrowserTypes = PlugInHttp.DataObjects.BrowserTypes;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The HTTP plug-in's jobs through HttpClientControl and its dialogs, with the Gecko and Chromium
    /// stand-in engines, against a small web site on 127.0.0.1. (IE, the default engine, is the
    /// WinForms WebBrowser, which does not navigate under Mono.)
    /// </summary>
    [Collection("DataAccessor")]
    public class PlugInHttpTests : IDisposable
    {
        /// <summary>A login form posting to /welcome, a second page and a page behind basic authentication.</summary>
        sealed class WebSite : IDisposable
        {
            readonly HttpListener m_Listener = new HttpListener();
            public readonly string Address;
            public readonly List<string> Posts = new List<string>();
            public readonly List<string> Served = new List<string>();

            public WebSite()
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                int port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Address = "http://127.0.0.1:" + port + "/";
                m_Listener.Prefixes.Add(Address);
                m_Listener.Start();
                new Thread(Serve) { IsBackground = true }.Start();
            }

            void Serve()
            {
                while (m_Listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = m_Listener.GetContext(); }
                    catch (Exception) { return; }
                    string path = context.Request.Url.AbsolutePath, page;
                    if (context.Request.HttpMethod == "POST")
                        lock (Posts) Posts.Add(new StreamReader(context.Request.InputStream).ReadToEnd());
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
                    else
                        page = "<html><head><title>" + path.Trim('/') + "</title></head><body></body></html>";
                    lock (Served) Served.Add(path + " " + context.Response.StatusCode);
                    byte[] bytes = Encoding.UTF8.GetBytes(page);
                    context.Response.ContentType = "text/html; charset=utf-8";
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                }
            }

            public void Dispose()
            {
                m_Listener.Close();
            }
        }

        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "PlugInHttpTests-" + Guid.NewGuid());
        readonly WebSite m_Site = new WebSite();

        public PlugInHttpTests()
        {
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Directory.CreateDirectory(m_Dir);
            DataAccessor.OfflineFile = Path.Combine(m_Dir, "offline.xml");
            DataAccessor.Offline = false;
            DataAccessor.EnvironmentFile = Path.Combine(m_Dir, "env", "data.xml");
            Assert.True(DataAccessor.Initialize());
            prileno.vSIT2.vSecureIT2.InitializeWithStandardPwd();
        }

        public void Dispose()
        {
            m_Site.Dispose();
            Directory.Delete(m_Dir, true);
        }

        /// <summary>Runs the UI thread's queue until the condition holds (or 10 s pass).</summary>
        static bool Pump(Func<bool> until)
        {
            var watch = Stopwatch.StartNew();
            while (!until() && watch.ElapsedMilliseconds < 10000)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return until();
        }

        HttpConnectionProperties Props(string page, BrowserTypes engine)
        {
            return new HttpConnectionProperties { Url = m_Site.Address + page, UseStandardBrowser = false, BrowserType = engine };
        }

        static HttpClientControl Connect(HttpConnectionProperties props, string user = null, string password = null)
        {
            var connParams = new ConnectionParameter
            {
                BaseItem = new BaseItem { ItemId = Guid.NewGuid(), Text = "web" },
                ConnectionProperties = new ConnectionProperties { Url = props.Url },
                DisplayProperties = new DisplayProperties { ShowInTab = true },
                Properties = new List<object> { props }
            };
            CredentialsParameter credParams = user == null ? null : new CredentialsParameter
            {
                CredentialsProperties = new CredentialsProperties { Username = user, Domain = string.Empty, Password = prileno.vSIT2.vSecureIT2.SetClearTextPassword(password) }
            };
            var ctrl = new HttpClientControl();
            Assert.True(ctrl.Connect(connParams, credParams));
            return ctrl;
        }

        static string Url(HttpClientControl ctrl)
        {
            return ctrl.m_CustomBrowser.GetCurrentUrl();
        }

        static ToolStripItem Item(HttpClientControl ctrl, string name)
        {
            return ctrl.AdministrationToolbarMenuItems.Single(i => i.Name == name);
        }

        [Fact]
        public void HttpItemOpensThePageWithTheEngineItsPropertiesChoose()
        {
            var plugIn = new PlugInHttp.PlugInHttp();
            Assert.IsType<HttpClientControl>(plugIn.GetClientControl(ConnectionProtocols.WebBrowser));
            Assert.IsType<HttpClientControl>(plugIn.GetClientControl(ConnectionProtocols.Html));

            HttpClientControl gecko = Connect(Props("first", BrowserTypes.GeckoFx));
            HttpClientControl chromium = Connect(Props("first", BrowserTypes.Chromium));
            Assert.IsType<CustomGeckoControl>(gecko.m_CustomBrowser);
            Assert.IsType<CustomChromiumControl>(chromium.m_CustomBrowser);
            Assert.True(Pump(() => Url(gecko) == m_Site.Address + "first" && Url(chromium) == m_Site.Address + "first"));
            Assert.Equal(m_Site.Address + "first", Item(gecko, "txtHttpUrl").Text);
            Assert.Equal(m_Site.Address + "first", Item(chromium, "txtHttpUrl").Text);

            // The standard browser comes from the global HTTP settings.
            HttpConfigDataAccessor.HttpSettings = new HttpSettings { StandardBrowser = BrowserTypes.Gecko };
            Assert.IsType<CustomGeckoControl>(Connect(new HttpConnectionProperties { Url = m_Site.Address + "first" }).m_CustomBrowser);
            Assert.IsType<CustomIEControl>(Connect(new HttpConnectionProperties { Url = m_Site.Address + "first", UseStandardBrowser = false }).m_CustomBrowser);
        }

        [Theory]
        [InlineData(BrowserTypes.Gecko)]
        [InlineData(BrowserTypes.Chromium)]
        public void FormLoginFillsTheAssignedFieldsAndPostsTheStoredCredential(BrowserTypes engine)
        {
            HttpConnectionProperties props = Props("login", engine);
            props.AuthType = HttpAuthTypes.FormBased;
            props.AutoSubmit = true;
            props.Arguments.Add(new HtmlRowData { FieldId = "username", FieldContent = "%Username%" });
            props.Arguments.Add(new HtmlRowData { FieldId = "password", FieldContent = "%Password%" });
            props.Arguments.Add(new HtmlRowData { FieldId = "submit", FieldType = HtmlRowType.Button });
            HttpClientControl ctrl = Connect(props, "alice", "s3cret");

            Assert.True(Pump(() => Url(ctrl) == m_Site.Address + "welcome"));
            Assert.Equal(new[] { "username=alice&password=s3cret&submit=Go" }, m_Site.Posts);
        }

        [Fact]
        public void FormLoginWithAWrongSubmitFieldLeavesThePageUnchanged()
        {
            HttpConnectionProperties props = Props("login", BrowserTypes.Gecko);
            props.AuthType = HttpAuthTypes.FormBased;
            props.AutoSubmit = true;
            props.Arguments.Add(new HtmlRowData { FieldId = "username", FieldContent = "%Username%" });
            props.Arguments.Add(new HtmlRowData { FieldId = "nosuchbutton", FieldType = HtmlRowType.Button });
            HttpClientControl ctrl = Connect(props, "alice", "s3cret");

            Assert.True(Pump(() => Url(ctrl) == m_Site.Address + "login"));
            // The login step ran with the page's load: the user field is filled, no button was found.
            var user = (Gecko.DOM.GeckoInputElement)((Gecko.GeckoWebBrowser)ctrl.m_CustomBrowser.BrowserControl).Document.GetElementById("username");
            Assert.Equal("alice", user.Value);
            Application.DoEvents();
            Assert.Empty(m_Site.Posts);
            Assert.Equal(m_Site.Address + "login", ctrl.CurrentUrl);
        }

        [Fact]
        public void BasicAuthenticationWithTheStoredCredentialReachesTheProtectedPage()
        {
            HttpClientControl ctrl = Connect(Props("basic", BrowserTypes.Gecko), "alice", "s3cret");

            Assert.True(Pump(() => m_Site.Served.Contains("/basic 200")));
            Assert.Equal(new[] { "/basic 401", "/basic 200" }, m_Site.Served);
        }

        [Theory]
        [InlineData(BrowserTypes.Gecko)]
        [InlineData(BrowserTypes.Chromium)]
        public void BackForwardHomeAndTheAddressBoxNavigate(BrowserTypes engine)
        {
            HttpClientControl ctrl = Connect(Props("first", engine));
            var address = (ToolStripTextBox)Item(ctrl, "txtHttpUrl");
            Assert.True(Pump(() => Url(ctrl) == m_Site.Address + "first"));

            // Return in the address box goes to the address typed.
            address.Text = m_Site.Address + "second";
            typeof(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(address.TextBox, new object[] { new KeyEventArgs(Keys.Return) });
            Assert.True(Pump(() => Url(ctrl) == m_Site.Address + "second"), "address box");
            Assert.True(Item(ctrl, "btnHttpBack").Enabled);
            Assert.False(Item(ctrl, "btnHttpForward").Enabled);

            Item(ctrl, "btnHttpBack").PerformClick();
            Assert.True(Pump(() => address.Text == m_Site.Address + "first" && Item(ctrl, "btnHttpForward").Enabled), "back");
            Item(ctrl, "btnHttpForward").PerformClick();
            Assert.True(Pump(() => address.Text == m_Site.Address + "second"), "forward");
            Item(ctrl, "btnHttpHome").PerformClick();
            Assert.True(Pump(() => address.Text == m_Site.Address + "first" && m_Site.Served.Count(s => s == "/first 200") == 2), "home");
            Item(ctrl, "btnHttpRefresh").PerformClick();
            Assert.True(Pump(() => m_Site.Served.Count(s => s == "/first 200") == 3), "refresh");
        }

        [Fact]
        public void ParseDocumentFillsTheFieldGridAndCaptureAssignsTheFocusedField()
        {
            HttpConnectionProperties props = Props("login", BrowserTypes.Gecko);
            HttpClientControl ctrl = Connect(props);
            Assert.True(Pump(() => Url(ctrl) == m_Site.Address + "login"));

            Guid itemId = ctrl.m_ConnectionParams.BaseItem.ItemId;
            Item(ctrl, "btnAquireFields").PerformClick();
            AquireHtmlFields dialog = Application.OpenForms.OfType<AquireHtmlFields>().Single();
            DataGridView grid = dialog.Controls.OfType<AssignedHtmlFields>().Single().DataGrid;
            ((Button)dialog.Controls.Find("buttonParse", true).Single()).PerformClick();
            Assert.Equal(new[] { "username|%Username%|Input", "password|%Password%|Input", "submit||Button" },
                grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["FieldId"].Value + "|" + r.Cells["FieldContent"].Value + "|" + r.Cells["FieldType"].Value));

            // The capture button of a new row takes the page's focused field.
            dialog.Controls.OfType<AssignedHtmlFields>().Single().AddRow();
            typeof(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grid, new object[] { new DataGridViewCellEventArgs(1, 3) });
            Assert.Equal("username", grid.Rows[3].Cells["FieldId"].Value);
            Assert.Equal("%Username%", grid.Rows[3].Cells["FieldContent"].Value);

            // OK keeps the fields with the connection.
            ((Button)dialog.Controls.Find("buttonOk", true).Single()).PerformClick();
            var stored = (HttpConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(HttpConnectionProperties),
                DataAccessor.PropertiesGet(itemId, NodeTypeIds.Connection, NodeRolePropertyIds.HTTP_General));
            Assert.Equal("username password submit username", string.Join(" ", stored.Arguments.Select(r => r.FieldId)));
        }

        /// <summary>What the properties dialog does on Save: stores the page's object with the item.</summary>
        sealed class PageSave : CloudAdminAPI.Interfaces.ICustomPropertiesDialogSave
        {
            public ConnectionPropertiesControl Page;
            public Guid ItemId;

            public bool Save(bool closePropertiesDialog, bool saveAllWithoutChanges)
            {
                return DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = ItemId, PropertiesId = NodeRolePropertyIds.HTTP_General,
                    XmlData = SerializerFunctions.GetXmlStringForObject(typeof(HttpConnectionProperties), Page.Properties) });
            }
        }

        [Fact]
        public void ParseCurrentWebsiteOnThePropertiesPageListsThePageFields()
        {
            PlugInAccessor.Initialize();
            var item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = DataAccessor.GetRootItem(NodeTypeIds.FolderConnections).ItemId, NodeTypeId = NodeTypeIds.Connection, Text = "web" };
            DataAccessor.BaseItemSet(item);
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = item.ItemId, PropertiesId = NodeRolePropertyIds.ConnectionProperties,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), new ConnectionProperties { Url = m_Site.Address + "login" }) });

            var page = new ConnectionPropertiesControl { Properties = Props("login", BrowserTypes.GeckoFx), BaseItem = item };
            page.SaveOperator = new PageSave { Page = page, ItemId = item.ItemId };
            var form = new Form();
            form.Controls.Add(page);
            form.Show();
            ((Button)page.Controls.Find("buttonParseDoc", true).Single()).PerformClick();

            DataGridView grid = ((AssignedHtmlFields)page.Controls.Find("AssignedHtmlFields", true).Single()).DataGrid;
            Assert.True(Pump(() => grid.Rows.Count == 3));
            Assert.Equal(new[] { "username", "password", "submit" }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells["FieldId"].Value));
            form.Close();
        }

        [Fact]
        public void HttpPropertiesAreEditedSavedAndReadBack()
        {
            HttpConnectionProperties props = Props("login", BrowserTypes.IE);
            props.Arguments.Add(new HtmlRowData { FieldId = "user", FieldContent = "%Username%" });
            var page = new ConnectionPropertiesControl { Properties = props };
            ((ComboBox)page.Controls.Find("comboBoxExBrowser", true).Single()).SelectedIndex = 2;
            ((ComboBox)page.Controls.Find("comboBoxExAuthentication", true).Single()).SelectedIndex = 1;
            ((CheckBox)page.Controls.Find("checkBoxSubmit", true).Single()).Checked = true;

            var read = (HttpConnectionProperties)SerializerFunctions.GetObjectFromXmlString(typeof(HttpConnectionProperties),
                SerializerFunctions.GetXmlStringForObject(typeof(HttpConnectionProperties), page.Properties));
            Assert.Equal(BrowserTypes.Chromium, read.BrowserType);
            Assert.Equal(HttpAuthTypes.FormBased, read.AuthType);
            Assert.True(read.AutoSubmit);
            Assert.Equal("user|%Username%", string.Join(";", read.Arguments.Select(r => r.FieldId + "|" + r.FieldContent)));
        }

        [Fact]
        public void ComponentCheckReportsEachEngine()
        {
            GeckoFxHelper.Start();
            List<ComponentCheckData> check = new PlugInHttp.PlugInHttp().ExecuteCheck();
            // Mono has no Internet Explorer and no Visual C++ runtime (Chromium offers its download);
            // the Gecko runtime has been started.
            Assert.Equal("Error Error OK", string.Join(" ", check.Select(c => c.Result)));
            Assert.True(check[1].ShowFixButton);
        }

        [Fact]
        public void GlobalHttpSettingsAreEditedSavedAndReadBack()
        {
            var control = new HttpSettingsControl { Properties = new HttpSettings() };
            var combo = (ComboBox)control.Controls.Find("comboBoxExBrowser", true).Single();
            combo.SelectedIndex = 2;
            ((CheckBox)control.Controls.Find("checkBoxEnableHighDPI", true).Single()).Checked = false;
            HttpConfigDataAccessor.HttpSettings = (HttpSettings)control.Properties;

            HttpSettings read = HttpConfigDataAccessor.HttpSettings;
            Assert.Equal(BrowserTypes.Chromium, read.StandardBrowser);
            Assert.False(read.EnableHighDPIChromium);
            Assert.True(read.SupressJavaScriptMessages);
        }
    }
}
