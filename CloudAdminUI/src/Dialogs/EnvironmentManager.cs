/*
 * A modal dialog lists the stored environments, grouped as file or database, and lets the user
 * add, edit, remove, connect to, copy, or make a desktop shortcut for the selected one. Each add,
 * edit or remove goes through EnvironmentAccessor and then rereads the whole store into the list
 * through ListEnvironmentsInListView. That method ends by re-running the selection handler, which
 * sets every command's enabled state from the selection, the profile's current environment, the
 * edit right and the configuration. Context-menu items and double-click forward to the same
 * command handlers. Connect, and connect-after-create, save the chosen name into the profile and
 * close with Retry, while Close and Escape return Cancel.
 */
using System;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using System.Collections.Generic;
using DevComponents.DotNetBar;
using CloudAdminCommon.Config;
using CloudAdminCommon.Access;
using CloudAdminCommon.Security;
using CloudAdminCommon.Helper;
using CloudAdminAPI.Access;
using CommonHelper.Helper;
using CloudAdminUI.Properties;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.Dialogs
{
	/// <summary>
	/// The form keeps no selection state of its own. Every command reads the selected item's Tag,
	/// which ListEnvironmentsInListView sets to the EnvironmentData that the item was built from.
	/// </summary>
	public class EnvironmentManager : DevComponents.DotNetBar.Office2007Form
	{
		/// <summary>
		/// This is the last list read from the store. It is replaced on every reload and handed to
		/// the file wizard, and it stays null until the constructor's first fill.
		/// </summary>
		private List<EnvironmentData> m_AllEnvironments = null;
		/// <summary>
		/// When true, the edit-rights lookup is skipped and secOk stays true, so add, edit and
		/// remove depend only on the selection and the active environment.
		/// </summary>
		private bool m_NoSecurity = false;
		/// <summary>
		/// When true, the selected item is never treated as the current environment, so Edit and
		/// Remove are enabled for it as well.
		/// </summary>
		private bool m_IgnoreActiveEnvironment = false;
		/// <summary>
		/// The setter only affects the next call to the selection handler. The constructor has
		/// already evaluated the buttons once, so set this before the selection changes.
		/// </summary>
		public bool IgnoreActiveEnvironment
		{
			set { m_IgnoreActiveEnvironment = value; }
		}

		public EnvironmentManager(bool noSecurity) : base()
		{
			// This flag must be stored before the list is filled, because filling runs the
			// selection handler, which reads it.
			m_NoSecurity = noSecurity;

			this.InitializeComponent();

			LocalizeControls();
			// The store is read here once. Later reads happen only after an add, edit or remove.
			ListEnvironmentsInListView(EnvironmentAccessor.ReadAllEnvironments());

			// When only one instance is allowed, the option is forced off and hidden. Connect then
			// always closes the dialog instead of starting a process.
			if (ConfigDataAccessor.OnlyOneInstance)
			{
				checkBoxRunNewInstance.Checked = false;
				checkBoxRunNewInstance.Visible = false;
			}

			// These two list events are wired here, while the command Executed events and the menu
			// clicks are wired in InitializeComponent.
			listViewExEnvironments.SelectedIndexChanged += new EventHandler(listViewExEnvironments_SelectedIndexChanged);
			listViewExEnvironments.DoubleClick += new EventHandler(listViewExEnvironments_DoubleClick);

			// With nothing selected yet, this sets the initial enabled state of every command. The
			// handler ignores its sender and arguments, so passing null is fine.
			listViewExEnvironments_SelectedIndexChanged(null, null);

			// register help
			this.HelpRequested += new HelpEventHandler(EnvironmentManager_HelpRequested);
			this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(EnvironmentManager_HelpButtonClicked);

			// This check runs after the list is filled, so the notice appears only when the store
			// returned no environments at all.
			if (listViewExEnvironments.Items.Count == 0)
			{
				MessageBox.Show(this, Resources.NoEnvironmentConfigured, Resources.Information, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		void EnvironmentManager_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Cancelling stops the form from entering its question-mark help mode, so the topic
			// opens straight away. The handler also accepts null because HelpRequested calls it
			// that way.
			if (e != null)
				e.Cancel = true;

			HelpFileCaller.OpenHelpTopic(HelpTopicIds.EnvironmentManager);
		}

		/// <summary>
		/// F1 arrives here and opens the same help topic through the button handler.
		/// </summary>
		void EnvironmentManager_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			EnvironmentManager_HelpButtonClicked(null, null);
		}

		private void listViewExEnvironments_DoubleClick(object sender, EventArgs e)
		{
			// Double-clicking connects only when Connect is allowed, so it follows the same
			// selection and configuration rules.
			if (this.commandConnect.Enabled)
			{
				this.commandConnect_Executed(null, null);
			}
		}

		/// <summary>
		/// The handler recomputes every command's enabled state from three inputs: whether an item
		/// is selected, whether that item is the current environment, and the edit right. For
		/// example, if the current environment is selected and the right is granted, Connect, copy
		/// and shortcut are enabled but Edit and Remove are not. If nothing is selected, only the
		/// add commands are enabled, and only when the right is granted.
		/// </summary>
		private void listViewExEnvironments_SelectedIndexChanged(object sender, EventArgs e)
		{
			bool activeEnv = false;
			// Only the first selected item is checked, which covers the whole selection because
			// MultiSelect is off. The name comparison uses ==, so it is exact and case-sensitive.
			if (!m_IgnoreActiveEnvironment)
			{
				// check if selected environment is the active one
				if (listViewExEnvironments.SelectedItems.Count > 0 && ((EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag).EnvironmentName == ProfileAccessor.Profile.CurrentEnvironment)
					activeEnv = true;
			}

			bool secOk = true;
			if (!m_NoSecurity)
			{
				try
				{
					// If the rights check throws, it counts as denied. An error then never grants
					// the edit, remove or add rights.
					secOk = DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.EnvironmentManagerEdit);
				}
				catch (Exception)
				{
					secOk = false;
				}
			}

			// Connect needs only a selection, not edit rights, but it stays off when switching
			// environments is disabled by configuration.
			this.commandConnect.Enabled = listViewExEnvironments.SelectedItems.Count > 0 && !ConfigDataAccessor.NoEnvironmentSwitch;
			this.connectToolStripMenuItem.Enabled = this.commandConnect.Enabled;
			// Edit and Remove need a selection, the edit right, and a selected item that is not
			// the current environment, so the environment in use can't be edited or removed from
			// this dialog.
			this.commandEdit.Enabled = (listViewExEnvironments.SelectedItems.Count > 0 && !activeEnv) && secOk;
			this.editToolStripMenuItem.Enabled = this.commandEdit.Enabled && !activeEnv;
			this.commandRemove.Enabled = (listViewExEnvironments.SelectedItems.Count > 0 && !activeEnv) && secOk;
			this.removeToolStripMenuItem.Enabled = this.commandRemove.Enabled;
			// Copy and shortcut need only a selection. They ignore both the rights check and the
			// active environment.
			this.copyClipboardToolStripMenuItem.Enabled = listViewExEnvironments.SelectedItems.Count > 0;
			this.shortcutToolStripMenuItem.Enabled = listViewExEnvironments.SelectedItems.Count > 0;
			// Adding ignores the selection and depends only on the edit right.
			this.commandAddDatabase.Enabled = secOk;
			this.commandAddFile.Enabled = secOk;
			this.buttonXAdd.Enabled = secOk;
		}

		/// <summary>
		/// The method replaces the designer's English texts with resource strings. It must run
		/// after InitializeComponent, which creates the controls and the two groups it addresses by
		/// index.
		/// </summary>
		private void LocalizeControls()
		{
			this.Text = Resources.EnvironmentManager_Title;
			this.columnHeaderName.Text = Resources.EnvironmentManager_ColumnName;
			this.columnHeaderProtection.Text = Resources.EnvironmentManager_ColumnProtection;

			this.buttonXAdd.Text = CloudAdminResources.Resources.ButtonAdd;
			this.buttonXEdit.Text = CloudAdminResources.Resources.ButtonEditWithDots;
			this.buttonXClose.Text = CloudAdminResources.Resources.ButtonClose;
			this.buttonXConnect.Text = Resources.ButtonConnect;
			this.buttonXRemove.Text = Resources.ButtonRemove;

			this.buttonItemDatabase.Text = Resources.EnvironmentManager_ButtonDatabase;
			this.buttonItemFile.Text = Resources.EnvironmentManager_ButtonFile;

			// Index 0 is the file group and index 1 is the database group, in the order they are
			// added in InitializeComponent. ListEnvironmentsInListView relies on the same indexes,
			// so keep the two in step.
			this.listViewExEnvironments.Groups[0].Header = Resources.EnvironmentManager_GroupFile;
			this.listViewExEnvironments.Groups[1].Header = Resources.EnvironmentManager_GroupDatabase;

			this.addToolStripMenuItem.Text = CloudAdminResources.Resources.ButtonAdd;
			this.databaseToolStripMenuItem.Text = Resources.EnvironmentManager_ButtonDatabase;
			this.fileToolStripMenuItem.Text = Resources.EnvironmentManager_ButtonFile;
			this.connectToolStripMenuItem.Text = Resources.ButtonConnect;
			this.editToolStripMenuItem.Text = CloudAdminResources.Resources.ButtonEdit;
			this.removeToolStripMenuItem.Text = Resources.ButtonRemove;
			this.copyClipboardToolStripMenuItem.Text = Resources.EnvironmentManager_CopyToClipboard;
			this.shortcutToolStripMenuItem.Text = Resources.EnvironmentManager_CreateShortcut;

			// The label is set only here, so it shows the current environment as it was when the
			// dialog opened.
			labelXActiveEnvironment.Text = string.Format(Resources.EnvironmentManager_ActiveEnvironment, ProfileAccessor.Profile.CurrentEnvironment);
			checkBoxRunNewInstance.Text = Resources.EnvironmentManager_RunNewInstance;
		}

		/// <summary>
		/// The method rebuilds the whole list from the given entries. Each item holds the name in
		/// its first column, a protection label in its second column, and its EnvironmentData in
		/// Tag.
		/// </summary>
		private void ListEnvironmentsInListView(List<EnvironmentData> list)
		{
			// The list is kept so the file wizard can be given all existing environments.
			m_AllEnvironments = list;

			listViewExEnvironments.Items.Clear();

			foreach (EnvironmentData env in list)
			{
				ListViewItem item = new ListViewItem();
                item.Text = env.EnvironmentName;

				// A file environment whose protection matches none of the four cases shows an
				// empty protection column.
				string strProtectionType = string.Empty;

				// A non-file environment always shows the single database label, whatever its
				// protection value.
				if (env.EnvironmentType == EnvironmentTypes.File)
				{
					// get protection type as string
					if (env.EnvironmentProtection == EnvironmentProtectionTypes.EnvironmentPassword)
						strProtectionType = Resources.ProtectionType_EnvironmentPassword;
					if (env.EnvironmentProtection == EnvironmentProtectionTypes.StandardPassword)
						strProtectionType = Resources.ProtectionType_StandardPassword;
					if (env.EnvironmentProtection == EnvironmentProtectionTypes.WelrolixWebPassword)
						strProtectionType = Resources.ProtectionType_UsernamePassword;
					if (env.EnvironmentProtection == EnvironmentProtectionTypes.WindowsAccount)
						strProtectionType = Resources.ProtectionType_WindowsAccount;
				}
				else
				{
					// database
					strProtectionType = Resources.ProtectionType_Database;
				}

				// This subitem fills the second column, Protection.
				item.SubItems.Add(new ListViewItem.ListViewSubItem(item, strProtectionType));

				item.Tag = env;

				if (env.EnvironmentType == EnvironmentTypes.File)
				{
					// An environment that is neither File nor Database is listed without a group.
					item.Group = listViewExEnvironments.Groups[0]; // file group
				}
				else if (env.EnvironmentType == EnvironmentTypes.Database)
				{
					item.Group = listViewExEnvironments.Groups[1]; // database group
				}

				listViewExEnvironments.Items.Add(item);
			}

			// Clearing and refilling drops the selection, so the commands are re-evaluated for the
			// empty selection.
			listViewExEnvironments_SelectedIndexChanged(null, null);
		}

		private void buttonXClose_Click(object sender, EventArgs e)
		{
			// This matches the CancelButton setting, so Escape and Close give the caller the same
			// result.
			this.DialogResult = DialogResult.Cancel;

			Close();
		}

		private void commandAddFile_Executed(object sender, EventArgs e)
		{
			// new environment settings only for files
			FileEnvironmentWizard dlgW = new FileEnvironmentWizard(true, m_AllEnvironments);
			// Any wizard result other than OK leaves both the store and the list untouched.
			if (dlgW.ShowDialog() == DialogResult.OK)
			{
			    EnvironmentData env = dlgW.CurrentEnvironment;

				// If the add fails, the list is not reloaded and the dialog stays open.
				bool ok = EnvironmentAccessor.AddEnvironment(env);
				if (!ok)
					return;

				// reload list of environments
				ListEnvironmentsInListView(EnvironmentAccessor.ReadAllEnvironments());

				// The new environment is connected only after a successful add and reload, so a
				// failed add never switches the profile.
				if (dlgW.ConnectAfterCreate)
				{
					// select the new environment
					ProfileAccessor.Profile.CurrentEnvironment = env.EnvironmentName;
					ProfileAccessor.SaveProfile();

					// Retry tells the caller to reconnect using the environment just saved in the
					// profile. Close, by contrast, returns Cancel.
					this.DialogResult = DialogResult.Retry;

					// close
					Close();
				}
			}
		}

		private void commandEdit_Executed(object sender, EventArgs e)
		{
			// This runs only with a selection, because the command and menu item are disabled
			// otherwise and the list allows a single selection only.
			EnvironmentData env = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;

			if (env.EnvironmentType == EnvironmentTypes.Database)
			{
				DatabaseWizard dlgW = new DatabaseWizard(false);
				// The wizard starts from the selected entry, and env still refers to that entry
				// afterwards for the remove and any restore.
				dlgW.CurrentEnvironment = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;
				if (dlgW.ShowDialog() == DialogResult.OK)
				{
					// An edit is stored as removing the old entry and adding the wizard's result.
					// A renamed environment therefore replaces the old one rather than keeping
					// both.
					EnvironmentAccessor.RemoveEnvironment(env);

					// If the wizard's result can't be added, the removed entry is added back. For
					// example, if renaming A to B is refused, A is re-added and the reloaded list
					// shows A again.
					if (!EnvironmentAccessor.AddEnvironment(dlgW.CurrentEnvironment))
						EnvironmentAccessor.AddEnvironment(env);

					ListEnvironmentsInListView(EnvironmentAccessor.ReadAllEnvironments());
				}
			}
			else if (env.EnvironmentType == EnvironmentTypes.File)
			{
				FileEnvironmentWizard dlgW = new FileEnvironmentWizard(false, m_AllEnvironments);
				dlgW.CurrentEnvironment = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;
				if (dlgW.ShowDialog() == DialogResult.OK)
				{
					EnvironmentAccessor.RemoveEnvironment(env);

					if (!EnvironmentAccessor.AddEnvironment(dlgW.CurrentEnvironment))
						EnvironmentAccessor.AddEnvironment(env);

					ListEnvironmentsInListView(EnvironmentAccessor.ReadAllEnvironments());
				}
			}
		}

		private void commandRemove_Executed(object sender, EventArgs e)
		{
			EnvironmentData env = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;

			// ask, if user want delete
			if (MessageBox.Show(this, string.Format(Resources.RemoveEnvironmentQuestion, env.EnvironmentName), CloudAdminResources.Resources.Warning, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != DialogResult.Yes)
				return;

			// The reload shows whatever the store holds after the removal.
			EnvironmentAccessor.RemoveEnvironment(env);

			// reload list of environments
			ListEnvironmentsInListView(EnvironmentAccessor.ReadAllEnvironments());
		}

	    /// <summary>
	    /// The method launches the same executable again with no arguments, through the shell. A
	    /// start failure is reported through the message list rather than thrown, and this dialog
	    /// stays open in either case.
	    /// </summary>
	    private void StartNewInstance()
	    {
            Process process = null;

	        try
	        {
                process = new Process();
                process.StartInfo.FileName = Application.ExecutablePath;
                process.StartInfo.UseShellExecute = true;
                process.StartInfo.CreateNoWindow = true;
                process.Start();
	        }
            catch (Exception ex)
            {
                // message user
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Resources.EnvironmentManager_RunNewInstanceError, ex); ;
            }
            finally
            {
                process.Close();
            }
        }

		/// <summary>
		/// This handler is reached from the Connect button, which is also the form's AcceptButton,
		/// and from the context menu and double-click. All three paths require a selection.
		/// </summary>
		private void commandConnect_Executed(object sender, EventArgs e)
		{
			EnvironmentData env = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;

			// The profile is saved before branching, so both a new instance and the reopened
			// session see the chosen environment as current.
			ProfileAccessor.Profile.CurrentEnvironment = env.EnvironmentName;
			ProfileAccessor.SaveProfile();

		    if (checkBoxRunNewInstance.Checked)
		    {
		        // With a new instance started, this dialog stays open and its DialogResult is left
		        // unchanged.
		        StartNewInstance();
		    }
		    else
		    {
		        // Retry is the same signal the caller gets after connect-after-create.
		        this.DialogResult = DialogResult.Retry;

		        // close
		        Close();
		    }
		}

		private void buttonXAdd_Click(object sender, EventArgs e)
		{
			// Clicking the button itself opens its drop-down with the Database and File choices.
			buttonXAdd.Expanded = true;
		}

		/// <summary>
		/// The flow matches adding a file, except that the database wizard is not given the
		/// existing environments.
		/// </summary>
		private void commandAddDatabase_Executed(object sender, EventArgs e)
		{
			// new environment settings only for databases
			DatabaseWizard dlgW = new DatabaseWizard(true);
			if (dlgW.ShowDialog() == DialogResult.OK)
			{
				EnvironmentData env = dlgW.CurrentEnvironment;

				bool ok = EnvironmentAccessor.AddEnvironment(env);
				if (!ok)
					return;

				// reload list of environments
				ListEnvironmentsInListView(EnvironmentAccessor.ReadAllEnvironments());

				// As with files, Retry and closing follow only when the wizard asked to connect
				// and the add succeeded.
				if (dlgW.ConnectAfterCreate)
				{
					// select the new environment
					ProfileAccessor.Profile.CurrentEnvironment = env.EnvironmentName;
					ProfileAccessor.SaveProfile();

					this.DialogResult = DialogResult.Retry;

					// close
					Close();
				}
			}
		}

		/// <summary>
		/// The shortcut's title joins ProgramName.Fullname and the environment name, and the bare
		/// name is also passed as the third argument.
		/// </summary>
		private void shortcutToolStripMenuItem_Click(object sender, EventArgs e)
		{
			EnvironmentData env = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;

			// The argument is quoted as a whole so a name with spaces stays one argument. For
			// example, "Test Env" becomes "/instance:Test Env" in quotes.
			ShortcutCreator.CreateShortCutOnDesktop("\"/instance:" + env.EnvironmentName + "\"", ProgramName.Fullname + " - " + env.EnvironmentName, env.EnvironmentName, false);
		}

		private void copyClipboardToolStripMenuItem_Click(object sender, EventArgs e)
		{
			// A selection is guaranteed because the menu item is enabled only when one exists.
			EnvironmentData env = (EnvironmentData)listViewExEnvironments.SelectedItems[0].Tag;

			// The stored connection string goes to the clipboard as plain text, for both file and
			// database environments.
			Clipboard.SetText(env.ConnectionString, TextDataFormat.Text);
		}

		/// <summary>
		/// These menu handlers forward to the command handlers, so the context menu and the buttons
		/// share one code path.
		/// </summary>
		private void databaseToolStripMenuItem_Click(object sender, EventArgs e)
		{
			commandAddDatabase_Executed(null, null);
		}

		private void fileToolStripMenuItem_Click(object sender, EventArgs e)
		{
			commandAddFile_Executed(null, null);
		}

		/// <summary>
		/// Passing nulls works because the command handlers read neither sender nor e.
		/// </summary>
		private void editToolStripMenuItem_Click(object sender, EventArgs e)
		{
			commandEdit_Executed(null, null);
		}

		private void removeToolStripMenuItem_Click(object sender, EventArgs e)
		{
			commandRemove_Executed(null, null);
		}

		private void connectToolStripMenuItem_Click(object sender, EventArgs e)
		{
			commandConnect_Executed(null, null);
		}

		/// <summary>
		/// The container holds the context menu and the DotNetBar commands created with it, so
		/// Dispose releases them together.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// In this layout the file group is added before the database group, which fixes the group
		/// indexes that LocalizeControls and ListEnvironmentsInListView use. MultiSelect is off,
		/// Close is the CancelButton and Connect is the AcceptButton.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.ListViewGroup listViewGroupFile = new System.Windows.Forms.ListViewGroup("File", System.Windows.Forms.HorizontalAlignment.Left);
			System.Windows.Forms.ListViewGroup listViewGroupDatabase = new System.Windows.Forms.ListViewGroup("Database", System.Windows.Forms.HorizontalAlignment.Left);
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EnvironmentManager));
			this.listViewExEnvironments = new DevComponents.DotNetBar.Controls.ListViewEx();
			this.columnHeaderName = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderProtection = new System.Windows.Forms.ColumnHeader();
			this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.addToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.databaseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.removeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.connectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.shortcutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.copyClipboardToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.labelXActiveEnvironment = new DevComponents.DotNetBar.LabelX();
			this.buttonXAdd = new DevComponents.DotNetBar.ButtonX();
			this.buttonItemDatabase = new DevComponents.DotNetBar.ButtonItem();
			this.commandAddDatabase = new DevComponents.DotNetBar.Command(this.components);
			this.buttonItemFile = new DevComponents.DotNetBar.ButtonItem();
			this.commandAddFile = new DevComponents.DotNetBar.Command(this.components);
			this.buttonXEdit = new DevComponents.DotNetBar.ButtonX();
			this.commandEdit = new DevComponents.DotNetBar.Command(this.components);
			this.buttonXClose = new DevComponents.DotNetBar.ButtonX();
			this.buttonXRemove = new DevComponents.DotNetBar.ButtonX();
			this.commandRemove = new DevComponents.DotNetBar.Command(this.components);
			this.buttonXConnect = new DevComponents.DotNetBar.ButtonX();
			this.commandConnect = new DevComponents.DotNetBar.Command(this.components);
			this.checkBoxRunNewInstance = new System.Windows.Forms.CheckBox();
			this.contextMenuStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// listViewExEnvironments
			// 
			this.listViewExEnvironments.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
			| System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.listViewExEnvironments.Border.Class = "ListViewBorder";
			this.listViewExEnvironments.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.listViewExEnvironments.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
			this.columnHeaderName,
			this.columnHeaderProtection});
			this.listViewExEnvironments.ContextMenuStrip = this.contextMenuStrip1;
			this.listViewExEnvironments.FullRowSelect = true;
			listViewGroupFile.Header = "File";
			listViewGroupFile.Name = "listViewGroupFile";
			listViewGroupDatabase.Header = "Database";
			listViewGroupDatabase.Name = "listViewGroupDatabase";
			this.listViewExEnvironments.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
			listViewGroupFile,
			listViewGroupDatabase});
			this.listViewExEnvironments.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.listViewExEnvironments.Location = new System.Drawing.Point(12, 42);
			this.listViewExEnvironments.MultiSelect = false;
			this.listViewExEnvironments.Name = "listViewExEnvironments";
			this.listViewExEnvironments.Size = new System.Drawing.Size(461, 303);
			this.listViewExEnvironments.TabIndex = 1;
			this.listViewExEnvironments.UseCompatibleStateImageBehavior = false;
			this.listViewExEnvironments.View = System.Windows.Forms.View.Details;
			// 
			// columnHeaderName
			// 
			this.columnHeaderName.Text = "Name";
			this.columnHeaderName.Width = 250;
			// 
			// columnHeaderProtection
			// 
			this.columnHeaderProtection.Text = "Protection";
			this.columnHeaderProtection.Width = 140;
			// 
			// contextMenuStrip1
			// 
			this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.addToolStripMenuItem,
			this.toolStripSeparator1,
			this.editToolStripMenuItem,
			this.removeToolStripMenuItem,
			this.connectToolStripMenuItem,
			this.toolStripSeparator2,
			this.shortcutToolStripMenuItem,
			this.copyClipboardToolStripMenuItem});
			this.contextMenuStrip1.Name = "contextMenuStrip1";
			this.contextMenuStrip1.Size = new System.Drawing.Size(158, 148);
			// 
			// addToolStripMenuItem
			// 
			this.addToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.databaseToolStripMenuItem,
			this.fileToolStripMenuItem});
			this.addToolStripMenuItem.Name = "addToolStripMenuItem";
			this.addToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
			this.addToolStripMenuItem.Text = "Add";
			// 
			// databaseToolStripMenuItem
			// 
			this.databaseToolStripMenuItem.Name = "databaseToolStripMenuItem";
			this.databaseToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
			this.databaseToolStripMenuItem.Text = "Database";
			this.databaseToolStripMenuItem.Click += new System.EventHandler(this.databaseToolStripMenuItem_Click);
			// 
			// fileToolStripMenuItem
			// 
			this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
			this.fileToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
			this.fileToolStripMenuItem.Text = "File";
			this.fileToolStripMenuItem.Click += new System.EventHandler(this.fileToolStripMenuItem_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(154, 6);
			// 
			// editToolStripMenuItem
			// 
			this.editToolStripMenuItem.Name = "editToolStripMenuItem";
			this.editToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
			this.editToolStripMenuItem.Text = "Edit";
			this.editToolStripMenuItem.Click += new System.EventHandler(this.editToolStripMenuItem_Click);
			// 
			// removeToolStripMenuItem
			// 
			this.removeToolStripMenuItem.Name = "removeToolStripMenuItem";
			this.removeToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
			this.removeToolStripMenuItem.Text = "Remove";
			this.removeToolStripMenuItem.Click += new System.EventHandler(this.removeToolStripMenuItem_Click);
			// 
			// connectToolStripMenuItem
			// 
			this.connectToolStripMenuItem.Name = "connectToolStripMenuItem";
			this.connectToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
			this.connectToolStripMenuItem.Text = "Connect";
			this.connectToolStripMenuItem.Click += new System.EventHandler(this.connectToolStripMenuItem_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(154, 6);
			// 
			// shortcutToolStripMenuItem
			// 
			this.shortcutToolStripMenuItem.Name = "shortcutToolStripMenuItem";
			this.shortcutToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
			this.shortcutToolStripMenuItem.Text = "Shortcut";
			this.shortcutToolStripMenuItem.Click += new System.EventHandler(this.shortcutToolStripMenuItem_Click);
			// 
			// copyClipboardToolStripMenuItem
			// 
			this.copyClipboardToolStripMenuItem.Name = "copyClipboardToolStripMenuItem";
			this.copyClipboardToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
			this.copyClipboardToolStripMenuItem.Text = "Copy Clipboard";
			this.copyClipboardToolStripMenuItem.Click += new System.EventHandler(this.copyClipboardToolStripMenuItem_Click);
			// 
			// labelXActiveEnvironment
			// 
			this.labelXActiveEnvironment.AutoSize = true;
			this.labelXActiveEnvironment.BackgroundStyle.Class = "";
			this.labelXActiveEnvironment.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.labelXActiveEnvironment.Location = new System.Drawing.Point(12, 12);
			this.labelXActiveEnvironment.Name = "labelXActiveEnvironment";
			this.labelXActiveEnvironment.Size = new System.Drawing.Size(97, 15);
			this.labelXActiveEnvironment.TabIndex = 0;
			this.labelXActiveEnvironment.Text = "Active Environment";
			// 
			// buttonXAdd
			// 
			this.buttonXAdd.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonXAdd.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXAdd.Location = new System.Drawing.Point(480, 42);
			this.buttonXAdd.Name = "buttonXAdd";
			this.buttonXAdd.Size = new System.Drawing.Size(113, 23);
			this.buttonXAdd.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXAdd.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.buttonItemDatabase,
			this.buttonItemFile});
			this.buttonXAdd.TabIndex = 2;
			this.buttonXAdd.Text = "Add";
			this.buttonXAdd.Click += new System.EventHandler(this.buttonXAdd_Click);
			// 
			// buttonItemDatabase
			// 
			this.buttonItemDatabase.Command = this.commandAddDatabase;
			this.buttonItemDatabase.Name = "buttonItemDatabase";
			this.buttonItemDatabase.Text = "Database...";
			// 
			// commandAddDatabase
			// 
			this.commandAddDatabase.Name = "commandAddDatabase";
			this.commandAddDatabase.Executed += new System.EventHandler(this.commandAddDatabase_Executed);
			// 
			// buttonItemFile
			// 
			this.buttonItemFile.Command = this.commandAddFile;
			this.buttonItemFile.Name = "buttonItemFile";
			this.buttonItemFile.Text = "File...";
			// 
			// commandAddFile
			// 
			this.commandAddFile.Name = "commandAddFile";
			this.commandAddFile.Executed += new System.EventHandler(this.commandAddFile_Executed);
			// 
			// buttonXEdit
			// 
			this.buttonXEdit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonXEdit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXEdit.Command = this.commandEdit;
			this.buttonXEdit.Location = new System.Drawing.Point(481, 71);
			this.buttonXEdit.Name = "buttonXEdit";
			this.buttonXEdit.Size = new System.Drawing.Size(112, 23);
			this.buttonXEdit.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXEdit.TabIndex = 3;
			this.buttonXEdit.Text = "Edit";
			// 
			// commandEdit
			// 
			this.commandEdit.Name = "commandEdit";
			this.commandEdit.Executed += new System.EventHandler(this.commandEdit_Executed);
			// 
			// buttonXClose
			// 
			this.buttonXClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonXClose.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonXClose.Location = new System.Drawing.Point(480, 322);
			this.buttonXClose.Name = "buttonXClose";
			this.buttonXClose.Size = new System.Drawing.Size(112, 23);
			this.buttonXClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXClose.TabIndex = 7;
			this.buttonXClose.Text = "Close";
			this.buttonXClose.Click += new System.EventHandler(this.buttonXClose_Click);
			// 
			// buttonXRemove
			// 
			this.buttonXRemove.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonXRemove.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXRemove.Command = this.commandRemove;
			this.buttonXRemove.Location = new System.Drawing.Point(481, 100);
			this.buttonXRemove.Name = "buttonXRemove";
			this.buttonXRemove.Size = new System.Drawing.Size(112, 23);
			this.buttonXRemove.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXRemove.TabIndex = 4;
			this.buttonXRemove.Text = "Remove";
			// 
			// commandRemove
			// 
			this.commandRemove.Name = "commandRemove";
			this.commandRemove.Executed += new System.EventHandler(this.commandRemove_Executed);
			// 
			// buttonXConnect
			// 
			this.buttonXConnect.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.buttonXConnect.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonXConnect.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.buttonXConnect.Command = this.commandConnect;
			this.buttonXConnect.Location = new System.Drawing.Point(481, 161);
			this.buttonXConnect.Name = "buttonXConnect";
			this.buttonXConnect.Size = new System.Drawing.Size(112, 23);
			this.buttonXConnect.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.buttonXConnect.TabIndex = 5;
			this.buttonXConnect.Text = "Connect";
			// 
			// commandConnect
			// 
			this.commandConnect.Name = "commandConnect";
			this.commandConnect.Executed += new System.EventHandler(this.commandConnect_Executed);
			// 
			// checkBoxRunNewInstance
			// 
			this.checkBoxRunNewInstance.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.checkBoxRunNewInstance.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
			this.checkBoxRunNewInstance.Location = new System.Drawing.Point(481, 203);
			this.checkBoxRunNewInstance.Name = "checkBoxRunNewInstance";
			this.checkBoxRunNewInstance.Size = new System.Drawing.Size(119, 66);
			this.checkBoxRunNewInstance.TabIndex = 6;
			this.checkBoxRunNewInstance.Text = "Run new instance on connect";
			this.checkBoxRunNewInstance.TextAlign = System.Drawing.ContentAlignment.TopLeft;
			this.checkBoxRunNewInstance.UseVisualStyleBackColor = true;
			// 
			// EnvironmentManager
			// 
			this.AcceptButton = this.buttonXConnect;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.buttonXClose;
			this.ClientSize = new System.Drawing.Size(601, 356);
			this.Controls.Add(this.checkBoxRunNewInstance);
			this.Controls.Add(this.buttonXConnect);
			this.Controls.Add(this.buttonXRemove);
			this.Controls.Add(this.buttonXClose);
			this.Controls.Add(this.buttonXEdit);
			this.Controls.Add(this.buttonXAdd);
			this.Controls.Add(this.labelXActiveEnvironment);
			this.Controls.Add(this.listViewExEnvironments);
			this.DoubleBuffered = true;
			this.HelpButton = true;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EnvironmentManager";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Environment Manager";
			this.contextMenuStrip1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		/// <summary>
		/// These are the designer-created controls. Each command is bound to its buttons or menu
		/// items and fires its Executed handler, and the selection handler sets the commands'
		/// Enabled flags.
		/// </summary>
		private DevComponents.DotNetBar.Controls.ListViewEx listViewExEnvironments;
		private DevComponents.DotNetBar.LabelX labelXActiveEnvironment;
		private DevComponents.DotNetBar.ButtonX buttonXAdd;
		private DevComponents.DotNetBar.ButtonItem buttonItemDatabase;
		private DevComponents.DotNetBar.ButtonItem buttonItemFile;
		private DevComponents.DotNetBar.ButtonX buttonXEdit;
		private DevComponents.DotNetBar.ButtonX buttonXClose;
		private DevComponents.DotNetBar.ButtonX buttonXRemove;
		private DevComponents.DotNetBar.ButtonX buttonXConnect;
		private DevComponents.DotNetBar.Command commandAddDatabase;
		private DevComponents.DotNetBar.Command commandAddFile;
		private DevComponents.DotNetBar.Command commandEdit;
		private DevComponents.DotNetBar.Command commandRemove;
		private DevComponents.DotNetBar.Command commandConnect;
		private System.Windows.Forms.ColumnHeader columnHeaderName;
		private System.Windows.Forms.ColumnHeader columnHeaderProtection;
		private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
		private System.Windows.Forms.ToolStripMenuItem addToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem databaseToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem removeToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem connectToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem shortcutToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem copyClipboardToolStripMenuItem;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		/// <summary>
		/// The checkbox is hidden and unchecked when only one instance is allowed. Connect reads it
		/// to choose between starting a new process and closing with Retry.
		/// </summary>
		private System.Windows.Forms.CheckBox checkBoxRunNewInstance;
	}
}
