/*
 * Builds the main form's SandDock tool windows (find, navigation, layouts/views, messages, quick
 * connect, history, overview) on first use, each as an ExtendedDockWIndow hosting one user
 * control; later calls activate the existing window and refresh its control instead of rebuilding
 * it. After a control is added, DockControl_DockSituationChanged is called directly so floating
 * windows get a sizable, taskbar-visible form with an icon. Selection properties read the tree
 * from GetCurrentNavigationTree and expect node Tags to hold Guids; the move up/down handlers
 * reorder nodes and then write changed Sequence values through DataAccessor. A global key hook
 * maps Alt+arrows and Ctrl+Shift+Alt shortcuts to tab switching and window display, but only while
 * this process or one of its hosted windows is in the foreground.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using DevComponents.AdvTree;
using DevComponents.DotNetBar;

using TD.SandDock;

using CommonHelper;
using CloudAdminResources;
using CommonUIHelper;
using CloudAdminUI.DockControls;
using CloudAdminUI.Dialogs;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Access;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Access;
using CloudAdminCommon.Interfaces;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.Security;
using System.Runtime.InteropServices;
using CloudAdminCommon.Security;
using IFloatExtension = CloudAdminAPI.Interfaces.IFloatExtension;

namespace CloudAdminConsole
{
	public partial class MainForm : System.Windows.Forms.Form, IConnectionPanel, IDesktop
	{
		#region private methods
		/// <summary>
		/// Window and control are created in two separate null checks, so a window that already
		/// exists can still receive its control. The control gets the navigation tree only if that
		/// tree exists at this moment.
		/// </summary>
		private void CreateDockWinFind()
		{
			if (dockWinFind == null)
			{
				dockWinFind = new ExtendedDockWIndow();
				AllowAllDocking(dockWinFind, false);
				this.dockWinFind.Manager = sandDockManager1;
				this.dockWinFind.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
				this.dockWinFind.Guid = GUID_FIND_WINDOW;
				this.dockWinFind.TabImage = CloudAdminResources.Images.find16;
				this.dockWinFind.Text = CloudAdminConsole.Properties.Resources.FindDialog_Title;
			}
			else
				dockWinFind.Activate();

			if (m_FindControl == null)
			{
				m_FindControl = new CloudAdminUI.DockControls.FindControl();
				if (advTreeNavigation != null)
					m_FindControl.AdvTree = advTreeNavigation;
				m_FindControl.Dock = DockStyle.Fill;
				m_FindControl.FloatWindowIcon = CloudAdminResources.Icons.find;
				this.dockWinFind.Controls.Add(m_FindControl);
				// Applies the floating-form settings (border, taskbar, icon) right away, because
				// the window may already be floating when the control is added and no
				// situation-change event would fire for that.
				DockControl_DockSituationChanged(dockWinFind, null);
				// The close hook is attached only together with control creation, so dock_Closed
				// is subscribed once per window.
				AddCloseEvent(dockWinFind, m_FindControl);
			}
		}


		private void CreateDockWinNavigation()
		{
			if (dockWinNavigation == null)
			{
				dockWinNavigation = new ExtendedDockWIndow();
				AllowAllDocking(dockWinNavigation, false);
				this.dockWinNavigation.Manager = sandDockManager1;
				this.dockWinNavigation.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
				this.dockWinNavigation.Guid = GUID_NAVIGATION_WINDOW;
				this.dockWinNavigation.TabImage = CloudAdminResources.Images.earth16;
				// Removing "&" strips the menu accelerator marker so the tab title does not show
				// an ampersand.
				this.dockWinNavigation.Text = CloudAdminConsole.Properties.Resources.Command_Navigation.Replace("&", "");
				this.dockWinNavigation.Focus();
			}
			else
				dockWinNavigation.Activate();


			if (m_NavigationControl == null)
			{
				m_NavigationControl = new CloudAdminUI.DockControls.NavigationControl();
				if (advTreeNavigation != null)
					m_NavigationControl.AdvTree = advTreeNavigation;
				m_NavigationControl.Dock = DockStyle.Fill;
				m_NavigationControl.FloatWindowIcon = CloudAdminResources.Icons.earth;
				this.dockWinNavigation.Controls.Add(m_NavigationControl);
				DockControl_DockSituationChanged(dockWinNavigation, null);
			}

			// Runs on every call, so the current quick search setting is applied even when the
			// window and control already existed.
			OnChangeHideLiveSearch(ConfigDataAccessor.QuickSearchSettings.HideLiveSearch);
		}

		private void CreateDockWinLayoutsViews()
		{
			if (dockWinLayoutsViews == null)
			{
				dockWinLayoutsViews = new ExtendedDockWIndow();
				AllowAllDocking(dockWinLayoutsViews, false);
				this.dockWinLayoutsViews.Manager = sandDockManager1;
				this.dockWinLayoutsViews.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
				this.dockWinLayoutsViews.Guid = GUID_LAYOUTSVIEWS_WINDOW;
				this.dockWinLayoutsViews.TabImage = CloudAdminResources.Images.earth16;
				this.dockWinLayoutsViews.Text = CloudAdminConsole.Properties.Resources.Command_LayoutsViews.Replace("&", "");
				this.dockWinLayoutsViews.Focus();
			}
			else
				dockWinLayoutsViews.Activate();


			if (m_LayoutsViewsControl == null)
			{
				m_LayoutsViewsControl = new CloudAdminUI.DockControls.LayoutsViewsControl();
				if (this.advTreeNavigation != null)
					m_LayoutsViewsControl.AdvTree = advTreeLayoutsViews;
				m_LayoutsViewsControl.Dock = DockStyle.Fill;
				m_LayoutsViewsControl.FloatWindowIcon = CloudAdminResources.Icons.element_find;
				this.dockWinLayoutsViews.Controls.Add(m_LayoutsViewsControl);
				DockControl_DockSituationChanged(dockWinLayoutsViews, null);
			}
		}


		private void CreateDockWinMessages()
		{
			if (dockWinMessages == null)
			{
				dockWinMessages = new ExtendedDockWIndow();
				AllowAllDocking(dockWinMessages, false);
				this.dockWinMessages.Manager = sandDockManager1;
				this.dockWinMessages.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
				this.dockWinMessages.Guid = GUID_MESSAGES_WINDOW;
				this.dockWinMessages.TabImage = CloudAdminResources.Images.document_warning16;
				this.dockWinMessages.Text = CloudAdminConsole.Properties.Resources.MessagesDialog_Title;
			}
			else
				dockWinMessages.Activate();

			if (m_MessagesControl == null)
			{
				m_MessagesControl = new CloudAdminUI.DockControls.MessagesControl();
				m_MessagesControl.Dock = DockStyle.Fill;
				m_MessagesControl.FloatWindowIcon = CloudAdminResources.Icons.document_warning;
				this.dockWinMessages.Controls.Add(m_MessagesControl);
				DockControl_DockSituationChanged(dockWinMessages, null);
				AddCloseEvent(dockWinMessages, m_MessagesControl);
			}
			else
				m_MessagesControl.RefreshList();
		}


		private void CreateDockWinQuickConnect()
		{
			if (dockWinQuickConnect == null)
			{
				dockWinQuickConnect = new ExtendedDockWIndow();
				AllowAllDocking(dockWinQuickConnect, false);
				this.dockWinQuickConnect.Manager = sandDockManager1;
				// PersistState is set here and on the history and overview windows, but not on the
				// other tool windows.
				dockWinQuickConnect.PersistState = true;
				this.dockWinQuickConnect.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
				this.dockWinQuickConnect.Guid = GUID_QUICKCONNECT_WINDOW;
				this.dockWinQuickConnect.TabImage = CloudAdminResources.Images.magic_wand16;
				this.dockWinQuickConnect.Text = CloudAdminConsole.Properties.Resources.QuickConnectDialog_Title;
				this.dockWinQuickConnect.CloseOnEscapeWhenFloating = true;
			}
			else
				dockWinQuickConnect.Activate();

			if (m_QuickConnectControl == null)
			{
				m_QuickConnectControl = new CloudAdminUI.DockControls.QuickConnectControl();
				this.m_QuickConnectControl.Dock = System.Windows.Forms.DockStyle.Fill;
				m_QuickConnectControl.FloatWindowIcon = CloudAdminResources.Icons.magic_wand;
				// The form itself is passed as the IConnectionPanel the quick connect control
				// works through.
				this.m_QuickConnectControl.ConnectionPanel = this;
				this.dockWinQuickConnect.Controls.Add(this.m_QuickConnectControl);
				dockWinQuickConnect.FloatingSize = new System.Drawing.Size(340, 227);
				this.DockControl_DockSituationChanged(dockWinQuickConnect, null);
			}
			else
				m_QuickConnectControl.RefreshCreds();
		}


		private void CreateDockWinHistory()
		{
			if (dockWinHistory == null)
			{
				dockWinHistory = new ExtendedDockWIndow();
				AllowAllDocking(dockWinHistory, false);
				dockWinHistory.FloatingSize = new System.Drawing.Size(550, 400);
				dockWinHistory.PersistState = true;
				this.dockWinHistory.Location = new System.Drawing.Point(2, 24);
				this.dockWinHistory.Name = "dockWinHistory76";
				this.dockWinHistory.Manager = this.sandDockManager1;
				this.dockWinHistory.Size = new System.Drawing.Size(515, 318);
				this.dockWinHistory.BorderStyle = TD.SandDock.Rendering.BorderStyle.Flat;
				this.dockWinHistory.Guid = GUID_HISTORY_WINDOW;
				this.dockWinHistory.TabImage = CloudAdminResources.Images.history16;
				this.dockWinHistory.Text = CloudAdminConsole.Properties.Resources.HistoryDialog_Title;

			}
			else
				dockWinHistory.Activate();


			if (m_HistoryControl == null)
			{
				m_HistoryControl = new CloudAdminUI.DockControls.HistoryControl();
				m_HistoryControl.Dock = System.Windows.Forms.DockStyle.Fill;
				m_HistoryControl.FloatWindowIcon = CloudAdminResources.Icons.history;
				this.dockWinHistory.Controls.Add(this.m_HistoryControl);
				DockControl_DockSituationChanged(dockWinHistory, null);
				AddCloseEvent(dockWinHistory, m_HistoryControl);
			}
			else
				m_HistoryControl.RefreshData();
		}

		/// <summary>
		/// Only controls that implement IDockControlClose get a close notification; any other
		/// control is left without one.
		/// </summary>
		private void AddCloseEvent(DockControl dock, UserControl control)
		{
			if (control is IDockControlClose)
			{
				dock.Closed += new EventHandler(dock_Closed);
			}
		}

		/// <summary>
		/// Notifies the control at index 0, which is where each Create method adds the hosted
		/// control.
		/// </summary>
		private void dock_Closed(object sender, EventArgs e)
		{
			if (sender is DockControl)
			{
				DockControl dock = (DockControl)sender;
				if (dock.Controls[0] is IDockControlClose)
				{
					((IDockControlClose)dock.Controls[0]).DockControlClosing();
				}
			}
		}

		private void CreateDockWinOverview()
		{
			if (dockWinOverview == null)
			{
				dockWinOverview = new ExtendedDockWIndow();
				AllowAllDocking(dockWinOverview, false);
				dockWinOverview.FloatingSize = new System.Drawing.Size(550, 400);
				dockWinOverview.PersistState = true;
				this.dockWinOverview.Location = new System.Drawing.Point(2, 24);
				this.dockWinOverview.Name = "Overview";
				this.dockWinOverview.Manager = sandDockManager1;
				this.dockWinOverview.Size = new System.Drawing.Size(515, 318);
				this.dockWinOverview.TabIndex = 0;
				this.dockWinOverview.Guid = GUID_OVERVIEW_WINDOW;
				this.dockWinOverview.TabImage = CloudAdminResources.Images.plasma_tv16;
				this.dockWinOverview.Text = CloudAdminConsole.Properties.Resources.OverviewDocument_Title;
			}
			else
				dockWinOverview.Activate();

			if (m_OverviewControl == null)
			{
				m_OverviewControl = new CloudAdminUI.DockControls.OverviewControl();
				m_OverviewControl.Dock = DockStyle.Fill;
				m_OverviewControl.FloatWindowIcon = CloudAdminResources.Icons.plasma_tv;
				this.dockWinOverview.Controls.Add(m_OverviewControl);
				DockControl_DockSituationChanged(dockWinOverview, null);
			}

			// Runs on every show, so the connection manager re-initializes the overview document
			// with the same control each time.
			ConnectionManagerAccessor.ConnectionManager.InitOverviewDocument(m_OverviewControl);
		}

		/// <summary>
		/// Floating branch: AllowFloat is forced on, the floating form becomes sizable, shows in
		/// the taskbar and has no owner. Its icon comes from the hosted IFloatExtension control, or
		/// is built from TabImage when the window hosts no control; with no TabImage in that case
		/// the icon is left unchanged.
		/// </summary>
		private void DockControl_DockSituationChanged(object sender, EventArgs e)
		{
			if (((DockControl)sender).DockSituation == DockSituation.Floating)
			{
				DockControl dock = (DockControl)sender;
				System.Windows.Forms.Form frm = dock.GetFloatingForm();
				if (!dock.DockingRules.AllowFloat)
					dock.DockingRules.AllowFloat = true;
				if (frm != null)
				{
					frm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
					frm.ShowInTaskbar = true;
					frm.Owner = null;
					

					if (dock.Controls == null || dock.Controls.Count == 0)
					{
						if (dock.TabImage == null) return;
						System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(dock.TabImage);
						System.Drawing.Icon ico = System.Drawing.Icon.FromHandle(bmp.GetHicon());
						frm.Icon = ico;
					}
					else if (dock.Controls[0] is IFloatExtension)
						frm.Icon = ((IFloatExtension)dock.Controls[0]).FloatWindowIcon;
				}
			}
			else if (((DockControl)sender).DockSituation == DockSituation.Docked || ((DockControl)sender).DockSituation == DockSituation.Tabbed)
			{
				// With docking deactivated in settings, a window that is docked or tabbed loses
				// AllowFloat so it cannot be torn off again; the floating branch above switches it
				// back on if it is floating.
				if (ConfigDataAccessor.ConnectionSettings.DeactivateDocking)
				{
					DockControl dock = (DockControl)sender;
					if (dock.DockingRules.AllowFloat)
						dock.DockingRules.AllowFloat = false;
				}
			}
		}

		bool IsWindowInLayout(Guid guid)
		{
			// True when the Guid text occurs in the saved layout, compared without regard to case.
			return (sandDockManager1.GetLayout().ToLower().IndexOf(guid.ToString().ToLower()) > -1);
		}

		#endregion

		#region public methods

		/// <summary>
		/// Returns or sets the registered Guid of the selected item in the navigation control
		/// </summary>
		public Guid SelectedNodeId
		{
			// Returns Guid.Empty when there is no tree or no selection; the cast assumes the Tag
			// holds a Guid and throws otherwise.
			get
			{
				AdvTree navTree = GetCurrentNavigationTree();
				if (navTree == null) return Guid.Empty;
				if (navTree.SelectedNode == null) return Guid.Empty;
				return (Guid)navTree.SelectedNode.Tag;
			}
			// Looks the node up by id. An unknown id, or no tree, leaves the current selection
			// unchanged.
			set
			{
				AdvTree navTree = GetCurrentNavigationTree();
				if (navTree == null) return;
				Node foundNode = TreeHelper.GetNodeById(navTree.Nodes, value);
				if (foundNode != null)
				{
					navTree.SelectedNode = foundNode;
					foundNode.EnsureVisible();
				}
			}
		}

		/// <summary>
		/// Returns the instance of the navigation tree
		/// </summary>
		public AdvTree NavigationTree
		{
			get { return this.advTreeNavigation; }
		}

		public AdvTree LayoutsViewsTree
		{
			get{ return this.advTreeLayoutsViews; }
		}

		/// <summary>
		/// Return or sets the current node in the navigation tree 
		/// </summary>
		public Node SelectedNode
		{
			get
			{
				AdvTree navTree = GetCurrentNavigationTree();
				if (navTree == null) return null;
				return navTree.SelectedNode;
			}
			// Assigning null clears the selection; EnsureVisible runs only if a node is still
			// selected afterwards.
			set
			{
				AdvTree navTree = GetCurrentNavigationTree();
				if (navTree == null) return;
				navTree.SelectedNode = value;
				if (null != navTree.SelectedNode)
				{
					navTree.SelectedNode.EnsureVisible();
				}
			}
		}

		/// <summary>
		/// Return the nodes that are selected in the navigation tree 
		/// </summary>
		public NodeCollection SelectedNodes
		{
			get
			{
				AdvTree navTree = GetCurrentNavigationTree();
				if (navTree == null) return null;
				return navTree.SelectedNodes;
			}
		}

		/// <summary>
		/// Return the ids of the nodes that are selected in the navigation tree 
		/// </summary>
		public List<Guid> SelectedNodeIds
		{
			// Returns an empty list when there is no tree, unlike SelectedNodes, which returns
			// null.
			get
			{
				List<Guid> guids = new List<Guid>();
				AdvTree navTree = GetCurrentNavigationTree();
				if (navTree == null) return guids;
				foreach (Node aNode in navTree.SelectedNodes)
				{
					guids.Add((Guid)aNode.Tag);
				}
				return guids;
			}
		}

		#endregion

		private void toolStripMenuItemQuickConnect_Click(object sender, EventArgs e)
		{
			ShowQuickConnect();
		}


		/// <summary>
		/// Compares each child's stored Sequence with its current position and saves only the items
		/// that differ. For example, after swapping the nodes at positions 1 and 2, only those two
		/// items are written. The cast assumes the item behind the interface is a BaseItem.
		/// </summary>
		private void CheckChildNodesSequence(Node parentNode)
		{
			foreach (Node childNode in parentNode.Nodes)
			{
				IBaseItem childBaseItem = DataAccessor.BaseItemGet((Guid)childNode.Tag);
				if (childBaseItem.Sequence != childNode.Index)
				{
					((CloudAdminAPI.DataObjects.BaseItem)childBaseItem).Sequence = childNode.Index;
					DataAccessor.BaseItemSequenceSet(childBaseItem);
				}
			}
		}


		/// <summary>
		/// Same logic as CheckChildNodesSequence, applied to the tree's root collection, which has
		/// no parent node.
		/// </summary>
		private void CheckRootNodesSequence(NodeCollection rootNodes)
		{
			foreach (Node childNode in rootNodes)
			{
				IBaseItem childBaseItem = DataAccessor.BaseItemGet((Guid)childNode.Tag);
				if (childBaseItem.Sequence != childNode.Index)
				{
					((CloudAdminAPI.DataObjects.BaseItem)childBaseItem).Sequence = childNode.Index;
					DataAccessor.BaseItemSequenceSet(childBaseItem);
				}
			}
		}

		/// <summary>
		/// A node must be selected, because node.Parent is read without a null check. The last node
		/// returns unchanged. For a node at index 2 of 5: RemoveAt(2) shifts the former index 3
		/// node down to 2, and Insert(3) puts the moved node just after it.
		/// </summary>
		public void NodeMoveDown(object sender, System.EventArgs e)
		{
			Node node = SelectedNode;
			Node parentNode = node.Parent;
			int idx = node.Index;
			NodeCollection coll = null;
			if (parentNode == null) coll = GetCurrentNavigationTree().Nodes;
			else coll = parentNode.Nodes;

			if (idx == coll.Count - 1)
				return;

			coll.RemoveAt(idx);
			coll.Insert(idx + 1, node);
			// Reselects the moved node through the SelectedNode setter, which also scrolls it into
			// view, before the new order is saved.
			SelectedNode = node;

			if (parentNode == null)
				CheckRootNodesSequence(coll);
			else
				CheckChildNodesSequence(parentNode);
		}

		/// <summary>
		/// Mirror of NodeMoveDown, where the first node returns unchanged. For a node at index 2:
		/// RemoveAt(2), then Insert(1) places it before the node that was at index 1.
		/// </summary>
		public void NodeMoveUp(object sender, System.EventArgs e)
		{
			Node node = SelectedNode;
			Node parentNode = node.Parent;
			int idx = node.Index;
			NodeCollection coll = null;
			if (parentNode == null) coll = GetCurrentNavigationTree().Nodes;
			else coll = parentNode.Nodes;

			if (idx == 0)
				return;

			coll.RemoveAt(idx);
			coll.Insert(idx - 1, node);
			SelectedNode = node;

			if (parentNode == null)
				CheckRootNodesSequence(coll);
			else
				CheckChildNodesSequence(parentNode);
		}

		/// <summary>
		/// The tree is reloaded only when the import wizard closes with OK.
		/// </summary>
		private void commandImport_Executed(object sender, EventArgs e)
		{
			ImportWizard dialog = new ImportWizard();
			DialogResult result = dialog.ShowDialog();
			if (result == DialogResult.OK)
				RefreshTree();
		}

		private void commandExport_Executed(object sender, EventArgs e)
		{
			ExportWizard dialog = new ExportWizard();
			DialogResult result = dialog.ShowDialog();
		}

		private void buttonItemPortableVersion_Click(object sender, EventArgs e)
		{
			PortableVersionDialog dialog = new PortableVersionDialog();
			DialogResult result = dialog.ShowDialog();
		}

		/// <summary>
		/// Maps the foreground window to its owning process id. GetProcessById throws if that
		/// process no longer exists; IsVrdOrSubWindowActive catches that.
		/// </summary>
		private System.Diagnostics.Process GetActiveProcess()
		{
			int proccessID;
			GetWindowThreadProcessId(GetForegroundWindow(), out proccessID);
			return System.Diagnostics.Process.GetProcessById(proccessID);
		}

		/// <summary>
		/// Returns true when the foreground window belongs to this process. Otherwise it checks
		/// each dock window's first child: a ConnectionControl is checked through PlugInAccessor,
		/// and an ExternalAppControl by its process id. Any exception while getting the processes
		/// is logged as an error message and the result is false.
		/// </summary>
		private bool IsVrdOrSubWindowActive()
		{
			System.Diagnostics.Process proc = null;
			try
			{
				System.Diagnostics.Process currentProcess = System.Diagnostics.Process.GetCurrentProcess();
				proc = GetActiveProcess();
				if (currentProcess.Id == proc.Id)
				{
					return true;
				}

			}
			catch(Exception ex)
			{
				MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, ex.Message, ex);
				return false;
			}

			foreach (DockControl dockControl in this.sandDockManager1.GetDockControls())
			{
				// Dock windows that host no control are skipped, so indexing Controls[0] is safe.
				if (dockControl.Controls.Count <= 0) continue;
				Control dockChild = dockControl.Controls[0];
				if (dockChild.GetType() == typeof(ConnectionControl))
				{
					if (PlugInAccessor.CheckClientControlForKnwonType(dockChild, proc.Id))
						return true;
				}
				else if (dockChild.GetType() == typeof(ExternalAppControl))
				{
					if (((ExternalAppControl)dockChild).ExtAppProcess.Id == proc.Id)
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Wraps around at either end. With three tabs and index 2 selected, forward returns index
		/// 0; backward from index 0 returns index 2. Returns null when the selected control is not
		/// among the layout's controls or there are none.
		/// </summary>
		private DockControl FindNextOrPreviousTab(bool prev)
		{
			// Returns null if no tabbed document is active.
			if (sandDockManager1.ActiveTabbedDocument == null)
				return null;
			ControlLayoutSystem lsys = sandDockManager1.ActiveTabbedDocument.LayoutSystem;
			ControlLayoutSystem.DockControlCollection dcs = lsys.Controls;
			DockControl dc = lsys.SelectedControl;
			if (dcs.Count > 0)
			{
				if (!prev)
				{
					for (int i = 0; i < dcs.Count; i++)
					{
						if (dcs[i] == dc)
						{
							if (i < dcs.Count - 1)
								return dcs[i + 1];
							else
								return dcs[0];
						}
					}
				}
				else
				{
					for (int i = dcs.Count - 1; i >= 0; i--)
					{
						if (dcs[i] == dc)
						{
							if (i > 0)
								return dcs[i - 1];
							else
								return dcs[dcs.Count - 1];
						}
					}
				}
			}
			return null;
		}
		private DockControl FindNextTab()
		{
			return FindNextOrPreviousTab(false);
		}
		private DockControl FindPreviousTab()
		{
			return FindNextOrPreviousTab(true);
		}

		/// <summary>
		/// The global hook reports keys pressed in any application, so shortcuts act only while
		/// IsVrdOrSubWindowActive is true. The tab target is picked first, the Ctrl+Shift+Alt
		/// shortcuts are checked on their own, and the tab is activated last.
		/// </summary>
		void HookManager_KeyDown(object sender, KeyEventArgs e)
		{
			if (IsVrdOrSubWindowActive())
			{
				DockControl nextTab = null;
				if (e.KeyCode == Keys.Right && e.Alt)
				{
					nextTab = FindNextTab();
				}
				else if (e.KeyCode == Keys.Left && e.Alt)
				{
					nextTab = FindPreviousTab();
				}
				if (e.KeyCode == Keys.Q && e.Control && e.Shift && e.Alt)
				{
					ShowQuickConnect();
				}
				else if (e.KeyCode == Keys.O && e.Control && e.Shift && e.Alt)
				{
					ShowOverview();
				}
				else if (e.KeyCode == Keys.N && e.Control && e.Shift && e.Alt)
				{
					ShowNavigation();
				}
				else if (e.KeyCode == Keys.F && e.Control && e.Shift && e.Alt)
				{
					ShowFindItems();
				}
				else if (e.KeyCode == Keys.H && e.Control && e.Shift && e.Alt)
				{
					ShowHistory();
				}
				else if (e.KeyCode == Keys.K && e.Control && e.Shift && e.Alt)
				{
					ShowComponentsCheck();
				}
				else if (e.KeyCode == Keys.M && e.Control && e.Shift && e.Alt)
				{
					ShowMessages();
				}
				
				if (nextTab != null)
					nextTab.Activate();
			}
		}

		/// <summary>
		/// Removal with a new delegate works because delegates compare equal by target and method.
		/// Each call with true adds another subscription, so the handler would run once per extra
		/// call.
		/// </summary>
		public void OnChangeHookManager(bool on)
		{
			if (on)
				CommonUIHelper.UserActivityMonitor.HookManager.KeyDown += new KeyEventHandler(HookManager_KeyDown);
			else
				CommonUIHelper.UserActivityMonitor.HookManager.KeyDown -= new KeyEventHandler(HookManager_KeyDown);

		}
		public void OnChangeSysTrayIcon(SysTrayIconNotificationTypes sysTrayIcon)
		{
		}

		/// <summary>
		/// Has no effect until the navigation control exists; CreateDockWinNavigation applies the
		/// stored setting once it creates the control.
		/// </summary>
		public void OnChangeHideLiveSearch(bool hide)
		{
			if (m_NavigationControl != null)
			{
				m_NavigationControl.HideLiveSearch = hide;
			}
		}
		/// <summary>
		/// Applies the style globally, then refreshes the three bars so they repaint with it.
		/// </summary>
		public void OnChangeColorStyle(eStyle style)
		{
			StyleManager.ChangeStyle(style, System.Drawing.Color.Empty);

			this.barMenu.Refresh();
			this.barToolbar.Refresh();
			this.barAdministration.Refresh();
		}

		public void OnChangeNavigationFont(System.Drawing.Font font)
		{
			advTreeNavigation.Font = font;
			advTreeNavigation.Refresh();
		}

		public void OnChangeNavigationAntiAlias(bool on)
		{
			advTreeNavigation.AntiAlias = on;
			advTreeNavigation.Refresh();
		}

		public void OnChangeStatusBar(bool hide)
		{
			statusStrip1.Visible = !hide;
		}

		/// <summary>
		/// The environment is re-initialized only when the migration wizard closes with OK.
		/// </summary>
		private void buttonItemUpgrade_Click(object sender, EventArgs e)
		{
			UpgradeHelper2012.MigrationWizard dlg = new UpgradeHelper2012.MigrationWizard();
			if (dlg.ShowDialog() == DialogResult.OK)
			{
				InitializeCurrentEnvironment();
			}
		}

		/// <summary>
		/// With no messages control yet, the window is opened only if the layout settings ask for
		/// status messages in a window; otherwise the existing list is refreshed.
		/// </summary>
		public void RefreshMessages()
		{
			if (m_MessagesControl == null)
			{
				if (ConfigDataAccessor.LayoutSettings.ShowStatusMessagesInWindow)
				{
					this.ShowMessages();
				}
			}
			else
				m_MessagesControl.RefreshList();
		}

		/// <summary>
		/// Shows a wait cursor for the whole switch. Users needs online mode plus the user accounts
		/// permission; Security also needs permissions to be activated in settings.
		/// </summary>
		public void SwitchOfflineMode(bool offline)
		{
			Cursor = Cursors.WaitCursor;
			toolStripDropDownButtonOffline.Alignment = ToolStripItemAlignment.Right;
			toolStripDropDownButtonOffline.Visible = offline;

			buttonItemAssignedSecurityGroups.Enabled = (!offline);
			buttonItemUsers.Enabled = (!offline && DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.UserAccountsAdmin));
			buttonItemSecurity.Enabled = (!offline && DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.SecurityGroupsAdmin) && ConfigDataAccessor.PermissionsSettings.ActivatePermissions);
			if (offline)
			{
				commandOffline.Text = CloudAdminConsole.Properties.Resources.Command_SwitchToOnline;
				buttonItemLoginType.Enabled = false;
				buttonItemUpgrade.Enabled = false;
				commandImport.Enabled = false;
            }
            else
            {
				commandOffline.Text = CloudAdminConsole.Properties.Resources.Command_SwitchToOffline;

				// Going online applies global security, saves offline changes and reloads the
				// tree. If offline changes still exist, the sync dialog is offered, and on OK the
				// cache is cleared and the tree reloaded again.
				SetGlobalSecurity();
				DataAccessor.SaveOfflineChanges();
				RefreshTree();

				if (DataAccessor.OfflineChangesExists())
				{
					OfflineSync dlg = new OfflineSync();
					if (dlg.ShowDialog() == DialogResult.OK)
					{
						DataAccessor.ClearCache();
						RefreshTree();
					}
				}
			}

			// The tooltip follows the command text just set, without the accelerator ampersand.
			buttonItemOffline2.Tooltip = commandOffline.Text.Replace("&", String.Empty);
			Cursor = Cursors.Default;
		}
     }
}
