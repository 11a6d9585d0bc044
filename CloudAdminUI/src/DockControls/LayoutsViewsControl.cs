/*
 * Hosts an externally supplied navigation tree below a search box and filters the tree's root
 * nodes as the user types, with a delay before each filter pass. Each keystroke restarts a shared
 * timer; its tick runs one filter pass through TreeHelper.CheckNodeVisibleBySearch and then
 * scrolls a visible node into view. The tree must be handed in through the AdvTree setter before
 * searching does anything. While the search box has focus, the desktop's delete shortcut is
 * switched off. The expand and collapse buttons act only on the selected nodes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.DockControls
{
    public class LayoutsViewsControl : UserControl, IFloatExtension
    {
        #region Define

        private System.Drawing.Icon m_Icon;

        private AdvTree m_NavTree;

        private Timer m_Timer;

        private IContainer components;

        private Panel panelSearch;

        private Panel panelTree;

        private TextBoxX textBoxXSearch;

        private Panel panel2;

        private ButtonX buttonXExpand;

        private Panel panel1;

        private ButtonX buttonXCollapse;

        #endregion

        #region Constructor

        /// <summary>
        /// InitializeComponent must run first because LocalizeControls and the event wiring below
        /// use the controls it creates.
        /// </summary>
        public LayoutsViewsControl()
        {
            InitializeComponent();

            LocalizeControls();

            // Help requests on this control open the arrangements help topic.
            HelpRequested += LayoutsViewsControl_HelpRequested;
            textBoxXSearch.GotFocus += textBoxXSearch_GotFocus;

            textBoxXSearch.Enter += textBoxXSearch_Enter;
            textBoxXSearch.Leave += textBoxXSearch_Leave;

            // If the configured timeout is not positive, the interval stays at the Timer default.
            m_Timer = new Timer();
            if (ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout > 0)
                m_Timer.Interval = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;
            m_Timer.Tick += m_Timer_Tick;
            
        }
        #endregion
        #region Public Methods
        /// <summary>
        /// reapplies the search filter after a refresh
        /// </summary>
        public void CheckFilterAfterRefresh()
        {
            // The handler is called directly, so its sender and event arguments are unused here.
            if (textBoxXSearch.Text.Length > 0)
                m_Timer_Tick(null, null);
        }

        #endregion
        #region Private Events & Methods

        private void textBoxXSearch_Enter(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(textBoxXSearch.Text))
            {
                // Selecting the whole existing query on entry means the next keystroke replaces
                // it.
                textBoxXSearch.Select(0, textBoxXSearch.Text.Length);
            }
        }

        /// <summary>
        /// Each tick runs one filter pass and then stops the timer, so a burst of keystrokes gives
        /// a single pass.
        /// </summary>
        private void m_Timer_Tick(object sender, EventArgs e)
        {
            if (m_Timer.Enabled)
            {
                m_Timer.Stop();
            }
            foreach (Node node in m_NavTree.Nodes)
            {
                // Only root-level nodes are assigned visibility here.
                node.Visible = TreeHelper.CheckNodeVisibleBySearch(node, textBoxXSearch.Text, ConfigDataAccessor.QuickSearchSettings.ExtendNavigationSearch, ConfigDataAccessor.QuickSearchSettings.UseRegEx, null, null, false, false);
            }

            // A selected node that stays visible is kept in view. If it was filtered out, the view
            // moves to the first visible root instead.
            if (m_NavTree.SelectedNode != null)
            {
                if (m_NavTree.SelectedNode.Visible)
                {
                    m_NavTree.SelectedNode.EnsureVisible();
                }
                else
                {
                    EnsureFirstVisibe(m_NavTree.Nodes);
                }
            }
            m_NavTree.Refresh();
        }

        /// <summary>
        /// Scans only root nodes and stops at the first visible one. If none are visible, nothing
        /// is scrolled.
        /// </summary>
        private void EnsureFirstVisibe(NodeCollection nodes)
        {
            foreach (Node node in nodes)
            {
                if (node.Visible)
                {
                    node.EnsureVisible();
                    return;
                }
            }
        }

        private void textBoxXSearch_Leave(object sender, EventArgs e)
        {
            // Re-enables the desktop delete shortcut that was disabled while the search box had
            // focus.
            DesktopAccessor.DesktopInterface.SetDelShortcut(true);
        }

        private void textBoxXSearch_GotFocus(object sender, EventArgs e)
        {
            // Disabling the shortcut keeps the Delete key in the search box from acting on desktop
            // items.
            DesktopAccessor.DesktopInterface.SetDelShortcut(false);
        }

        public bool HideLiveSearch
        {
            set
            {
                panelSearch.Visible = !value;
                // Clearing the text raises TextChanged, which schedules a filter pass with an
                // empty query.
                if (value)
                {
                    textBoxXSearch.Text = string.Empty;
                }
            }
        }

        private void LayoutsViewsControl_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            HelpFileCaller.OpenHelpTopic(HelpTopicIds.PupArrangements);
        }

        public AdvTree AdvTree
        {
            set
            {
                // Only the first tree assigned is accepted. Later assignments are ignored, and
                // m_NavTree keeps the first tree.
                if (panelTree.Controls.Count == 0)
                {
                    panelTree.Controls.Add(value);
                    m_NavTree = value;
                }
            }
        }

        private void LocalizeControls()
        {
            // This replaces the watermark text set by the designer.
            textBoxXSearch.WatermarkText = CloudAdminResources.Resources.Watermark_Search;
            buttonXCollapse.Tooltip = CloudAdminUI.Properties.Resources.Navigation_CollapseAll;
            buttonXExpand.Tooltip = CloudAdminUI.Properties.Resources.Navigation_ExpandAll;
        }

        #endregion
        #region Properties

        /// <summary>
        /// sets & gets the form icon
        /// </summary>
        public System.Drawing.Icon FloatWindowIcon
        {
            get
            {
                return this.m_Icon;
            }
            set
            {
                m_Icon = value;
            }
        }

        #endregion

        #region Designer Events & Methods

        private void textBoxXSearch_TextChanged(object sender, EventArgs e)
        {
            // Until a tree has been assigned, typing has no effect.
            if (m_NavTree == null)
            {
                return;
            }
            if (m_Timer.Enabled)
            {
                m_Timer.Stop();
            }
            // Setting Enabled starts the timer, so a pass is scheduled even when the configured
            // delay is not positive. In that case the timer's current interval is used.
            m_Timer.Enabled = true;
            // Start timer to make search key input buffer expire.
            int searchDelay = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;
            if (searchDelay > 0)
            {
                m_Timer.Interval = searchDelay;
                m_Timer.Start();
            }
        }

        private void buttonXCollapse_Click(object sender, EventArgs e)
        {
            // Collapse only selected nodes when the button is clicked.
            if (m_NavTree.SelectedNodes != null)
            {
                foreach (Node node in m_NavTree.SelectedNodes)
                {
                    // Selected nodes that are not visible are left as they are.
                    if (node.IsVisible)
                    {
                        node.CollapseAll();
                    }
                }
            }
        }

        private void buttonXExpand_Click(object sender, EventArgs e)
        {
            // Expand only selected nodes when the button is clicked.
            if (m_NavTree.SelectedNodes != null)
            {
                foreach (Node node in m_NavTree.SelectedNodes)
                {
                    node.Expand();
                    // Expand opens the node itself, and ExpandAll then opens its descendants.
                    node.ExpandAll();
                }
            }
        }
        /// <summary>
        /// Only the designer container is released here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Docking order matters here: the two button panels dock right, the text box fills the
        /// rest of the search row, and the tree panel fills the space under the top-docked search
        /// panel.
        /// </summary>
        private void InitializeComponent()
        {
            this.panelSearch = new System.Windows.Forms.Panel();
            this.textBoxXSearch = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.panel1 = new System.Windows.Forms.Panel();
            this.buttonXCollapse = new DevComponents.DotNetBar.ButtonX();
            this.panel2 = new System.Windows.Forms.Panel();
            this.buttonXExpand = new DevComponents.DotNetBar.ButtonX();
            this.panelTree = new System.Windows.Forms.Panel();
            this.panelSearch.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelSearch
            // 
            this.panelSearch.Controls.Add(this.textBoxXSearch);
            this.panelSearch.Controls.Add(this.panel1);
            this.panelSearch.Controls.Add(this.panel2);
            this.panelSearch.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelSearch.Location = new System.Drawing.Point(0, 0);
            this.panelSearch.Name = "panelSearch";
            this.panelSearch.Size = new System.Drawing.Size(307, 20);
            this.panelSearch.TabIndex = 1;
            // 
            // textBoxXSearch
            // 
            this.textBoxXSearch.Border.Class = "TextBoxBorder";
            this.textBoxXSearch.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.textBoxXSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxXSearch.Location = new System.Drawing.Point(0, 0);
            this.textBoxXSearch.Name = "textBoxXSearch";
            this.textBoxXSearch.Size = new System.Drawing.Size(257, 20);
            this.textBoxXSearch.TabIndex = 0;
            this.textBoxXSearch.WatermarkText = "Type search criteria";
            this.textBoxXSearch.TextChanged += new System.EventHandler(this.textBoxXSearch_TextChanged);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this.buttonXCollapse);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel1.Location = new System.Drawing.Point(257, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(25, 20);
            this.panel1.TabIndex = 5;
            // 
            // buttonXCollapse
            // 
            this.buttonXCollapse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCollapse.BackColor = System.Drawing.SystemColors.Window;
            this.buttonXCollapse.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.buttonXCollapse.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXCollapse.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonXCollapse.Location = new System.Drawing.Point(0, 0);
            this.buttonXCollapse.Name = "buttonXCollapse";
            this.buttonXCollapse.Shape = new DevComponents.DotNetBar.RoundRectangleShapeDescriptor(2);
            this.buttonXCollapse.Size = new System.Drawing.Size(23, 18);
            this.buttonXCollapse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCollapse.TabIndex = 5;
            this.buttonXCollapse.Text = "<<";
            this.buttonXCollapse.Click += new System.EventHandler(this.buttonXCollapse_Click);
            // 
            // panel2
            // 
            this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel2.Controls.Add(this.buttonXExpand);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel2.Location = new System.Drawing.Point(282, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(25, 20);
            this.panel2.TabIndex = 6;
            // 
            // buttonXExpand
            // 
            this.buttonXExpand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXExpand.BackColor = System.Drawing.SystemColors.Window;
            this.buttonXExpand.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.buttonXExpand.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonXExpand.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.buttonXExpand.Location = new System.Drawing.Point(0, 0);
            this.buttonXExpand.Name = "buttonXExpand";
            this.buttonXExpand.Shape = new DevComponents.DotNetBar.RoundRectangleShapeDescriptor(2);
            this.buttonXExpand.Size = new System.Drawing.Size(23, 18);
            this.buttonXExpand.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXExpand.TabIndex = 4;
            this.buttonXExpand.Text = ">>";
            this.buttonXExpand.Click += new System.EventHandler(this.buttonXExpand_Click);
            // 
            // panelTree
            // 
            this.panelTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelTree.Location = new System.Drawing.Point(0, 20);
            this.panelTree.Name = "panelTree";
            this.panelTree.Size = new System.Drawing.Size(307, 247);
            this.panelTree.TabIndex = 2;
            // 
            // NavigationControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panelTree);
            this.Controls.Add(this.panelSearch);
            this.Name = "NavigationControl";
            this.Size = new System.Drawing.Size(307, 267);
            this.panelSearch.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
