/*
 * Shows the saved working profiles in a list and lets the user add, edit, remove or activate one.
 * Every change goes through ConfigDataAccessor and is followed by LoadData, which rebuilds the
 * list from the stored settings and refreshes the active-profile label. Edit, Remove and Activate
 * stay disabled until a row is selected, so their handlers can read the first selected item
 * directly. Adding and editing open a CustomPropertiesDialog, and the list is reloaded only when
 * that dialog returns OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using CloudAdminResources;

using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Access;

namespace CloudAdminUI.Dialogs
{
    /// <summary>
    /// Dialog for managing working profiles
    /// </summary>
    public class WorkingProfilesDialog : DevComponents.DotNetBar.Office2007Form
    {
        #region Fields

        private System.ComponentModel.IContainer components;
        private DevComponents.DotNetBar.ButtonX buttonXActivate;
        private DevComponents.DotNetBar.ButtonX buttonXRemove;
        private DevComponents.DotNetBar.ButtonX buttonXClose;
        private DevComponents.DotNetBar.ButtonX buttonXEdit;
        private DevComponents.DotNetBar.ButtonX buttonXAdd;
        private DevComponents.DotNetBar.LabelX labelXActiveProfile;
        private DevComponents.DotNetBar.Controls.ListViewEx listViewExProfiles;
        private System.Windows.Forms.ColumnHeader columnHeaderName;
        private System.Windows.Forms.ColumnHeader columnHeaderDescription;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructs the dialog
        /// </summary>
        public WorkingProfilesDialog()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();
            
            // These handlers are attached after InitializeComponent because the controls exist
            // only once it has run.
            listViewExProfiles.SelectedIndexChanged += new EventHandler(ListViewExProfiles_SelectedIndexChanged);
            listViewExProfiles.DoubleClick += new EventHandler(ListViewExProfiles_DoubleClick);
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(WorkingProfilesDialog_HelpButtonClicked);
            this.HelpRequested+=new HelpEventHandler(WorkingProfilesDialog_HelpRequested);

            LocalizeControls();
            LoadData();

            // LoadData returns before its own button refresh when no profile list is stored, so
            // this call still disables Edit, Remove and Activate in that case.
            ListViewExProfiles_SelectedIndexChanged(null, null);
        }

        private void WorkingProfilesDialog_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            // The F1 key and the title-bar help button share one handler; null arguments tell that
            // handler there is no event to cancel.
            WorkingProfilesDialog_HelpButtonClicked(null, null);
        }

        private void WorkingProfilesDialog_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Cancelling the help-button event stops the form's default context-help behaviour, so
            // only the help topic opens.
            if (e != null)
                e.Cancel = true;
            CloudAdminCommon.Helper.HelpFileCaller.OpenHelpTopic(CloudAdminCommon.Helper.HelpTopicIds.DialogWorkingProfiles);
        }

        private void ListViewExProfiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            // MultiSelect is off, so the count is 0 or 1, and all three buttons follow the same
            // rule.
            buttonXEdit.Enabled = listViewExProfiles.SelectedIndices.Count > 0;
            buttonXRemove.Enabled = listViewExProfiles.SelectedIndices.Count > 0;
            buttonXActivate.Enabled = listViewExProfiles.SelectedIndices.Count > 0;
        }

        private void ListViewExProfiles_DoubleClick(object sender, EventArgs e)
        {
            // The check keeps the edit handler from reading SelectedItems[0] when a double-click
            // lands without a selection.
            if (buttonXEdit.Enabled)
                ButtonXEdit_Click(null, null);
        }

        #endregion

        #region Methods

        private void LocalizeControls()
        {
            Icon = Icons.selection_replace;
            Text = Properties.Resources.WorkingProfiles_Title;
            buttonXAdd.Text = Resources.ButtonAddWithDots;
            buttonXEdit.Text = Resources.ButtonEditWithDots;
            buttonXRemove.Text = Resources.ButtonRemove;
            buttonXClose.Text = Resources.ButtonClose;
            buttonXActivate.Text = Properties.Resources.WorkingProfiles_Activate;
            columnHeaderName.Text = Properties.Resources.WorkingProfiles_Name;
            columnHeaderDescription.Text = Properties.Resources.WorkingProfiles_Description;
        }

        private void LoadData()
        {
            // When no list is stored, the rows are cleared but the active-profile label keeps its
            // previous text.
            List<WorkingProfileSettings> profiles = ConfigDataAccessor.WorkingProfileSettings;
            listViewExProfiles.Items.Clear();

            if (profiles == null)
                return;

            // Sorting uses the profile type's own ordering, so the rows appear in that order, not
            // in stored order.
            profiles.Sort();

            // default is not found!
            labelXActiveProfile.Text = string.Format(Properties.Resources.WorkingProfiles_ActiveWP, "-");

            foreach (WorkingProfileSettings profile in profiles)
            {
                // create item for each profile
                ListViewItem item = new ListViewItem(profile.Name);
                item.SubItems.Add(profile.Description);
                // The row keeps the profile object so the Edit, Remove and Activate handlers can
                // get it back from the selection.
                item.Tag = profile;

                // is this profile active ?
                if (profile.Id == ConfigDataAccessor.InternalSettings.ActiveWorkingProfile)
                    labelXActiveProfile.Text = 
                        string.Format(Properties.Resources.WorkingProfiles_ActiveWP, profile.Name);

                listViewExProfiles.Items.Add(item);
            }

            ListViewExProfiles_SelectedIndexChanged(null, null);
        }

        #endregion

        #region Event Handling

        private void ButtonXAdd_Click(object sender, EventArgs e)
        {
            // The new profile gets a fresh Guid so it can be told apart from existing ones and
            // chosen as the active profile.
            WorkingProfileSettings settings = new WorkingProfileSettings();
            // new ID
            settings.Id = Guid.NewGuid();
            // edit
            CustomPropertiesDialog dlg = new CustomPropertiesDialog(settings);
            if (dlg.ShowDialog() == DialogResult.OK)
                LoadData();
        }

        private void ButtonXEdit_Click(object sender, EventArgs e)
        {
            // This is safe to index because the button is enabled only while exactly one row is
            // selected.
            WorkingProfileSettings settings = (WorkingProfileSettings)listViewExProfiles.SelectedItems[0].Tag;
            CustomPropertiesDialog dlg = new CustomPropertiesDialog(settings);
            if (dlg.ShowDialog() == DialogResult.OK)
                LoadData();
        }

        private void ButtonXRemove_Click(object sender, EventArgs e)
        {
            // remove the selected profile
            WorkingProfileSettings settings = (WorkingProfileSettings)listViewExProfiles.SelectedItems[0].Tag;

            // load, remove and save
            List<WorkingProfileSettings> profiles = ConfigDataAccessor.WorkingProfileSettings;
            // Remove matches by the type's Equals and drops only the first match; if nothing
            // matches, the unchanged list is written back.
            profiles.Remove(settings);
            // Assigning the list back to the property is the step that stores the change; editing
            // the fetched list alone is not enough.
            ConfigDataAccessor.WorkingProfileSettings = profiles;

            LoadData();
        }

        private void ButtonXActivate_Click(object sender, EventArgs e)
        {
            InternalSettings internalSettings = ConfigDataAccessor.InternalSettings;
            // The internal settings are read, changed and assigned back; the reload then moves the
            // active-profile label to the chosen profile.
            internalSettings.ActiveWorkingProfile = ((WorkingProfileSettings)listViewExProfiles.SelectedItems[0].Tag).Id;
            ConfigDataAccessor.InternalSettings = internalSettings;

            LoadData();
        }

        private void ButtonXClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                // The container holds components the designer registered; disposing it releases
                // them along with the form.
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.buttonXActivate = new DevComponents.DotNetBar.ButtonX();
            this.buttonXRemove = new DevComponents.DotNetBar.ButtonX();
            this.buttonXClose = new DevComponents.DotNetBar.ButtonX();
            this.buttonXEdit = new DevComponents.DotNetBar.ButtonX();
            this.buttonXAdd = new DevComponents.DotNetBar.ButtonX();
            this.labelXActiveProfile = new DevComponents.DotNetBar.LabelX();
            this.listViewExProfiles = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeaderName = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDescription = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
            // 
            // buttonXActivate
            // 
            this.buttonXActivate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXActivate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXActivate.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXActivate.Location = new System.Drawing.Point(535, 161);
            this.buttonXActivate.Name = "buttonXActivate";
            this.buttonXActivate.Size = new System.Drawing.Size(112, 23);
            this.buttonXActivate.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXActivate.TabIndex = 13;
            this.buttonXActivate.Text = "Activate";
            this.buttonXActivate.Click += new System.EventHandler(this.ButtonXActivate_Click);
            // 
            // buttonXRemove
            // 
            this.buttonXRemove.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXRemove.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXRemove.Location = new System.Drawing.Point(535, 100);
            this.buttonXRemove.Name = "buttonXRemove";
            this.buttonXRemove.Size = new System.Drawing.Size(112, 23);
            this.buttonXRemove.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXRemove.TabIndex = 12;
            this.buttonXRemove.Text = "Remove";
            this.buttonXRemove.Click += new System.EventHandler(this.ButtonXRemove_Click);
            // 
            // buttonXClose
            // 
            this.buttonXClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXClose.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonXClose.Location = new System.Drawing.Point(534, 322);
            this.buttonXClose.Name = "buttonXClose";
            this.buttonXClose.Size = new System.Drawing.Size(112, 23);
            this.buttonXClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXClose.TabIndex = 14;
            this.buttonXClose.Text = "Close";
            this.buttonXClose.Click += new System.EventHandler(this.ButtonXClose_Click);
            // 
            // buttonXEdit
            // 
            this.buttonXEdit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXEdit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXEdit.Location = new System.Drawing.Point(535, 71);
            this.buttonXEdit.Name = "buttonXEdit";
            this.buttonXEdit.Size = new System.Drawing.Size(112, 23);
            this.buttonXEdit.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXEdit.TabIndex = 11;
            this.buttonXEdit.Text = "Edit";
            this.buttonXEdit.Click += new System.EventHandler(this.ButtonXEdit_Click);
            // 
            // buttonXAdd
            // 
            this.buttonXAdd.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXAdd.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXAdd.Location = new System.Drawing.Point(534, 42);
            this.buttonXAdd.Name = "buttonXAdd";
            this.buttonXAdd.Size = new System.Drawing.Size(113, 23);
            this.buttonXAdd.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXAdd.TabIndex = 10;
            this.buttonXAdd.Text = "Add";
            this.buttonXAdd.Click += new System.EventHandler(this.ButtonXAdd_Click);
            // 
            // labelXActiveProfile
            // 
            this.labelXActiveProfile.AutoSize = true;
            this.labelXActiveProfile.BackgroundStyle.Class = "";
            this.labelXActiveProfile.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXActiveProfile.Location = new System.Drawing.Point(10, 12);
            this.labelXActiveProfile.Name = "labelXActiveProfile";
            this.labelXActiveProfile.Size = new System.Drawing.Size(110, 15);
            this.labelXActiveProfile.TabIndex = 8;
            this.labelXActiveProfile.Text = "Active Working Profile";
            // 
            // listViewExProfiles
            // 
            this.listViewExProfiles.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listViewExProfiles.Border.Class = "ListViewBorder";
            this.listViewExProfiles.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listViewExProfiles.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderName,
            this.columnHeaderDescription});
            this.listViewExProfiles.FullRowSelect = true;
            this.listViewExProfiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listViewExProfiles.Location = new System.Drawing.Point(10, 42);
            this.listViewExProfiles.MultiSelect = false;
            this.listViewExProfiles.Name = "listViewExProfiles";
            this.listViewExProfiles.Size = new System.Drawing.Size(517, 303);
            this.listViewExProfiles.TabIndex = 9;
            this.listViewExProfiles.UseCompatibleStateImageBehavior = false;
            this.listViewExProfiles.View = System.Windows.Forms.View.Details;
            // 
            // columnHeaderName
            // 
            this.columnHeaderName.Text = "Name";
            this.columnHeaderName.Width = 222;
            // 
            // columnHeaderDescription
            // 
            this.columnHeaderDescription.Text = "Description";
            this.columnHeaderDescription.Width = 277;
            // 
            // WorkingProfilesDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(657, 356);
            this.Controls.Add(this.buttonXActivate);
            this.Controls.Add(this.buttonXRemove);
            this.Controls.Add(this.buttonXClose);
            this.Controls.Add(this.buttonXEdit);
            this.Controls.Add(this.buttonXAdd);
            this.Controls.Add(this.labelXActiveProfile);
            this.Controls.Add(this.listViewExProfiles);
            this.DoubleBuffered = true;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "WorkingProfilesDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "WorkingProfilesDialog";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }

    public enum MultiEditOperationTypes
    {
        SetSingleProperties = 0,
        SetSpecialCommands = 1
    }
}
