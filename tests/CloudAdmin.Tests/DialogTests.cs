/*
 * These tests drive the running MainForm's dialogs through MainFormHarness. Each test sets up
 * data, registers answers for the dialogs a command will open, then runs the form's private event
 * handler and checks the stored data, profile or environments. Field and Click find private
 * members by name through reflection, so renaming a handler or field in the forms breaks these
 * tests only at run time. Press and Later post their work with BeginInvoke, so a dialog answer
 * returns before clicks that open further dialogs. UpdateServer serves fixed texts over local HTTP
 * for the update check.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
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
using CloudAdminAPI.Security;
using CloudAdminCommon.Access;
using CloudAdminConsole;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.User;
using CloudAdminCommon.Config;
using CloudAdminUI.Dialogs;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>The dialogs, opened from the running MainForm behind the licence check.</summary>
    [Collection("DataAccessor")]
    public class DialogTests
    {
        /// <summary>
        /// NonPublic and Static are included so private instance fields, handlers and static
        /// members are all found.
        /// </summary>
        const BindingFlags Members = BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public;

        static string ConsoleText(string name)
        {
            // Looks up a string of the console assembly's resources by name, as the program shows
            // it.
            return new System.Resources.ResourceManager("CloudAdminConsole.Properties.Resources", typeof(MainForm).Assembly).GetString(name);
        }

        static T Field<T>(object target, string name)
        {
            // GetField returns null when no field has that name, so a wrong name fails here with a
            // NullReferenceException. A wrong T fails in the cast.
            return (T)target.GetType().GetField(name, Members).GetValue(target);
        }

        /// <summary>Runs a handler of the form as the user's click does.</summary>
        static void Click(object target, string handler)
        {
            // The handler runs with a null sender and EventArgs.Empty. Exceptions it throws arrive
            // wrapped in TargetInvocationException.
            target.GetType().GetMethod(handler, Members).Invoke(target, new object[] { null, EventArgs.Empty });
        }

        /// <summary>Types the texts into the form's text boxes, in their order.</summary>
        static void Fill(Form form, params string[] texts)
        {
            // Texts map to boxes by control order. A null text leaves that box as it is, so
            // Fill(form, null, "x") changes only the second box. More texts than boxes throws
            // IndexOutOfRangeException.
            TextBoxBase[] boxes = MainFormHarness.Controls(form).OfType<TextBoxBase>().ToArray();
            for (int i = 0; i < texts.Length; i++)
                if (texts[i] != null)
                    boxes[i].Text = texts[i];
        }

        /// <summary>Clicks the button once the answer has returned (the click may open further dialogs).</summary>
        static void Press(Form form, string button)
        {
            // Only an enabled button with exactly that text counts; First throws if none exists.
            // The click is posted, not run, so the answering callback finishes first.
            Button target = MainFormHarness.Controls(form).OfType<Button>().First(cp => cp.Text == button && cp.Enabled);
            form.BeginInvoke((Action)target.PerformClick);
        }

        /// <summary>Runs the steps later on the dialog's own thread, so the answer returns while they open further dialogs.</summary>
        static void Later(Form form, Action steps)
        {
            form.BeginInvoke(steps);
        }

        static void Select(ListView list, string text)
        {
            // Every item is visited, so items that do not match are deselected and only the named
            // one stays selected.
            foreach (ListViewItem item in list.Items)
                item.Selected = item.Text == text;
        }

        static Guid Add(string text, Guid parentId, Guid nodeTypeId, string externalId = null)
        {
            // ExternalId is optional and stays null unless a caller passes one, as the favourite
            // links below do.
            BaseItem item = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = parentId, NodeTypeId = nodeTypeId, Text = text, ExternalId = externalId };
            DataAccessor.BaseItemSet(item);
            return item.ItemId;
        }

        static Guid Root(Guid folderTypeId)
        {
            return DataAccessor.GetRootItem(folderTypeId).ItemId;
        }

        static void SetProperties(Guid itemId, Guid propertiesId, string xml)
        {
            DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = itemId, PropertiesId = propertiesId, XmlData = xml });
        }

        static bool HasProperties(Guid itemId)
        {
            // Scans every stored property row for one belonging to the item, whatever its
            // properties id or user.
            return DataAccessor.PropertiesGetAll().Exists(cp => cp.ItemId == itemId);
        }

        /// <summary>A property of no item, a favourite of no item and a connection with its folder's display properties.</summary>
        static Guid[] AddOptimizerFaults()
        {
            Guid orphan = Guid.NewGuid();
            SetProperties(orphan, NodeRolePropertyIds.BaseDisplay, "<DisplayProperties />");
            Guid favorite = Add("gone", Root(NodeTypeIds.FolderFavorites), NodeTypeIds.FavoritesLink, Guid.NewGuid().ToString());
            Guid folder = Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
            Guid child = Add("srv1", folder, NodeTypeIds.Connection);
            SetProperties(folder, NodeRolePropertyIds.BaseDisplay, "<DisplayProperties><ResolutionX>800</ResolutionX></DisplayProperties>");
            SetProperties(child, NodeRolePropertyIds.BaseDisplay, "<DisplayProperties><ResolutionX>800</ResolutionX></DisplayProperties>");
            return new[] { orphan, favorite, child };
        }

        [Fact]
        public void OptimizerListsEachFaultAndFixesTheChosenOnes()
        {
            Guid[] faults = null;
            // The fault data is created in the harness setup, and the closure hands the ids out to
            // the test.
            using (MainFormHarness h = new MainFormHarness(() => faults = AddOptimizerFaults()))
            {
                // The handler is posted instead of run through h.Run, so the call returns while
                // the wizard stays open. WaitUntil then polls the open forms for it.
                h.Form.BeginInvoke((Action)(() => Click(h.Form, "buttonItemCheckDuplicateSettings_Click")));
                Assert.True(h.WaitUntil(() => Application.OpenForms.OfType<OptimizerWizard>().Any()));
                OptimizerWizard w = h.Run(() => Application.OpenForms.OfType<OptimizerWizard>().Single());
                // Handler and field names are built from the check name, e.g.
                // "buttonXLostPropertiesAnalyse_Click" and "buttonXLostPropertiesFix". Each
                // analysis must enable its Fix button, or the assertion names the check that found
                // nothing.
                foreach (string check in new[] { "LostProperties", "InvalidFav", "EqualParentChild" })
                {
                    h.Run(() => Click(w, "buttonX" + check + "Analyse_Click"));
                    Assert.True(h.WaitUntil(() => Field<Control>(w, "buttonX" + check + "Fix").Enabled), check + " not found");
                }
                // fix the first two only
                foreach (string check in new[] { "LostProperties", "InvalidFav" })
                {
                    h.Run(() => Click(w, "buttonX" + check + "Fix_Click"));
                    Assert.True(h.WaitUntil(() => Field<Control>(w, "buttonX" + check + "Analyse").Enabled));
                }
                h.Run(() => w.Close());

                // Only the two fixed faults are gone; the child's copied display properties
                // remain, since the parent/child check was analysed but not fixed.
                Assert.False(HasProperties(faults[0]));
                Assert.Null(DataAccessor.BaseItemGet(faults[1]));
                Assert.True(HasProperties(faults[2]));
            }
        }

        [Fact]
        public void CommandLineOptimizerFixesAllFaultsWithoutAWindow()
        {
            // The data is added after the harness has started, unlike the tests that pass a setup
            // action.
            using (MainFormHarness h = new MainFormHarness())
            {
                Guid[] faults = AddOptimizerFaults();
                // children of a folder: two texts each held twice, one text personal to two users, one setting with no text
                Guid folder = Add("Merge", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                Guid[] children = new[] { "a", "b", "c", "d" }.Select(cp => Add(cp, folder, NodeTypeIds.Connection)).ToArray();
                Guid[] users = { Guid.NewGuid(), Guid.NewGuid() };
                // Children 0 and 1 get "x" and children 2 and 3 get "y", so each text is held
                // twice.
                for (int i = 0; i < 4; i++)
                    SetProperties(children[i], NodeRolePropertyIds.BaseDisplay, i < 2 ? "x" : "y");
                // Children 0 and 1 each get a personal property with the same XML, one per user.
                for (int i = 0; i < 2; i++)
                    DataAccessor.PropertiesSet(new PropertiesItemData { ItemId = children[i], PropertiesId = NodeRolePropertyIds.RDP_Experience, UserId = users[i], XmlData = "p" });
                // Child 2 also gets a gateway setting with null XML.
                SetProperties(children[2], NodeRolePropertyIds.RDP_Gateway, null);
                // as Program.Main does for the optimizer switch
                DataOptimizerOptions options = new DataOptimizerOptions { DeleteRecursion = true, InvalidFavorites = true, NoParentItem = true, PropsWithoutItem = true, SamePropsParentAndChild = true, SamePropsUseInheritParent = true };
                new OptimizerWizard(options).StartOptimizer();

                Assert.False(HasProperties(faults[0]));
                Assert.Null(DataAccessor.BaseItemGet(faults[1]));
                Assert.False(HasProperties(faults[2]));
                // After the run the change log must be switched back on.
                Assert.False(DataAccessor.TurnOffChangeLog);
                // one text moves up to the folder, the other stays on its children; no user loses the personal one
                Assert.Equal("x", DataAccessor.PropertiesGet(folder, NodeTypeIds.FolderConnections, NodeRolePropertyIds.BaseDisplay, PropertiesUsageTypes.Default));
                Assert.Equal("y", DataAccessor.PropertiesGet(children[2], NodeTypeIds.Connection, NodeRolePropertyIds.BaseDisplay, PropertiesUsageTypes.Default));
                Assert.All(users, user => Assert.Contains(DataAccessor.PropertiesGetAll(), cp => cp.UserId == user && cp.XmlData == "p"));

                // a non-admin removes only personal favourites of no item
                DataAccessor.SecurityGroupSet(new SecurityGroup { GroupId = Guid.NewGuid(), Groupname = "Operators" });
                // The accessor's groups and user id are saved here and restored after the
                // optimizer, so later steps run as the original user again.
                List<Guid> groups = DataAccessor.AssignedGroups;
                Guid userId = DataAccessor.UserId;
                DataAccessor.AssignedGroups = new List<Guid>();
                DataAccessor.UserId = Guid.NewGuid();
                // The shared favourite has no UserId; the personal one belongs to the temporary
                // user. Both point to item ids no item has.
                Guid shared = Add("gone", Root(NodeTypeIds.FolderFavorites), NodeTypeIds.FavoritesLink, Guid.NewGuid().ToString());
                BaseItem personal = new BaseItem { ItemId = Guid.NewGuid(), ParentItemId = Root(NodeTypeIds.FolderFavorites), NodeTypeId = NodeTypeIds.FavoritesLink, Text = "mine", ExternalId = Guid.NewGuid().ToString(), UserId = DataAccessor.UserId };
                DataAccessor.BaseItemSet(personal);
                new OptimizerWizard(new DataOptimizerOptions { InvalidFavorites = true }).StartOptimizer();
                DataAccessor.AssignedGroups = groups;
                DataAccessor.UserId = userId;
                // With no groups, InvalidFavorites must keep the shared favourite and remove only
                // the temporary user's own one.
                Assert.NotNull(DataAccessor.BaseItemGet(shared));
                Assert.Null(DataAccessor.BaseItemGet(personal.ItemId));
            }
        }

        static DevComponents.AdvTree.Node FindNode(DevComponents.AdvTree.NodeCollection nodes, string text)
        {
            // Depth-first in pre-order, so the first node with the text wins, a parent before its
            // children. Returns null when no node matches.
            foreach (DevComponents.AdvTree.Node node in nodes)
            {
                if (node.Text == text)
                    return node;
                DevComponents.AdvTree.Node found = FindNode(node.Nodes, text);
                if (found != null)
                    return found;
            }
            return null;
        }

        [Fact]
        public void SelectedFolderIsExportedAndImportedIntoAnotherEnvironment()
        {
            // Temporary export file; the finally block deletes it even when an assertion fails.
            string file = Path.Combine(Path.GetTempPath(), "DialogTests-" + Guid.NewGuid() + ".rde");
            try
            {
                // The setup builds "Servers" under the connections root, with "srv1" inside it;
                // the export covers the selected folder.
                using (MainFormHarness h = new MainFormHarness(() => Add("srv1", Add("Servers", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections), NodeTypeIds.Connection)))
                {
                    h.Run(() => h.Form.NavigationTree.SelectedNode = FindNode(h.Form.NavigationTree.Nodes, "Servers"));
                    // Both answers are registered before the export command runs: the wizard gets
                    // the file path and OK, then the done message gets OK.
                    h.Answer<ExportWizard>(w => { Fill(w, file); Press(w, "OK"); });
                    h.Answer(CloudAdminUI.Properties.Resources.ExportWizard_ExportRDEDone, "OK");
                    h.Run(() => Click(h.Form, "commandExport_Executed"));
                    Assert.True(h.Answered);
                }
                using (MainFormHarness h = new MainFormHarness())
                {
                    // The second harness starts without srv1, so finding it afterwards proves the
                    // import added it.
                    Assert.Null(h.Run(() => FindNode(h.Form.NavigationTree.Nodes, "srv1")));
                    h.Answer<ImportWizard>(w => { Fill(w, file); Press(w, "OK"); });
                    h.Run(() => Click(h.Form, "commandImport_Executed"));
                    Assert.True(h.Answered);
                    // The imported connection must keep its folder as parent.
                    Assert.Equal("Servers", h.Run(() => FindNode(h.Form.NavigationTree.Nodes, "srv1").Parent.Text));
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void PortableVersionWritesThePortableFileTheStartReads()
        {
            using (MainFormHarness h = new MainFormHarness())
            {
                string destination = Path.Combine(h.Dir, "stick");
                Directory.CreateDirectory(destination);
                // Saves the profile so a profile file exists for the portable copy.
                ProfileAccessor.SaveProfile();   // as the login does
                // The dialog gets the destination folder, and its first check box is cleared
                // before OK.
                h.Answer<PortableVersionDialog>(d => { Fill(d, destination); MainFormHarness.Controls(d).OfType<CheckBox>().First().Checked = false; Press(d, "OK"); });
                h.Answer(CloudAdminUI.Properties.Resources.PortableVersion_SuccessfulCopyFiles, "OK");
                h.Run(() => Click(h.Form, "buttonItemPortableVersion_Click"));
                Assert.True(h.Answered);

                // Program.Main reads it beside the program: here the working folder stands for the copy's folder
                string folder = Directory.GetCurrentDirectory();
                Directory.SetCurrentDirectory(destination);
                try
                {
                    // Constructed with false, the data is read from the working folder, which here
                    // is the copy's folder. Its file name must match the one the true form names.
                    PortableData portable = new PortableData(false);
                    Assert.Equal(Path.GetFileName(new PortableData(true).PortableFileName), Path.GetFileName(portable.PortableFileName));
                    // The copied settings file must hold the harness data file's content, and the
                    // profile file must exist beside it.
                    Assert.Equal(File.ReadAllText(h.DataFile), File.ReadAllText(Path.GetFullPath(portable.GetValueAsString("SettingsFile"))));
                    Assert.True(File.Exists(Path.GetFullPath(portable.GetValueAsString("ProfileFile"))));
                    // The portable file records standard password protection as the encryption
                    // mode.
                    Assert.Equal(EnvironmentProtectionTypes.StandardPwd.ToString(), portable.GetValueAsString("EncryptionMode"));
                }
                finally
                {
                    Directory.SetCurrentDirectory(folder);
                }
            }
        }

        [Fact]
        public void StartOffersTheLastSessionsConnectionsToRestoreOnce()
        {
            // The setup turns on the restore list and stores two last-session tabs: srv1 and an
            // item id that has no item.
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                Guid srv1 = Add("srv1", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection);
                ConnectionSettings settings = ConfigDataAccessor.ConnectionSettings;
                settings.ShowRestoreConnectionList = true;
                ConfigDataAccessor.ConnectionSettings = settings;
                // the last session's tabs: srv1 and an item removed since
                InternalSettings internalSettings = ConfigDataAccessor.InternalSettings;
                internalSettings.RestoreConnections = new List<ConnStateParams> { new ConnStateParams { ItemId = srv1, TabId = Guid.NewGuid() }, new ConnStateParams { ItemId = Guid.NewGuid(), TabId = Guid.NewGuid() } };
                ConfigDataAccessor.InternalSettings = internalSettings;
            }))
            {
                string[] offered = null;
                h.Answer<RestoreConnectionListDialog>(d =>
                {
                    // Only the checked entries are collected, as their display strings.
                    offered = MainFormHarness.Controls(d).OfType<CheckedListBox>().Single().CheckedItems.Cast<string>().ToArray();
                    Press(d, CloudAdminResources.Resources.ButtonContinue);
                });
                // offered once: the list is emptied when the dialog closes
                Assert.True(h.WaitUntil(() => ConfigDataAccessor.InternalSettings.RestoreConnections.Count == 0));
                // The tab whose item no longer exists is not offered; only srv1 is.
                Assert.Equal(new[] { "srv1" }, offered);
            }
        }

        [Fact]
        public void AboutShowsTheVersionAndTheSplashScreenBuildsUpToTheRefusingLicence()
        {
            using (MainFormHarness h = new MainFormHarness())
            {
                string[] shown = null;
                // Every control text of the About dialog is collected before it is closed.
                h.Answer<DialogInfoAbout>(d => { shown = MainFormHarness.Controls(d).Select(cp => cp.Text).ToArray(); Press(d, CloudAdminResources.Resources.ButtonClose); });
                h.Run(() => Click(h.Form, "buttonItemAbout_Click"));
                Assert.Contains(typeof(MainForm).Assembly.GetName().Version.ToString(), shown);
                // Without a licence the dialog shows the licence reading error as the start of one
                // of its texts.
                Assert.Contains(shown, cp => cp.StartsWith(CloudAdminUI.Properties.Resources.InfoAbout_ErrorReadingLicense));

                // its layout comes from its resources; then it asks the licence, which no licence here passes
                Assert.IsType<CommonHelper.License.LicenseException>(h.Run(() => Record.Exception(() => new SplashScreen())));
            }
        }

        /// <summary>A plain HTTP server on 127.0.0.1: a GET gets the text the file name maps to, until disposed.</summary>
        sealed class UpdateServer : IDisposable
        {
            /// <summary>
            /// Port 0 lets the operating system choose a free port, which is read back after Start.
            /// </summary>
            readonly TcpListener m_Listener = new TcpListener(IPAddress.Loopback, 0);
            readonly Thread m_Thread;
            public readonly Dictionary<string, string> Files = new Dictionary<string, string>();
            public readonly string Url;

            public UpdateServer()
            {
                m_Listener.Start();
                Url = "http://127.0.0.1:" + ((IPEndPoint)m_Listener.LocalEndpoint).Port + "/";
                // One background thread serves connections one after another. Stopping the
                // listener makes AcceptTcpClient throw, and the catches end the loop quietly.
                // IsBackground keeps a stuck thread from keeping the process alive.
                m_Thread = new Thread(() =>
                {
                    try
                    {
                        while (true)
                        {
                            using (TcpClient client = m_Listener.AcceptTcpClient())
                            using (NetworkStream stream = client.GetStream())
                            {
                                // Only the request line is read; headers are ignored. A missing
                                // line becomes empty and gets a 404.
                                string request = new StreamReader(stream).ReadLine() ?? string.Empty;
                                string[] parts = request.Split(' ');
                                string text = string.Empty;
                                // "GET /version.txt HTTP/1.1" splits to "/version.txt" and looks
                                // up "version.txt". On a miss TryGetValue sets text to null, which
                                // the next line turns into an empty body.
                                bool found = parts.Length > 1 && Files.TryGetValue(parts[1].TrimStart('/'), out text);
                                byte[] body = Encoding.UTF8.GetBytes(text ?? string.Empty);
                                // An HTTP/1.0 reply with Content-Length and "Connection: close",
                                // so the client reads exactly the body and the connection ends
                                // with the using block.
                                byte[] head = Encoding.ASCII.GetBytes((found ? "HTTP/1.0 200 OK" : "HTTP/1.0 404 Not Found") + "\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n");
                                stream.Write(head, 0, head.Length);
                                stream.Write(body, 0, body.Length);
                            }
                        }
                    }
                    catch (SocketException) { }
                    catch (ObjectDisposedException) { }
                    catch (InvalidOperationException) { }
                }) { IsBackground = true };
                m_Thread.Start();
            }

            public void Dispose()
            {
                m_Listener.Stop();
                // Waits at most five seconds for the thread to leave its accept loop.
                m_Thread.Join(5000);
            }
        }

        [Fact]
        public void UpdateCheckReportsANewerVersionOnTheUpdateServerAndNotAnEqualOne()
        {
            // The console's settings object is reached by type name through reflection. Its update
            // URLs are pointed at the local server and cleared again in the finally block.
            ApplicationSettingsBase settings = (ApplicationSettingsBase)typeof(MainForm).Assembly.GetType("CloudAdminConsole.Properties.Settings").GetProperty("Default").GetValue(null);
            using (UpdateServer server = new UpdateServer())
            using (MainFormHarness h = new MainFormHarness())
            {
                settings["UpdateCheckUrl"] = server.Url + "newsid.txt";
                settings["UpdateLatestVersionUrl"] = server.Url + "version.txt";
                settings["UpdateLatestVersionPublishDate"] = server.Url + "publishdate.txt";
                try
                {
                    string running = typeof(MainForm).Assembly.GetName().Version.ToString();
                    server.Files["newsid.txt"] = "7";
                    server.Files["publishdate.txt"] = "05.03.2018";
                    // The server reports the running version itself, so the manual check must show
                    // the no-update message.
                    server.Files["version.txt"] = running;
                    h.Answer(ConsoleText("NoUpdateAvailableTitle"), "OK");
                    h.Run(() => Click(h.Form, "buttonItemCheckForUpdates_Click"));
                    Assert.True(h.Answered);

                    // the automatic check (its worker asks IsUpdateAvailable with the last news id seen)
                    MethodInfo check = typeof(MainForm).GetMethod("IsUpdateAvailable", Members);
                    // MethodInfo.Invoke writes ref and out results back into this array. That is
                    // how the news id and the latest version are read from args[1] and args[2].
                    object[] args = { 0, 0, null, null };
                    Assert.False((bool)check.Invoke(h.Form, args));
                    // Changing the served text to a higher version turns the answer to true, with
                    // the news id 7 and version 99.0 parsed from the served files.
                    server.Files["version.txt"] = "99.0";
                    Assert.True((bool)check.Invoke(h.Form, args));
                    Assert.Equal(7, args[1]);
                    Assert.Equal(new Version(99, 0), args[2]);
                }
                finally
                {
                    // The three URL settings are cleared in one chained assignment.
                    settings["UpdateCheckUrl"] = settings["UpdateLatestVersionUrl"] = settings["UpdateLatestVersionPublishDate"] = string.Empty;
                }
            }
        }

        /// <summary>For MainFormHarness.StartProgram: the dialog showing the text (title or control) gets the button pressed.</summary>
        static Func<Form, Action> PressIn(string text, string button)
        {
            // FirstOrDefault makes a form without the visible button yield null, so the responder
            // declines the form instead of throwing.
            return form =>
            {
                Button target = MainFormHarness.Controls(form).OfType<Button>().FirstOrDefault(cp => cp.Text == button && cp.Visible);
                return target != null && (form.Text == text || MainFormHarness.Controls(form).Any(cp => cp.Text == text)) ? (Action)target.PerformClick : null;
            };
        }

        [Fact]
        public void EnvironmentPasswordIsAskedAtTheNextLoginWhichRefusesAWrongOne()
        {
            using (MainFormHarness h = new MainFormHarness(() => Add("srv1", Root(NodeTypeIds.FolderConnections), NodeTypeIds.Connection)))
            {
                Assert.True(h.Run(() => Field<DevComponents.DotNetBar.ButtonItem>(h.Form, "buttonItemProtectionMode").Visible));   // File > Protection Mode
                // Confirming the protection change opens the password dialog, which gets the same
                // password in both boxes.
                h.Answer(ConsoleText("ChangeProtectionMethod_Question"), "Yes");
                h.Answer<CloudAdminCommon.Dialogs.DialogChangePwd>(d => { Fill(d, "secret", "secret"); Press(d, "OK"); });
                h.Run(() => Click(h.Form, "buttonItemProtModeEnvironmentPwd_Click"));
                Assert.True(h.Answered);
                // The harness environment, named "data", must now carry a custom password
                // protection.
                Assert.Equal(EnvironmentProtectionTypes.CustomPwd, EnvironmentAccessor.ReadAllEnvironments().Single(cp => cp.EnvironmentName == "data").EnvironmentProtection);
                Assert.False(Field<bool>(h.Form, "CurrentEnvironmentLoaded"));   // closed for the restart
                h.Close();

                // the next start of that environment
                bool refused = false;
                Assert.Equal(0, MainFormHarness.StartProgram(new[] { "/profilefile:" + ProfileAccessor.ProfileFilePath, "/instance:data" },
                    form => form is LoginDialog ? () =>
                    {
                        TextBox password = Field<TextBox>(form, "textBoxPassword");
                        password.Text = "wrong";
                        form.AcceptButton.PerformClick();
                        password.Text = "secret";
                        form.AcceptButton.PerformClick();
                    } : (Action)null,
                    form => { Action press = PressIn(CloudAdminUI.Properties.Resources.Login_Failed_Header, "OK")(form); return press == null ? null : () => { refused = true; press(); }; },
                    PressIn(ConsoleText("ErrorValidatingLicense"), "OK"),
                    PressIn(ConsoleText("LicenseNotValidTitle"), "OK"),
                    PressIn("Open", "Cancel")));
                Assert.True(refused);
                // After the password login the environment's data is intact: the connections root
                // holds only srv1.
                Assert.Equal("srv1", DataAccessor.BaseItemGetChilds(Root(NodeTypeIds.FolderConnections)).Single().Text);
            }
        }

        [Fact]
        public void LoginMethodUsernamePasswordStoresTheUser()
        {
            using (MainFormHarness h = new MainFormHarness())
            {
                h.Answer(ConsoleText("LoginMethod_ChangeMode"), "Yes");
                // The dialog's user and password boxes are reached directly, then OK is posted.
                h.Answer<DialogChangeLoginUser>(d => { d.textBoxUser.Text = "anna"; d.textBoxPassword.Text = "pw1"; Press(d, "OK"); });
                h.Run(() => Click(h.Form, "buttonItemLoginTypeUsernamePwd_Click"));
                Assert.True(h.Answered);
                Assert.Equal("anna", ProfileAccessor.Profile.LastLoginUsername);
                // Login must refuse the wrong password with Cancel and accept the stored one with
                // OK, which sets the current identity's name.
                Assert.Equal(DialogResult.Cancel, UserLogin.Login(null, EnvironmentProtectionTypes.StandardPwd, "anna", "wrong", false, (int)vCCAuthType.LoginOwn, null, null, null, false));
                Assert.Equal(DialogResult.OK, UserLogin.Login(null, EnvironmentProtectionTypes.StandardPwd, "anna", "pw1", false, (int)vCCAuthType.LoginOwn, null, null, null, false));
                Assert.Equal("anna", CloudAdminAPI.User.vCCUser.GetUserIdentity().FullName);
            }
        }

        static IEnumerable<DevComponents.AdvTree.Node> AllNodes(DevComponents.AdvTree.NodeCollection nodes)
        {
            // Lazy pre-order walk over every node at every depth, a parent before its children.
            foreach (DevComponents.AdvTree.Node node in nodes)
            {
                yield return node;
                foreach (DevComponents.AdvTree.Node child in AllNodes(node.Nodes))
                    yield return child;
            }
        }

        /// <summary>In the item's properties dialog: the security page gives the group the right, then OK.</summary>
        static void Grant(Form dialog, string group, string ident)
        {
            DevComponents.AdvTree.AdvTree pages = Field<DevComponents.AdvTree.AdvTree>(dialog, "advTree1");
            // Selects the properties page whose Tag is a role properties object with the base
            // security id.
            pages.SelectedNode = AllNodes(pages.Nodes).First(cp => cp.Tag is CloudAdminAPI.Interfaces.INodeRoleProperties && ((CloudAdminAPI.Interfaces.INodeRoleProperties)cp.Tag).RolePropertiesId == NodeRolePropertyIds.BaseSecurity);
            Click(dialog, "buttonXDefault_Click");   // its own rights, not its parent's
            DataGridView grid = MainFormHarness.Controls(Field<Control>(dialog, "panelDetailControl")).OfType<DataGridView>().Single();
            // Column 0 holds the group name, so an ident at index i in ItemIdents sits in column i
            // + 1; index 0 maps to column 1.
            grid.Rows.Cast<DataGridViewRow>().Single(cp => (string)cp.Cells[0].Value == group).Cells[1 + Array.IndexOf(CloudAdminCommon.Roles.BaseSecurity.ItemIdents, ident)].Value = true;
            Click(dialog, "buttonXOK_Click");
        }

        [Fact]
        public void SecurityGroupGetsItemRightsAndItsMembersSeeNoMoreThanThat()
        {
            const string server = "Server=127.0.0.1;Port=3306;User ID=cloudadmin;Password=cloudadmin";
            // Its own database name, created before the try block and dropped in its finally
            // block, so a failure does not leave the database behind.
            string database = "cloudadmin_d" + Guid.NewGuid().ToString("N").Substring(0, 12);
            Action<string> sql = text =>
            {
                using (MySqlConnector.MySqlConnection connection = new MySqlConnector.MySqlConnection(server))
                {
                    connection.Open();
                    new MySqlConnector.MySqlCommand(text, connection).ExecuteNonQuery();
                }
            };
            // the login to the database environment (its user's groups are read there)
            Action login = () =>
            {
                EnvironmentAccessor.StartCustomEnvironment(server + ";Database=" + database, "Central", EnvironmentTypes.Database);
                Assert.True(DataAccessor.Initialize(string.Empty));
            };
            sql("CREATE DATABASE " + database);
            try
            {
                // The setup logs in twice, so that the second login reads the new administrators
                // group with the current user in it.
                using (MainFormHarness h = new MainFormHarness(() =>
                {
                    login();
                    Add("Ops", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                    Add("Secret", Root(NodeTypeIds.FolderConnections), NodeTypeIds.FolderConnections);
                    // the environment's administrators, the user among them
                    DataAccessor.SecurityGroupSet(new SecurityGroup { GroupId = SecurityGroup.AdminGroupId, Groupname = "Administrators", BuiltInGroup = true });
                    DataAccessor.SecurityGroupUsersAdd(new SecurityGroupUsers { GroupId = SecurityGroup.AdminGroupId, Username = Environment.UserName, UserType = SecurityGroupUserTypes.InternalUser });
                    login();
                }))
                {
                    // a new group with the user in it, who leaves the administrators
                    h.Answer<SecurityGroupsAdministration>(d => Later(d, () =>
                    {
                        DevComponents.AdvTree.AdvTree tree = Field<DevComponents.AdvTree.AdvTree>(d, "advTree1");
                        Click(d, "buttonItemAddSecurityGroup_Click");
                        TextBox name = tree.Controls.OfType<TextBox>().Single(cp => cp.Visible);
                        name.Text = "Operators";
                        // OnKeyDown is protected, so Enter is sent through reflection to commit
                        // the group name typed into the tree's edit box.
                        name.GetType().GetMethod("OnKeyDown", Members).Invoke(name, new object[] { new KeyEventArgs(Keys.Enter) });
                        tree.SelectedNode = FindNode(tree.Nodes, "Operators");
                        Click(d, "buttonItemUsername_Click");
                        tree.SelectedNode = FindNode(FindNode(tree.Nodes, "Administrators").Nodes, Environment.UserName);
                        Click(d, "buttonXRemove_Click");
                        d.Close();
                    }));
                    h.Answer<CloudAdminCommon.Dialogs.BrowseAD.DialogLocalAccountInfo>(d => { Fill(d, Environment.UserName); Press(d, "OK"); });
                    h.Answer(CloudAdminUI.Properties.Resources.DialogSecurityGroups_DeleteGroupUser, "Yes");
                    h.Run(() => Click(h.Form, "buttonItemSecurity_Click"));
                    // Operators may read the connections (Ops takes its parent's rights), only the administrators Secret
                    foreach (string[] grant in new[] { new[] { "Connections", "Operators" }, new[] { "Secret", "Administrators" } })
                    {
                        h.Click(h.Form.NavigationTree, () => FindNode(h.Form.NavigationTree.Nodes, grant[0]));
                        h.Answer<CustomPropertiesDialog>(d => Later(d, () => Grant(d, grant[1], "_Read_")));
                        h.Run(() => Click(h.Form, "commandProperties_Executed"));
                    }
                    string[] users = null;
                    h.Answer<UsersAdministrationDialog>(d => { users = d.Usernames.ToArray(); Press(d, CloudAdminResources.Resources.ButtonClose); });
                    h.Run(() => Click(h.Form, "buttonItemUsers_Click"));
                    Assert.True(h.Answered);
                    Assert.Contains(Environment.UserName, users);
                }

                // the user's next login
                using (MainFormHarness h = new MainFormHarness(login))
                {
                    // After the new login the protection mode entry is hidden, while the security
                    // entry stays visible.
                    Assert.Equal(new[] { false, true }, h.Run(() => new[] { "buttonItemProtectionMode", "buttonItemSecurity" }.Select(cp => Field<DevComponents.DotNetBar.ButtonItem>(h.Form, cp).Visible).ToArray()));
                    string groups = null;
                    // This dialog is found by a control showing the header text rather than by
                    // type, and all its control texts are joined for the checks below.
                    h.Answer(d => MainFormHarness.Controls(d).Any(cp => cp.Text == ConsoleText("AssignedSecurityGroupsHeader")),
                        d => { groups = string.Join("|", MainFormHarness.Controls(d).Select(cp => cp.Text)); Press(d, "OK"); });
                    h.Run(() => Click(h.Form, "buttonItemAssignedSecurityGroups_Click"));
                    Assert.Contains("Operators", groups);
                    Assert.DoesNotContain("Administrators", groups);

                    // the toolbar's connections menu leaves out what the user may not read
                    string[] menu = h.Run(() =>
                    {
                        DevComponents.DotNetBar.ButtonItem button = Field<DevComponents.DotNetBar.ButtonItem>(h.Form, "buttonItemToolbarNavigation");
                        // The overload is chosen by its parameter types, and the menu is built
                        // from the connections root.
                        typeof(MainForm).GetMethod("BuildConnectionsMenu", Members, null, new[] { typeof(DevComponents.DotNetBar.ButtonItem), typeof(CloudAdminAPI.Interfaces.IBaseItem) }, null)
                            .Invoke(h.Form, new object[] { button, DataAccessor.GetRootItem(NodeTypeIds.FolderConnections) });
                        return button.SubItems.Select(cp => cp.Text).ToArray();
                    });
                    Assert.Equal(new[] { "Ops" }, menu);
                    // and what it may read it may not change
                    h.Click(h.Form.NavigationTree, () => FindNode(h.Form.NavigationTree.Nodes, "Ops"));
                    // The rename command is disabled for a folder the user may only read.
                    Assert.False(h.Run(() => Field<DevComponents.DotNetBar.Command>(h.Form, "commandRename").Enabled));
                }
            }
            finally
            {
                sql("DROP DATABASE " + database);
            }
        }

        [Fact]
        public void EnvironmentManagerAddsRenamesRemovesAndSwitchesFileEnvironments()
        {
            using (MainFormHarness h = new MainFormHarness())
            {
                string fresh = Path.Combine(h.Dir, "fresh.xml");
                // Desktop shortcuts are written to the folder this variable names, here the
                // harness folder, where the .desktop file is looked for. The variable is cleared
                // in the finally block.
                Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", h.Dir);
                try
                {
                    h.Answer(CloudAdminUI.Properties.Resources.Information, "OK");   // no environment listed yet
                    h.Answer<EnvironmentManager>(m => Later(m, () =>
                    {
                        ListView list = Field<ListView>(m, "listViewExEnvironments");
                        // The first click opens the wizard for a new file, the second for an
                        // existing file. They are answered in that order by the first two
                        // FileEnvironmentWizard answers below, then the edit by the third.
                        Click(m, "fileToolStripMenuItem_Click");   // a new file
                        Click(m, "fileToolStripMenuItem_Click");   // an existing file
                        Select(list, "Fresh");
                        Click(m, "editToolStripMenuItem_Click");
                        Select(list, "Work");
                        Click(m, "shortcutToolStripMenuItem_Click");
                        Select(list, "Old");
                        Click(m, "removeToolStripMenuItem_Click");
                        Select(list, "Work");
                        Click(m, "connectToolStripMenuItem_Click");
                    }));
                    // "Fresh" gets a new file path and "Old" the harness data file. In both, the
                    // last check box is cleared before OK.
                    h.Answer<FileEnvironmentWizard>(w => { Fill(w, "Fresh", fresh); MainFormHarness.Controls(w).OfType<CheckBox>().Last().Checked = false; Press(w, "OK"); });
                    h.Answer<FileEnvironmentWizard>(w => { Fill(w, "Old", h.DataFile); MainFormHarness.Controls(w).OfType<CheckBox>().Last().Checked = false; Press(w, "OK"); });
                    // The edit changes only the name, so "Fresh" becomes "Work" and keeps the
                    // fresh file as its connection string, as checked below.
                    h.Answer<FileEnvironmentWizard>(w => { Fill(w, "Work"); Press(w, "OK"); });
                    h.Answer(CloudAdminResources.Resources.Warning, "Yes");   // remove "Old"?
                    h.Run(() => Click(h.Form, "commandEnvironments_Executed"));

                    Assert.True(h.Answered);
                    Assert.True(File.Exists(fresh));
                    // Only "Work" remains, and it is now the profile's current environment.
                    Assert.Equal(new[] { "Work" }, EnvironmentAccessor.ReadAllEnvironments().Select(cp => cp.EnvironmentName).ToArray());
                    Assert.Equal("Work", ProfileAccessor.Profile.CurrentEnvironment);
                    // the environment is closed for the restart (Application.Restart is refused in a test's
                    // app domain), which logs on to the chosen environment's file
                    Assert.False(Field<bool>(h.Form, "CurrentEnvironmentLoaded"));
                    Assert.Equal(fresh, EnvironmentAccessor.CurrentEnvironment.ConnectionString);
                    string shortcut = Directory.GetFiles(h.Dir, "*.desktop").Single();
                    Assert.Contains("\"/instance:Work\"", File.ReadAllText(shortcut));
                }
                finally
                {
                    Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", null);
                }
            }
        }

        [Fact]
        public void EnvironmentManagerKeepsADatabaseEnvironmentEditedToAnotherOnesName()
        {
            using (MainFormHarness h = new MainFormHarness(() =>
            {
                foreach (string name in new[] { "Central", "Branch" })
                    EnvironmentAccessor.AddEnvironment(new EnvironmentData { EnvironmentName = name, EnvironmentType = EnvironmentTypes.Database, ConnectionString = "Server=127.0.0.1;Database=cloudadmin_" + name.ToLowerInvariant() });
            }))
            {
                h.Answer<EnvironmentManager>(m => Later(m, () =>
                {
                    Select(Field<ListView>(m, "listViewExEnvironments"), "Central");
                    Click(m, "editToolStripMenuItem_Click");
                    m.Close();
                }));
                // Only the name box is filled, so "Central" is edited to the name "Branch" already
                // in use.
                h.Answer<DatabaseWizard>(w => { Fill(w, "Branch"); Press(w, "OK"); });
                h.Run(() => Click(h.Form, "commandEnvironments_Executed"));

                Assert.True(h.Answered);
                // Both names must still be listed after the edit.
                Assert.Equal(new[] { "Branch", "Central" }, EnvironmentAccessor.ReadAllEnvironments().Select(cp => cp.EnvironmentName).OrderBy(cp => cp).ToArray());
            }
        }
    }
}
