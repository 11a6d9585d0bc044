/*
 * Filters a navigation tree that is handed in from outside, using the search text, an optional
 * view definition and configured search folders. Typing restarts a timer, and its tick runs
 * ExecuteSearch. SetFind, the clear button, view changes and CheckFilterAfterRefresh also call
 * ExecuteSearch directly. Filtering only sets Visible on existing nodes, expands them and scrolls;
 * it never adds or removes nodes. m_ViewProps holds the parsed view and is read by every search.
 * While the search box has focus, the desktop delete shortcut is switched off.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using DevComponents.AdvTree;
using CloudAdminResources;
using CloudAdminUI.Properties;
using static CloudAdminAPI.Access.DesktopAccessor;

namespace CloudAdminUI.DockControls
{
  public partial class NavigationControl : UserControl, CloudAdminAPI.Interfaces.IFloatExtension
  {
    #region member
    private Icon m_Icon = null;
    /// <summary>
    /// Set once through the AdvTree setter. ExecuteSearch and the expand/collapse handlers
    /// dereference it, so the tree must be assigned before they run.
    /// </summary>
    private AdvTree m_NavTree = null;
    /// <summary>
    /// Debounce timer: each keystroke restarts it, and each tick stops it and runs one search.
    /// </summary>
    private Timer m_Timer = null;
    /// <summary>
    /// Parsed view definition, or null when no view is active. With null, no include or exclude
    /// folders apply.
    /// </summary>
    private ViewProperties m_ViewProps = null;
    #endregion

    public NavigationControl()
    {
      InitializeComponent();

      LocalizeControls();

      this.HelpRequested += new HelpEventHandler(NavigationControl_HelpRequested);

      textBoxXSearch.GotFocus += new EventHandler(textBoxXSearch_GotFocus);
      textBoxXSearch.Enter += new EventHandler(textBoxXSearch_Enter);
      textBoxXSearch.Leave += new EventHandler(textBoxXSearch_Leave);

      m_Timer = new Timer();
      // The interval is only taken from the settings when it is positive; otherwise the timer
      // keeps its default.
      if (ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout > 0)
        m_Timer.Interval = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;
      m_Timer.Tick += new EventHandler(m_Timer_Tick);

      CustomizeButtons();
    }

    public void SetActiveWorkingProfile(string name)
    {
      // The panel is hidden for a null or empty name, but the label text is still formatted.
      panelWorkingProfile.Visible = !string.IsNullOrEmpty(name);
      labelActiveWorkingProfile.Text = string.Format(CloudAdminUI.Properties.Resources.WorkingProfiles_ActiveWP, name);
    }

    /// <summary>
    /// Reapplies the current filter at once, bypassing the timer; an empty search box skips it.
    /// </summary>
    public void CheckFilterAfterRefresh()
    {
      if (textBoxXSearch.Text.Length > 0)
        this.m_Timer_Tick(null, null);
    }

    private void textBoxXSearch_Enter(object sender, EventArgs e)
    {
      if (!string.IsNullOrEmpty(textBoxXSearch.Text))
        textBoxXSearch.Select(0, textBoxXSearch.Text.Length);
    }

    /// <summary>
    /// Stops the timer first so each pause in typing yields one search. CheckFilterAfterRefresh
    /// calls this with null arguments.
    /// </summary>
    private void m_Timer_Tick(object sender, EventArgs e)
    {
      if (this.m_Timer.Enabled)
        this.m_Timer.Stop();
      ExecuteSearch();
    }

    /// <summary>
    /// Hides the node and its whole subtree, so include or search folders can then reveal only
    /// their own branches.
    /// </summary>
    private void HideNodeChilds(Node node)
    {
      node.Visible = false;
      if (node.Nodes != null)
      {
        foreach (Node child in node.Nodes)
        {
          HideNodeChilds(child);
        }
      }
    }

    /// <summary>
    /// Makes every ancestor up to the root visible, so a revealed node is not left under a hidden
    /// parent.
    /// </summary>
    private void ShowParentNodes(Node node)
    {
      if (node.Parent != null)
      {
        node.Parent.Visible = true;
        ShowParentNodes(node.Parent);
      }
    }

    public void SetFind(String findPattern)
    {
      this.textBoxXSearch.Text = findPattern;
      ExecuteSearch();
    }

    /// <summary>
    /// Chooses one of three modes in order: a view with include folders, then configured search
    /// folders when there is text, then a plain check of each root node. For example, a view with
    /// include row A and exclude row B hides the whole tree, then shows A if it passes the check
    /// (with B passed as excluded), plus A's ancestors.
    /// </summary>
    private void ExecuteSearch()
    {
      // Stays null without a view, and collects exclude nodes for whichever mode runs. Rows whose
      // id is not found in the tree are skipped.
      List<Node> excludeFolders = null;
      if ((m_ViewProps != null) && m_ViewProps.ContainsExcludeFolder)
      {
        excludeFolders = new List<Node>();
        foreach (ViewRowData row in m_ViewProps.ViewRows)
        {
          if (row.RowType == ViewRowType.ExcludeFolder)
          {
            Node node = TreeHelper.GetNodeById(m_NavTree.Nodes, row.Id);
            if (node != null)
            {
              excludeFolders.Add(node);
            }
          }
        }
      }

      if ((m_ViewProps != null) && m_ViewProps.ContainsIncludeFolder)
      {

        List<Node> includeFolders = new List<Node>();
        foreach (ViewRowData row in m_ViewProps.ViewRows)
        {
          if (row.RowType == ViewRowType.IncludeFolder)
          {
            Node node = TreeHelper.GetNodeById(m_NavTree.Nodes, row.Id);
            if (node != null)
            {
              includeFolders.Add(node);
            }
          }
        }

        // HIDE ALL
        foreach (Node node in m_NavTree.Nodes)
        {
          HideNodeChilds(node);
        }

        // THEN SHOW INCLUDED FOLDERS
        foreach (Node node in includeFolders)
        {
          node.Visible = TreeHelper.CheckNodeVisibleBySearch(node, textBoxXSearch.Text.Trim(), ConfigDataAccessor.QuickSearchSettings.ExtendNavigationSearch, ConfigDataAccessor.QuickSearchSettings.UseRegEx, m_ViewProps, excludeFolders, true, false);
          if (node.Visible)
            ShowParentNodes(node);
        }
      }
      else if ((ConfigDataAccessor.QuickSearchSettings.SearchFolders.Count > 0) && (!string.IsNullOrEmpty(textBoxXSearch.Text)))
      {
        List<Node> searchFolders = new List<Node>();
        foreach (Guid guid in ConfigDataAccessor.QuickSearchSettings.SearchFolders)
        {
          Node node = TreeHelper.GetNodeById(m_NavTree.Nodes, guid);
          if (node != null)
          {
            searchFolders.Add(node);
          }
        }

        foreach (Node node in m_NavTree.Nodes)
        {
          HideNodeChilds(node);
        }

        foreach (Node node in searchFolders)
        {
          node.Visible = TreeHelper.CheckNodeVisibleBySearch(node, textBoxXSearch.Text.Trim(), ConfigDataAccessor.QuickSearchSettings.ExtendNavigationSearch, ConfigDataAccessor.QuickSearchSettings.UseRegEx, m_ViewProps, excludeFolders, true, false);
          if (node.Visible)
            ShowParentNodes(node);
        }

      }
      else
      {
        // Only root nodes are assigned here; how deeper nodes are handled is left to the helper.
        for (int i = 0; i < m_NavTree.Nodes.Count; i++)
        {
          Node node = m_NavTree.Nodes[i];
          node.Visible = TreeHelper.CheckNodeVisibleBySearch(node, textBoxXSearch.Text.Trim(), ConfigDataAccessor.QuickSearchSettings.ExtendNavigationSearch, ConfigDataAccessor.QuickSearchSettings.UseRegEx, m_ViewProps, excludeFolders, false, false);
        }
      }

      // While filtering, every visible node is expanded so matches show without manual expanding.
      if (!string.IsNullOrEmpty(textBoxXSearch.Text))
      {
        foreach (Node node in m_NavTree.Nodes)
        {
          EnsureChildsVisible(node);
        }
      }

      // Keeps the selection in view, or scrolls to the first visible root if the filter hid the
      // selection.
      if (m_NavTree.SelectedNode != null)
      {
        if (m_NavTree.SelectedNode.Visible)
          m_NavTree.SelectedNode.EnsureVisible();
        else
          EnsureFirstVisibe(m_NavTree.Nodes);
      }

      m_NavTree.Refresh();
    }

    /// <summary>
    /// Recurses into hidden nodes too, but expands only the visible ones.
    /// </summary>
    private void EnsureChildsVisible(Node node)
    {
      if (node.Visible)
        node.Expand();
      foreach (Node child in node.Nodes)
      {
        EnsureChildsVisible(child);
      }
    }

    /// <summary>
    /// Scans the given level only and stops at the first visible node.
    /// </summary>
    private void EnsureFirstVisibe(NodeCollection nodes)
    {
      foreach (Node node in nodes)
      {
        if (node.Visible)
        {
          node.EnsureVisible();
          break;
        }
      }
    }

    /// <summary>
    /// Restores the delete shortcut switched off in textBoxXSearch_GotFocus.
    /// </summary>
    private void textBoxXSearch_Leave(object sender, EventArgs e)
    {
      DesktopInterface.SetDelShortcut(true);
    }

    void textBoxXSearch_GotFocus(object sender, EventArgs e)
    {
      // otherwise there would be an delete shortcut on node
      DesktopInterface.SetDelShortcut(false);
    }

    /// <summary>
    /// Write-only. Hiding clears the text, which raises TextChanged and so schedules a search.
    /// </summary>
    public bool HideLiveSearch
    {
      set
      {
        panelSearch.Visible = !value;
        if (value)
        {
          textBoxXSearch.Text = string.Empty;
        }
      }
    }

    /// <summary>
    /// The view panel is shown first. An empty string or a failed parse falls back to ResetView,
    /// which hides the panel again.
    /// </summary>
    public void SetActiveView(string displayText, string xmlData)
    {
      panelView.Visible = true;

      if (string.IsNullOrEmpty(xmlData))
      {
        ResetView();
        return;
      }

      m_ViewProps = (ViewProperties)CommonHelper.Helper.SerializerFunctions.GetObjectFromXmlString(typeof(ViewProperties), xmlData);

      if (m_ViewProps == null)
      {
        ResetView();
      }

      textBoxXViewName.Text = displayText;

      ExecuteSearch();
    }

    private void ResetView()
    {
      panelView.Visible = false;
      m_ViewProps = null;
      ExecuteSearch();
    }

    void NavigationControl_HelpRequested(object sender, HelpEventArgs hlpevent)
    {
      HelpFileCaller.OpenHelpTopic(HelpTopicIds.ffd0f468_852a_4775_91ad_8520816cf70a);
    }

    /// <summary>
    /// Write-only. Only the first tree is taken; later assignments are ignored while panelTree
    /// holds a control.
    /// </summary>
    public DevComponents.AdvTree.AdvTree AdvTree
    {
      set
      {
        if (panelTree.Controls.Count == 0)
        {
          panelTree.Controls.Add(value);
          m_NavTree = value;
        }
      }
    }

    /// <summary>
    /// Public so that changed quick-search settings can be reapplied to the button panels.
    /// </summary>
    public void CustomizeButtons()
    {
      bool showCollapseButtons = ConfigDataAccessor.QuickSearchSettings.ShowCollapseButtons;
      this.panel1.Visible = showCollapseButtons;
      this.panel2.Visible = showCollapseButtons;
      this.panel3.Visible = ConfigDataAccessor.QuickSearchSettings.ShowRemoveButton;
    }

    private void LocalizeControls()
    {
      textBoxXSearch.WatermarkText = CloudAdminResources.Resources.Watermark_Search;
      buttonXCollapse.Tooltip = CloudAdminUI.Properties.Resources.Navigation_CollapseAll;
      buttonXExpand.Tooltip = CloudAdminUI.Properties.Resources.Navigation_ExpandAll;
      buttonXRemoveSearch.Tooltip = CloudAdminUI.Properties.Resources.Navigation_RemoveSearch;

      pictureBoxView.Image = Images.window_view16;
    }

    #region IFloatExtension Member

    public Icon FloatWindowIcon
    {
      get
      {
        return m_Icon;
      }
      set
      {
        m_Icon = value;
      }
    }

    #endregion

    /// <summary>
    /// Ignored until a tree is assigned. Setting Enabled already starts the timer, so a tick
    /// follows even when the configured timeout is not positive; the last assigned interval is then
    /// used.
    /// </summary>
    private void textBoxXSearch_TextChanged(object sender, EventArgs e)
    {
      if (m_NavTree == null)
        return;

      if (this.m_Timer.Enabled)
        this.m_Timer.Stop();
      this.m_Timer.Enabled = true;
      int searchBufferExpireTimeout = ConfigDataAccessor.QuickSearchSettings.SearchBufferExpireTimeout;
      if (searchBufferExpireTimeout > 0)
      {
        this.m_Timer.Interval = searchBufferExpireTimeout;
        this.m_Timer.Start();
      }
    }

    /// <summary>
    /// Collapses only the selected nodes that are currently visible.
    /// </summary>
    private void buttonXCollapse_Click(object sender, EventArgs e)
    {
      if (m_NavTree.SelectedNodes != null)
      {
        foreach (Node node in m_NavTree.SelectedNodes)
        {
          if (node.IsVisible)
            node.CollapseAll();
        }
      }
    }

    /// <summary>
    /// Expand opens the node itself, and ExpandAll opens its descendants.
    /// </summary>
    private void buttonXExpand_Click(object sender, EventArgs e)
    {
      if (m_NavTree.SelectedNodes != null)
      {
        foreach (Node node in m_NavTree.SelectedNodes)
        {
          node.Expand();
          node.ExpandAll();
        }
      }
    }

    /// <summary>
    /// Clearing the text also starts the timer through TextChanged. The direct call makes the tree
    /// update at once, and focus returns for new input.
    /// </summary>
    private void buttonXRemoveSearch_Click(object sender, EventArgs e)
    {
      this.textBoxXSearch.Text = string.Empty;
      ExecuteSearch();
      textBoxXSearch.Focus();
    }

    /// <summary>
    /// Drops the view so the next filter runs without include or exclude folders.
    /// </summary>
    private void buttonRemoveView_Click(object sender, EventArgs e)
    {
      ResetView();
    }
  }
}
