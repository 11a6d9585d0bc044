using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.User;
using CloudAdminConsole;
using Xunit;

namespace CloudAdmin.Tests
{
    /// <summary>
    /// The main window behind the licence check, for tests (collection "DataAccessor", one at a time):
    /// a temp profile and file environment, the start steps Program.Main takes up to the login, the login
    /// with the account the program runs as (the licence check is not passed: tests begin behind it), then
    /// <c>new MainForm()</c> shown on the UI thread all harnesses share (one thread for the process: Mono's
    /// X11 driver and its WindowsFormsSynchronizationContext keep to the first UI thread), with its message loop.
    /// </summary>
    internal sealed class MainFormHarness : IDisposable
    {
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "MainFormTests-" + Guid.NewGuid());
        public string DataFile { get; private set; }
        readonly List<Func<Form, bool>> m_Answers = new List<Func<Form, bool>>();
        readonly List<Exception> m_Errors = new List<Exception>();
        readonly string m_OldOfflineFile = DataAccessor.OfflineFile, m_OldEnvironmentFile = DataAccessor.EnvironmentFile, m_OldProfileFile = ProfileAccessor.ProfileFilePath;
        readonly int m_MessageCount = MessageHandler.GetMessages().Count;
        System.Windows.Forms.Timer m_AnswerTimer;
        readonly ManualResetEventSlim m_Closed = new ManualResetEventSlim();

        static readonly object s_Lock = new object();
        static ReportingContext s_Context;
        /// <summary>The harness whose window is open; errors on the UI thread go to it.</summary>
        static MainFormHarness s_Current;

        public MainForm Form { get; private set; }

        /// <summary>Profile and data file in a new temp folder; <paramref name="fill"/> fills the data
        /// before the window opens (DataAccessor open on it).</summary>
        public MainFormHarness(Action fill = null) : this(null, fill) { }

        /// <summary>Opens an existing data file (null: a new one in the temp folder), or the database of that
        /// connection string for <paramref name="type"/> Database, and the profile of <paramref name="profileOf"/>
        /// when given (a next start).</summary>
        public MainFormHarness(string dataFile, Action fill, MainFormHarness profileOf = null, EnvironmentTypes type = EnvironmentTypes.File)
        {
            try
            {
                Start(dataFile, fill, profileOf, type);
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        void Start(string dataFile, Action fill, MainFormHarness profileOf, EnvironmentTypes type)
        {
            Directory.CreateDirectory(Dir);
            DataFile = dataFile ?? Path.Combine(Dir, "data.xml");
            ProfileAccessor.ProfileFilePath = profileOf == null ? Path.Combine(Dir, "Profile.xml") : Path.Combine(profileOf.Dir, "Profile.xml");
            DataAccessor.OfflineFile = Path.Combine(Dir, "offline.xml");
            DataAccessor.Offline = false;

            // Program.Main up to the login, for /settingsfile:
            ImagesAccessor.Initialize();
            PlugInAccessor.Initialize();
            if (type == EnvironmentTypes.File)
                EnvironmentAccessor.StartCustomEnvironment(DataFile, EnvironmentTypes.File, string.Empty);
            else
                EnvironmentAccessor.StartCustomEnvironment(DataFile, "Database", type);
            MessagesAccessor.Messages = new MessageHandler();
            Assert.True(DataAccessor.Initialize(string.Empty));
            // the login dialog's choice for the account the program runs as
            Assert.Equal(DialogResult.OK, UserLogin.Login(null, EnvironmentAccessor.CurrentEnvironment.EnvironmentProtection, string.Empty, string.Empty, true,
                (int)vCCAuthType.Windows, string.Empty, null, UserLogin.GetDomainList(), false));
            Exception ex = null;
            int fileVersion = 0, currentVersion = 0;
            Assert.Equal(CloudAdminDataAccess.VersionCheck.Valid, DataAccessor.CheckDataSourceAndVersion(ref ex, ref fileVersion, ref currentVersion));
            fill?.Invoke();

            StartUiThread();
            s_Current = this;
            // Controls would put a plain WindowsFormsSynchronizationContext in place of the reporting one.
            WindowsFormsSynchronizationContext.AutoInstall = false;
            s_Context.Send(state =>
            {
                Form = new MainForm();
                Form.FormClosed += (s, e) => m_Closed.Set();
                Form.Disposed += (s, e) => m_Closed.Set();
                m_AnswerTimer = new System.Windows.Forms.Timer { Interval = 50 };
                m_AnswerTimer.Tick += (s, e) => AnswerOpenDialogs();
                m_AnswerTimer.Start();
                Form.Show();
            }, null);
            // The environment loads on a worker; the window is ready when its navigation tree is built
            // and the workers (the tree's tooltips last) are done.
            List<System.ComponentModel.BackgroundWorker> workers = typeof(MainForm).GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Where(cp => cp.FieldType == typeof(System.ComponentModel.BackgroundWorker)).Select(cp => (System.ComponentModel.BackgroundWorker)cp.GetValue(Form)).ToList();
            bool built = WaitUntil(() => Form.NavigationTree.Nodes.Count > 0 && !workers.Any(cp => cp.IsBusy));
            ThrowErrors();
            Assert.True(built, "navigation tree not built: " + string.Join("; ", Messages.Select(cp => cp.ToString())));
        }

        static void StartUiThread()
        {
            lock (s_Lock)
            {
                if (s_Context != null)
                    return;
                ManualResetEventSlim ready = new ManualResetEventSlim();
                Thread thread = new Thread(() =>
                {
                    // Mono's WindowsFormsSynchronizationContext posts to the thread that first made one (this one, unless a
                    // test made a control before).
                    new WindowsFormsSynchronizationContext().Dispose();
                    s_Context = new ReportingContext();
                    // the context of every call run here (Mono's Invoke puts back the one of the thread)
                    SynchronizationContext.SetSynchronizationContext(s_Context);
                    Application.ThreadException += (s, e) => s_Current?.AddError(e.Exception);
                    ready.Set();
                    Application.Run();
                }) { IsBackground = true, Name = "MainForm UI" };
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
                ready.Wait();
                // ended before the test run unloads, which could not stop it inside the X11 wait
                EventHandler stop = (s, e) =>
                {
                    s_Context.Post(state => Application.ExitThread(), null);
                    thread.Join(5000);
                };
                AppDomain.CurrentDomain.DomainUnload += stop;
                AppDomain.CurrentDomain.ProcessExit += stop;
            }
        }

        void AddError(Exception error)
        {
            lock (m_Errors)
                m_Errors.Add(error);
        }

        /// <summary>Runs posted callbacks (a BackgroundWorker's ProgressChanged and RunWorkerCompleted) on this
        /// UI thread, and hands their errors, which the message loop drops, to the harness. (Mono's
        /// WindowsFormsSynchronizationContext posts to the first thread that made one.)</summary>
        sealed class ReportingContext : SynchronizationContext
        {
            readonly Control m_Invoker = new Control();

            public ReportingContext()
            {
                m_Invoker.CreateControl();
            }

            public override void Post(SendOrPostCallback d, object state)
            {
                m_Invoker.BeginInvoke((Action)(() =>
                {
                    try { d(state); }
                    catch (Exception ex) { s_Current?.AddError(ex); }
                }));
            }

            public override void Send(SendOrPostCallback d, object state)
            {
                m_Invoker.Invoke(d, state);
            }

            /// <summary>Runs the call on the UI thread; false when it is still busy after the timeout.</summary>
            internal bool Call(Delegate call, int timeoutMs, out object result)
            {
                IAsyncResult async = m_Invoker.BeginInvoke(call);
                result = null;
                if (!async.AsyncWaitHandle.WaitOne(timeoutMs))
                    return false;
                result = m_Invoker.EndInvoke(async);
                return true;
            }

            public override SynchronizationContext CreateCopy()
            {
                return this;
            }
        }

        void AnswerOpenDialogs()
        {
            Func<Form, bool>[] answers;
            lock (m_Answers)
                answers = m_Answers.ToArray();
            if (answers.Length == 0)
                return;
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(cp => cp != Form && cp.Visible && !cp.InvokeRequired).ToList())
            {
                foreach (Func<Form, bool> answer in answers)
                {
                    bool done;
                    try { done = answer(form); }
                    catch (Exception ex) { AddError(ex); done = true; }
                    if (done)
                    {
                        lock (m_Answers)
                            m_Answers.Remove(answer);
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Starts the program in this process (helper M1): Program.Main with the arguments on an STA
        /// thread of its own. Each dialog it opens goes to the next of <paramref name="answers"/>, which
        /// gives what to do with it (null for a dialog not meant for it); that runs posted to the dialog,
        /// so the dialogs it opens in turn are answered too. Main's exit code; fails when Main does not
        /// end within 30 s or an answer is left.
        /// </summary>
        public static int StartProgram(string[] args, params Func<Form, Action>[] answers)
        {
            List<Func<Form, Action>> pending = new List<Func<Form, Action>>(answers);
            HashSet<Form> answered = new HashSet<Form>();
            HashSet<string> seen = new HashSet<string>();
            int exitCode = 0;
            Exception error = null;
            Thread thread = new Thread(() =>
            {
                using (System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 })
                {
                    timer.Tick += (s, e) =>
                    {
                        foreach (Form form in Application.OpenForms.Cast<Form>().Where(cp => cp.Visible && !answered.Contains(cp)).ToList())
                        {
                            lock (pending)
                            {
                                seen.Add(form.GetType().Name + " '" + form.Text + "'");
                                if (pending.Count == 0)
                                    return;
                                Action act;
                                try { act = pending[0](form); }
                                catch (Exception ex) { error = error ?? ex; return; }
                                if (act == null)
                                    continue;
                                pending.RemoveAt(0);
                                answered.Add(form);
                                form.BeginInvoke((Action)(() =>
                                {
                                    try { act(); }
                                    catch (Exception ex) { error = error ?? ex; }
                                }));
                                return;
                            }
                        }
                    };
                    timer.Start();
                    try
                    {
                        exitCode = (int)typeof(MainForm).Assembly.EntryPoint.Invoke(null, new object[] { args });
                    }
                    catch (System.Reflection.TargetInvocationException ex)
                    {
                        error = error ?? ex.InnerException;
                    }
                    // Main's handler of UI thread errors would show them in the later tests (Mono's event is static)
                    Application.ThreadException -= (ThreadExceptionEventHandler)Delegate.CreateDelegate(typeof(ThreadExceptionEventHandler),
                        typeof(MainForm).Assembly.GetType("CloudAdminConsole.Program").GetMethod("Application_ThreadException", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static));
                }
            }) { IsBackground = true, Name = "Program.Main" };
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            bool ended = thread.Join(30000);
            lock (pending)
            {
                Assert.True(ended, "Program.Main did not end; dialogs: " + string.Join(", ", seen) + "; " + error);
                if (error != null)
                    throw new InvalidOperationException("Program.Main failed", error);
                Assert.True(pending.Count == 0, pending.Count + " answers left; dialogs: " + string.Join(", ", seen));
            }
            return exitCode;
        }

        /// <summary>Runs the action on the UI thread and waits for it (dialogs it opens are answered by
        /// the answers queued before).</summary>
        public void Run(Action action)
        {
            Run<object>(() => { action(); return null; });
        }

        public T Run<T>(Func<T> func)
        {
            object result;
            if (!s_Context.Call(func, 30000, out result))
                throw new TimeoutException("UI thread still busy; open dialogs: " + Dialogs());
            ThrowErrors();
            return (T)result;
        }

        /// <summary>True when the condition (checked on the UI thread) holds before the timeout.</summary>
        public bool WaitUntil(Func<bool> condition, int timeoutMs = 10000)
        {
            DateTime end = DateTime.Now.AddMilliseconds(timeoutMs);
            do
            {
                if (Run(condition))
                    return true;
                Thread.Sleep(50);
            }
            while (DateTime.Now < end);
            return false;
        }

        /// <summary>Queues an answer for the next dialog of type TForm: <paramref name="answer"/> runs on it
        /// (fill fields, click a button) when it shows.</summary>
        public void Answer<TForm>(Action<TForm> answer) where TForm : Form
        {
            Answer(form => form is TForm, form => answer((TForm)form));
        }

        /// <summary>Queues a click on the button of that text in the next dialog showing <paramref name="text"/>
        /// as its title or in one of its controls, e.g. a TaskDialog's header (null: any dialog with such a button).</summary>
        public void Answer(string text, string button)
        {
            Answer(form => (text == null || form.Text == text || Controls(form).Any(cp => cp.Text == text)) && Buttons(form).Any(cp => cp.Text == button),
                form => Buttons(form).First(cp => cp.Text == button).PerformClick());
        }

        /// <summary>Queues a DialogResult for the next dialog of type TForm.</summary>
        public void Answer<TForm>(DialogResult result) where TForm : Form
        {
            Answer<TForm>(form => form.DialogResult = result);
        }

        public void Answer(Func<Form, bool> match, Action<Form> answer)
        {
            lock (m_Answers)
                m_Answers.Add(form =>
                {
                    if (!match(form))
                        return false;
                    answer(form);
                    return true;
                });
        }

        /// <summary>The messages (MessageHandler) given since the harness started.</summary>
        public List<MessageItem> Messages
        {
            get { return MessageHandler.GetMessages().Skip(m_MessageCount).ToList(); }
        }

        /// <summary>Presses the keys on the control (null: the window) as Windows Forms hands a key press on:
        /// the command keys of the control and its parents first (menu shortcuts), then its KeyDown.</summary>
        public void Press(Keys keys, Control target = null)
        {
            Run(() =>
            {
                target = target ?? Form;
                Message msg = Message.Create(target.Handle, 0x100, (IntPtr)(keys & Keys.KeyCode), IntPtr.Zero);
                object[] args = { msg, keys };
                if (!(bool)Call(target, "ProcessCmdKey", args))
                    Call(target, "OnKeyDown", new KeyEventArgs(keys));
            });
        }

        /// <summary>Clicks the tree's node (left button) as the user does: the tree takes the focus and selects it.</summary>
        public void Click(DevComponents.AdvTree.AdvTree tree, Func<DevComponents.AdvTree.Node> findNode)
        {
            Run(() =>
            {
                DevComponents.AdvTree.Node node = findNode();
                node.EnsureVisible();
                int y = Enumerable.Range(0, tree.ClientSize.Height).First(cp => tree.GetNodeAt(new System.Drawing.Point(0, cp)) == node);
                MouseEventArgs click = new MouseEventArgs(MouseButtons.Left, 1, tree.ClientSize.Width - 20, y + 2, 0);
                Call(tree, "OnMouseDown", click);
                Call(tree, "OnMouseUp", click);
                Call(tree, "OnClick", click);
            });
        }

        /// <summary>Drags the source node onto the target node of the tree (Ctrl held: copy) as the mouse does:
        /// the tree's drag start check, then its drag-over feedback and the drop. False when the drag is refused.</summary>
        public bool Drag(DevComponents.AdvTree.AdvTree tree, Func<DevComponents.AdvTree.Node> source, Func<DevComponents.AdvTree.Node> target, bool copy = false)
        {
            Click(tree, source);
            return Run(() =>
            {
                System.Reflection.BindingFlags flags = System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic;
                DevComponents.AdvTree.Node node = source();
                var start = (DevComponents.AdvTree.AdvTreeNodeCancelEventArgs)Activator.CreateInstance(typeof(DevComponents.AdvTree.AdvTreeNodeCancelEventArgs),
                    flags, null, new object[] { DevComponents.AdvTree.eTreeAction.Mouse, node }, null);
                ((Delegate)typeof(DevComponents.AdvTree.AdvTree).GetField("BeforeNodeDragStart", flags).GetValue(tree))?.DynamicInvoke(tree, start);
                if (start.Cancel)
                    return false;
                DevComponents.AdvTree.Node over = target();
                over.EnsureVisible();
                int y = Enumerable.Range(0, tree.ClientSize.Height).First(cp => tree.GetNodeAt(new System.Drawing.Point(0, cp)) == over);
                System.Drawing.Point point = tree.PointToScreen(new System.Drawing.Point(tree.ClientSize.Width - 20, y + 2));
                DragDropEffects allowed = DragDropEffects.Move | DragDropEffects.Copy | DragDropEffects.Link;
                DragEventArgs drag = new DragEventArgs(new DataObject(node), copy ? 8 : 0, point.X, point.Y, allowed, DragDropEffects.None);
                Call(tree, "OnDragOver", drag);
                if (drag.Effect == DragDropEffects.None)
                    return false;
                Call(tree, "OnDragDrop", new DragEventArgs(drag.Data, drag.KeyState, point.X, point.Y, allowed, drag.Effect));
                return true;
            });
        }

        static object Call(Control target, string method, params object[] args)
        {
            return typeof(Control).GetMethod(method, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                .Invoke(target, args);
        }

        /// <summary>True when every queued answer was used.</summary>
        public bool Answered
        {
            get { lock (m_Answers) return m_Answers.Count == 0; }
        }

        public static IEnumerable<Control> Controls(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                yield return control;
                foreach (Control child in Controls(control))
                    yield return child;
            }
        }

        static IEnumerable<Button> Buttons(Form form)
        {
            return Controls(form).OfType<Button>().Where(cp => cp.Visible && cp.Enabled);
        }

        void ThrowErrors()
        {
            Exception[] errors;
            lock (m_Errors)
            {
                errors = m_Errors.ToArray();
                m_Errors.Clear();
            }
            if (errors.Length > 0)
                throw new AggregateException("on the UI thread", errors);
        }

        /// <summary>The dialogs open beside the window, with their texts (a TaskDialog's header and text).</summary>
        string Dialogs()
        {
            return string.Join("; ", Application.OpenForms.Cast<Form>().Where(cp => cp != Form).Select(cp => cp.GetType().Name + " '" + cp.Text + "' "
                + string.Join(" / ", Controls(cp).OfType<Label>().Select(label => label.Text).Where(text => !string.IsNullOrEmpty(text)))));
        }

        /// <summary>Closes the window the way the user does (its FormClosing saves layout and profile); fails when
        /// it does not close, e.g. for a dialog no answer was queued for, which is then closed.</summary>
        public void Close()
        {
            Close(true);
        }

        void Close(bool check)
        {
            if (Form == null || s_Current != this)
                return;
            s_Context.Post(state => Form.Close(), null);
            string open = null;
            if (!m_Closed.Wait(5000))
            {
                // a dialog no answer was queued for, or the closing was refused: the window goes anyway
                open = Dialogs();
                s_Context.Post(state =>
                {
                    foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(cp => cp != Form && !cp.InvokeRequired).ToList())
                        dialog.Close();
                    Form.Dispose();
                }, null);
                m_Closed.Wait(5000);
            }
            s_Context.Send(state => m_AnswerTimer.Dispose(), null);
            s_Current = null;
            WindowsFormsSynchronizationContext.AutoInstall = true;
            if (check && open != null)
                throw new InvalidOperationException("the main window did not close; open dialogs: " + open);
            if (check)
                ThrowErrors();
        }

        /// <summary>Closes the window (a dialog left open is closed without failing) and restores the static state.</summary>
        public void Dispose()
        {
            try
            {
                Close(false);
            }
            finally
            {
                if (s_Current == this)
                    s_Current = null;
                WindowsFormsSynchronizationContext.AutoInstall = true;
                DesktopAccessor.DesktopInterface = null;
                // the window's tabs stay in the program-wide connection list (one window a process); the next window starts without them
                ((System.Collections.IList)typeof(ConnectionManager).GetField("m_Documents", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(ConnectionManagerAccessor.ConnectionManager)).Clear();
                MessagesAccessor.Messages = new MessageHandler();
                DataAccessor.Offline = false;
                DataAccessor.OfflineFile = m_OldOfflineFile;
                DataAccessor.EnvironmentFile = m_OldEnvironmentFile;
                ProfileAccessor.ProfileFilePath = m_OldProfileFile;
                try { Directory.Delete(Dir, true); } catch (IOException) { }
            }
        }
    }
}
