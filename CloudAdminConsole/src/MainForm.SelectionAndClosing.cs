/*
 * Wires the main window's event handlers once, keeps the toolbar and context commands in step with
 * the selected tree node, and takes the current environment down when the window closes.
 * AddMainFormEvents attaches both trees, the ribbon buttons, the tray icon, the rotation timer and
 * the session watcher to shared handlers, guarded by m_AddEventsForMainForm.
 * advTree1_SelectionChanged recomputes the commands' Enabled state from the selected item, its
 * node type's child relations, permission idents and the clipboard, and IsDeleteAllowed repeats
 * the delete part of that check. MainForm_FormClosing calls CloseCurrentEnvironment, which saves
 * layout and tree state, asks about open connections and can make the form cancel the close.
 * ReadRestoreConnections turns the connection list saved at close into m_RestoreConnections.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Resources;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using CloudAdminAPI;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminAPI.User;
using CloudAdminCommon;
using CloudAdminCommon.Access;
using CloudAdminCommon.Config;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;
using CloudAdminCommon.Security;
using CloudAdminConsole.Properties;
using CloudAdminUI;
using CloudAdminUI.DockControls;
using CommonHelper;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using TD.SandDock;
using DataObjects = CloudAdminCommon.DataObjects;

namespace CloudAdminConsole
{
	/// <summary>
	/// Hauptfenster.
	/// </summary>
	/// <seealso cref="System.Windows.Forms.Form" />
	/// <seealso cref="CloudAdminCommon.Interfaces.IConnectionPanel" />
	/// <seealso cref="CloudAdminAPI.Interfaces.IDesktop" />
	public partial class MainForm : Form, IConnectionPanel, IDesktop
	{
		/// <summary>
		/// Fügt die Events für das Mainform hinzu.
		/// </summary>
		private void AddMainFormEvents()
		{
			#region Events

			// The flag is cleared on first entry, so later calls attach nothing; without it each
			// call would add another subscription and every handler would run once per call made.
			if (m_AddEventsForMainForm)
			{
				m_AddEventsForMainForm = false;

				#region mainform

				// Both trees share one set of handlers, and the handlers shown here read
				// SelectedNode instead of their sender argument.
				advTreeNavigation.SelectionChanged += advTree1_SelectionChanged;
				advTreeLayoutsViews.SelectionChanged += advTree1_SelectionChanged;

				advTreeNavigation.BeforeCellEdit += advTree1_BeforeCellEdit;
				advTreeLayoutsViews.BeforeCellEdit += advTree1_BeforeCellEdit;

				advTreeNavigation.CellEditEnding += advTree1_CellEditEnding;
				advTreeLayoutsViews.CellEditEnding += advTree1_CellEditEnding;

				advTreeNavigation.AfterNodeSelect += advTree1_AfterNodeSelect;
				advTreeLayoutsViews.AfterNodeSelect += advTree1_AfterNodeSelect;

				advTreeNavigation.BeforeNodeSelect += advTree1_BeforeNodeSelect;
				advTreeLayoutsViews.BeforeNodeSelect += advTree1_BeforeNodeSelect;

				// Runs the selection logic once with null arguments so the commands match the
				// current selection before the user changes anything; the handler ignores sender
				// and e.
				advTree1_SelectionChanged(null, null);

				buttonItemStandardEdit.PopupOpen += buttonItemStandardEdit_PopupOpen;
				buttonItemStandardEdit.PopupFinalized += buttonItemStandardEdit_PopupFinalized;

				// The tray icon's context menu gets its own Opening handler, and a double click on
				// the icon has its own handler.
				notifyIcon1.ContextMenuStrip.Opening += ContextMenuStrip_Opening;
				notifyIcon1.DoubleClick += notifyIcon1_DoubleClick;

				buttonItemMultiEdit.Click += buttonItemMultiEdit_Click;
				buttonItemContextMultiEdit.Click += buttonItemContextMultiEdit_Click;

				Resize += MainForm_Resize;

				#endregion

				#region drag & drop

				advTreeNavigation.BeforeNodeDragStart += advTree1_BeforeNodeDragStart;
				advTreeLayoutsViews.BeforeNodeDragStart += advTree1_BeforeNodeDragStart;

				advTreeNavigation.DragDrop += advTree1_DragDrop;
				advTreeLayoutsViews.DragDrop += advTree1_DragDrop;

				advTreeNavigation.NodeDragFeedback += advTree1_NodeDragFeedback;
				advTreeLayoutsViews.NodeDragFeedback += advTree1_NodeDragFeedback;

				advTreeNavigation.BeforeNodeDrop += advTree1_BeforeNodeDrop;
				advTreeLayoutsViews.BeforeNodeDrop += advTree1_BeforeNodeDrop;

				advTreeNavigation.AfterNodeDrop += advTree1_AfterNodeDrop;
				advTreeLayoutsViews.AfterNodeDrop += advTree1_AfterNodeDrop;

				advTreeNavigation.DoubleClick += advTree1_DoubleClick;
				advTreeLayoutsViews.DoubleClick += advTree1_DoubleClick;

				advTreeNavigation.KeyDown += advTree1_KeyDown;
				advTreeLayoutsViews.KeyDown += advTree1_KeyDown;

				advTree1_SelectionChanged(null, null);

				#endregion

				#region commands

				buttonItemToolbarNavigation.PopupOpen += buttonItemToolbarNavigation_PopupOpen;
				buttonItemToolbarFavorites.PopupOpen += buttonItemToolbarFavorites_PopupOpen;

				buttonItemContextRename.Click += buttonItemContextRename_Click;
				buttonItemContextDelete.Click += buttonItemContextDelete_Click;
				buttonItemContextCut.Click += buttonItemContextCut_Click;
				buttonItemContextCopy.Click += buttonItemContextCopy_Click;
				buttonItemContextPaste.Click += buttonItemContextPaste_Click;
				buttonItemContextExport.Click += buttonItemContextExport_Click;
				buttonItemContextImport.Click += buttonItemContextImport_Click;
				buttonItemContextProperties.Click += buttonItemContextProperties_Click;

				// The four rotation interval buttons share one Click handler.
				buttonItemRotate1Sec.Click += buttonItemRotateSec_Click;
				buttonItemRotate2Sec.Click += buttonItemRotateSec_Click;
				buttonItemRotate5Sec.Click += buttonItemRotateSec_Click;
				buttonItemRotate10Sec.Click += buttonItemRotateSec_Click;

				#endregion

				#region keyboard events

				KeyDown += MainForm_KeyDown;

				#endregion

				#region timer

				timerRotateWindows.Tick += timerRotateWindows_Tick;

				#endregion

				#region sitzungswatcher 

				// Subscribing before StartWatching means list changes raised as soon as watching
				// begins already reach SessionListChanged.
				SessionWatcher.Instance.SessionListChanged += SessionListChanged;
				SessionWatcher.Instance.StartWatching();

				#endregion

				#region CheckForUpdate

				CheckForUpdate();

				#endregion

				#region extended shortcuts

				// The global keyboard hook is only installed when extended shortcuts are switched
				// on; otherwise HookManager_KeyDown is never attached.
				if (ConfigDataAccessor.ApplicationSettings.ExtendedShortcuts)
				{
					CommonUIHelper.UserActivityMonitor.HookManager.KeyDown += HookManager_KeyDown;
				}

				#endregion

				#region ApplicationActivated

				ApplicationActivated += MainForm_ApplicationActivated;

				#endregion
			}

			#endregion
		}

		/// <summary>
		/// Anwendung wurde aktiviert.
		/// </summary>
		private void MainForm_ApplicationActivated(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Mainform KeyDown.
		/// </summary>
		private void MainForm_KeyDown(object sender, KeyEventArgs e)
		{
		}

		/// <summary>
		/// Aktuelle Umgebung initialisieren.
		/// </summary>
		private void InitializeCurrentEnvironment()
		{
			// Both are set: the form's Cursor for the mouse over the form, and Cursor.Current so
			// the wait cursor shows at once.
			Cursor = Cursors.WaitCursor;
			Cursor.Current = Cursors.WaitCursor;

			// The cache is cleared before the worker starts, so the background load does not see
			// items cached from earlier.
			DataAccessor.ClearCache();

			//Arbeitslast im Hintergrund laden.
			backgroundWorkerInitEnvironment.RunWorkerAsync(Thread.CurrentThread.CurrentUICulture);
		}

		/// <summary>
		/// Aktuelle Umgebung schließen
		/// </summary>
		private bool CloseCurrentEnvironment()
		{
			// With no environment loaded, closing succeeds at once and settings, connections and
			// plug-ins are left untouched.
			if (!CurrentEnvironmentLoaded)
			{
				return true;
			}

			// Reset to the default cursor near the end whatever result is returned.
			Cursor = Cursors.WaitCursor;

			//Wenn die Umgebung gelöscht wird, Offline-Änderungen abspeichern.
			if (DataAccessor.Offline)
			{
				// Offline changes are saved first, before the dock controls are told to close.
				DataAccessor.SaveOfflineChanges();
			}

			// Stays true unless the user declines to disconnect open connections; a false result
			// makes MainForm_FormClosing cancel the close.
			var result = true;

			// Any exception in this block is caught and discarded; result keeps the value it had
			// at that point, and the steps after the block still run.
			try
			{
				//aktuelle Umgebung schließen

				foreach (DockControl dockControl in sandDockManager1.GetDockControls())
				{
					// Only dock controls whose first child implements IDockControlClose are
					// notified; empty dock controls and other content are skipped.
					if (dockControl.Controls != null && dockControl.Controls.Count > 0 && dockControl.Controls[0] is IDockControlClose)
					{
						((IDockControlClose) dockControl.Controls[0]).DockControlClosing();
					}
				}

				// The settings object is read once, filled in below and written back as a whole at
				// the end of the try block.
				InternalSettings internalSettings = ConfigDataAccessor.InternalSettings;

				// Layout, selected nodes and expanded nodes are only captured when
				// m_SaveLayoutData is set; otherwise the stored values are written back unchanged.
				if (m_SaveLayoutData)
				{
					internalSettings.DotNetBarLayout = dotNetBarManager1.LayoutDefinition;
					if (advTreeNavigation.SelectedNode != null)
					{
						// The node's Tag holds the item Guid; the cast expects a Guid there.
						internalSettings.LastSelectedNode = (Guid) advTreeNavigation.SelectedNode.Tag;
					}
					if (advTreeLayoutsViews.SelectedNode != null)
					{
						internalSettings.LastSelectedLayoutViewNode = (Guid) advTreeLayoutsViews.SelectedNode.Tag;
					}
					internalSettings.ExpandedNodes = TreeBuilder.ExpandedNodesGet(advTreeNavigation.Nodes);
					internalSettings.ExpandedLayoutViewNodes = TreeBuilder.ExpandedNodesGet(advTreeLayoutsViews.Nodes);
					
					// Layout Speichern.
					internalSettings.DockingLayout = sandDockManager1.GetLayout();
				}

				// The rotation timer is stopped so it does not tick while the environment is being
				// closed.
				if (timerRotateWindows.Enabled)
				{
					timerRotateWindows.Stop();
				}

				//offene Verbindungen einstellen

				if (ConnectionManagerAccessor.ConnectionManager.HasOpenedConnection(true))
				{
					// With AutoDisconnectWhenProgramEnds set, short-circuit evaluation skips the
					// dialog; otherwise only Yes disconnects. Example: one open connection and the
					// setting off, answering No sets result to false and nothing is disconnected.
					if (ConfigDataAccessor.ConnectionSettings.AutoDisconnectWhenProgramEnds ||
					    TaskDialog.Show(this, new TaskDialogInfo("Sample Desk Console", eTaskDialogIcon.Shield,
						    Resources.MessageBox_Exit_Title, Resources.MessageBox_Exit_Warning, eTaskDialogButton.YesNo)) ==
					    eTaskDialogResult.Yes)
					{
						if (ConfigDataAccessor.ConnectionSettings.RestoreSessionsOnStart)
						{
							// Read before DisconnectAll, while the connections to be restored on
							// the next start are still open.
							internalSettings.RestoreConnections = ConnectionManagerAccessor.ConnectionManager.GetRestoreConnectionOptions();
						}

						ConnectionManagerAccessor.ConnectionManager.DisconnectAll(false);
					}
					else
					{
						// Declining leaves the connections open, and the false result keeps the
						// window open.
						result = false;
					}
				}

				//Umgebung speichern.
				ConfigDataAccessor.InternalSettings = internalSettings;
			}
			catch (Exception)
			{
			}

			// The steps below only run when closing was accepted; after a decline the environment
			// stays loaded and the plug-ins are not exited.
			if (result)
			{
				// Sicherheitslog
				if (ConfigDataAccessor.LogSettings.ActivateSecurityLog)
				{
					// The closing user's identity is written to the security log when that log is
					// switched on.
					DataAccessor.AddSecurityLogItem(vCCUser.GetUserIdentity().FullName, false, true);
				}

				// CurrentEnvironment-Variable zurücksetzen, um bei mehrmaligem Öffnen des Forms den Additionalvalues-List zu reinitialisieren
				CurrentEnvironmentLoaded = false;

				// In offline mode the profile is marked as left offline and saved at once.
				if (DataAccessor.Offline)
				{
					ProfileAccessor.Profile.OfflineExit = true;
					ProfileAccessor.SaveProfile();
				}

				// Plug-ins are exited last, after the log entry and the profile have been written.
				PlugInAccessor.Exit();
			}

			// Every path past the first check reaches this, so the wait cursor set above is reset.
			Cursor = Cursors.Default;
			return result;
		}

		/// <summary>
		/// Verbindungen herstellen, die anderenfalls getrennnt wurden
		/// </summary>
		private void ReadRestoreConnections()
		{
			// Reset first: null afterwards means nothing was saved, while an empty list means
			// connections were saved but none were chosen.
			m_RestoreConnections = null;

			// vorgemerkte Verbindungen wiederherstellen?
			InternalSettings internalSettings = ConfigDataAccessor.InternalSettings;
			var restoreConnections = internalSettings.RestoreConnections;
			if (restoreConnections != null && restoreConnections.Count > 0)
			{
				if (m_RestoreConnections == null)
				{
					m_RestoreConnections = new List<ConnStateParams>();
				}
				// Three modes: take all without asking, let the user pick from a list dialog, or
				// ask one Yes/No question for all of them.
				if (ConfigDataAccessor.ConnectionSettings.RestoreSessionsWithoutPrompt)
				{
					foreach (var restoreConnection in restoreConnections)
					{
						m_RestoreConnections.Add(restoreConnection);
					}
				}
				else
				{
					if (ConfigDataAccessor.ConnectionSettings.ShowRestoreConnectionList)
					{
						var restoreConnectionListDialog = new CloudAdminUI.Dialogs.RestoreConnectionListDialog();
						restoreConnectionListDialog.ConnectionList = restoreConnections;
						// Only after OK are the connections taken, from the dialog's
						// ConnectionList as it stands then; Cancel adds nothing.
						if (restoreConnectionListDialog.ShowDialog() == DialogResult.OK)
						{
							foreach (ConnStateParams restoreConnection in restoreConnectionListDialog.ConnectionList)
							{
								m_RestoreConnections.Add(restoreConnection);
							}
						}
					}
					else
					{
						// The saved count is formatted into the message, so three saved
						// connections give a question about three sessions; Yes takes all of them.
						if (TaskDialog.Show(this, new TaskDialogInfo("Sample Desk Console", eTaskDialogIcon.Shield,
								Resources.MessageBox_RestoreDiscSess_Title, string.Format(Resources.MessageBox_RestoreDiscSess_Warning,
									restoreConnections.Count), eTaskDialogButton.YesNo)) == eTaskDialogResult.Yes)
						{
							foreach (var restoreConnection in restoreConnections)
							{
								m_RestoreConnections.Add(restoreConnection);
							}
						}
					}
				}

				// stelle sicher, dass die einmal wiederhergestellten Verbindungen nicht nochmals mit angeboten werden.
				internalSettings.RestoreConnections.Clear();
				// Written back even when the user declined, so declined connections are dropped as
				// well.
				ConfigDataAccessor.InternalSettings = internalSettings;
			}
		}

		/// <summary>
		/// Ereignis
		/// </summary>
		private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			// A false result means the user kept open connections; canceling the event leaves the
			// window and the loaded environment as they were.
			if (!CloseCurrentEnvironment())
			{
				e.Cancel = true;
				return;
			}

			//If requested, save offline data.
			if (ConfigDataAccessor.ApplicationSettings.SaveOfflineDataOnExit &&
			    EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.ConfigfileSQL && !DataAccessor.Offline)
			{
				// Only for ConfigfileSQL environments while online; a failed save is reported as
				// an error message and the close goes on.
				try
				{
					DataAccessor.SaveCurrentDataToOfflineFile();
				}
				catch (Exception error)
				{
					MessagesAccessor.Messages.AddMessage(this, CloudAdminAPI.Access.MessageTypes.Error, Resources.ErrorOnSaveOfflineOnExit, error);
				}
			}

			// Wenn Not Saveofflinedataonexit, dann prüfen, ob offlinedata vorhanden ist und diesen löschen.
			if (!ConfigDataAccessor.ApplicationSettings.SaveOfflineDataOnExit &&
			    EnvironmentAccessor.CurrentEnvironment.EnvironmentType == EnvironmentTypes.ConfigfileSQL && !DataAccessor.Offline 
			    && DataAccessor.ExistOfflineFile())
			{
				// In the opposite setting an existing offline file is deleted so no stale offline
				// data is left behind.
				DataAccessor.DeleteOfflineFile();
			}

			// Window position and size are stored in the profile on each completed close.
			ProfileAccessor.Profile.MainWindow = WindowsFormPropertiesHelper.SaveWindowProperties(this);
			// OfflineExit is set again from the current mode, so an online close clears the flag.
			ProfileAccessor.Profile.OfflineExit = DataAccessor.Offline;
			ProfileAccessor.SaveProfile();
		}

		#region events

		/// <summary>
		/// Before cell edit.
		/// </summary>
		private void advTree1_BeforeCellEdit(object sender, CellEditEventArgs e)
		{
			// Delete is disabled while a node's text is in edit mode; CellEditEnding turns it back
			// on.
			commandDelete.Enabled = false;
		}

		/// <summary>
		/// Nachdem der Text umbenannt wurde, diesen auch im Config abspeichern.
		/// </summary>
		private void advTree1_CellEditEnding(object sender, CellEditEventArgs e)
		{
			//wenn sich der Text geändert hat
			if (e.NewText != SelectedNode.Text)
			{
				// Linked nodes carry their own Guid in Tag; m_LinkedItems maps it to the item that
				// is actually renamed.
				var itemId = (Guid) SelectedNode.Tag;
				if (TreeBuilder.m_LinkedItems.ContainsKey(itemId))
				{
					itemId = TreeBuilder.m_LinkedItems[itemId];
				}
				var virtualItem = DataAccessor.BaseItemGet(itemId);

				// Wenn Favoritenverknüpfung, dann den referenzierten Eintrag umbennennen.
				if (virtualItem.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink)
				{
					// For a favorites link, ExternalId holds the Guid of the referenced item, so
					// the rename goes to that item and not to the link.
					virtualItem = DataAccessor.BaseItemGet(new Guid(virtualItem.ExternalId));
				}

				virtualItem.Text = e.NewText;
				DataAccessor.BaseItemSet(virtualItem);

				// The node is redrawn from the saved item, including its tooltip.
				TreeBuilder.RefreshNode(virtualItem, superTooltip1);
			}
			// weil das Event nach Escape auch ausgelöst wird
			commandDelete.Enabled = IsDeleteAllowed();
		}

		/// <summary>
		/// Wird bei Selection Changed ausgelöst.
		/// </summary>
		private void advTree1_SelectionChanged(object sender, EventArgs e)
		{
			// While this flag is set the selection logic is skipped and the commands keep their
			// current state.
			if (m_DoNotCheckTreeSelectionChanged)
			{
				return;
			}

			// Despite its name, tree is the selected node, not a tree control.
			var tree = SelectedNode;

			// Merker für die Commandsteuerung
			var commandEnabledCreateNew = false;
			var commandEnabledCopy = false;
			var commandEnabledRename = false;
			// Creating and editing start as allowed; items the permission block below skips
			// (private items, the favorites folder) keep these defaults.
			var vccBaseItemCreateNew = true;
			var sessionOpenedNode = false;
			var vccBaseItemEditable = true;
			var selectedNodeIsLinked = false;
			var selectedNodeIsFavoriteLink = false;
			var selectedNodeIsFolderFavorites = false;
			var selectedNodeIsFolderLink = false;

			List<Guid> subItemsIdList = null;

			if (tree != null)
			{
				IBaseItem vccBaseItem = null;
				IBaseItem vccBaseItemFavoritePartner = null; //Favoriten-Knoten (kann mehrfach vorkommen)
				CloudAdminAPI.Interfaces.INodeType genericNodeType;

				#region Check Datenquelle und Berechtigungen Tree

				// A linked node is flagged here, which later removes create, paste, delete and cut
				// for it.
				var nodeId = (Guid) tree.Tag;
				if (TreeBuilder.m_LinkedItems.ContainsKey(nodeId))
				{
					selectedNodeIsLinked = true;
					// Im Falle von verbundenen Favoriten die ID-Referenz umsetzen
					nodeId = TreeBuilder.m_LinkedItems[nodeId];
				}

				// Schnittstelle finden, welche den angeklickten Baumeintrag repräsentiert
				vccBaseItem = DataAccessor.BaseItemGet(nodeId);

				if (vccBaseItem != null)
				{
					// Folder links are handled as favorite links as well, so both kinds get the
					// remove-favorite text and partner lookup.
					if (vccBaseItem.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink ||
					    vccBaseItem.NodeTypeId == BaseIds.NodeTypeIds.FolderLink)
					{
						selectedNodeIsFavoriteLink = true;

						try
						{
							// If ExternalId is not a valid Guid the exception is swallowed and the
							// partner stays null, so the code below falls back to the link item
							// itself.
							var linkItemId = new Guid(vccBaseItem.ExternalId);
							// Referenzierter Knoten lesen
							vccBaseItemFavoritePartner = DataAccessor.BaseItemGet(new Guid(vccBaseItem.ExternalId));
						}
						catch (Exception)
						{
						}
					}
					if (vccBaseItem.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites)
					{
						selectedNodeIsFolderFavorites = true;
					}
					if (vccBaseItem.NodeTypeId == BaseIds.NodeTypeIds.FolderLink)
					{
						selectedNodeIsFolderLink = true;
					}
					// Spezielle Behandlung für Ordner "Sitzungen"(Off-Connected)
					if ((Guid) tree.DataKey == BaseIds.ImageIds.Session && vccBaseItem == null)
					{
						// Bei den verbundenen Sessions
						// Node-Infos für generischen Ordner "Sitzungen" holen
						genericNodeType = NodeTypesAccessor.GetNodeType(BaseIds.NodeTypeIds.Session);

						sessionOpenedNode = true;
						commandProperties.Enabled = false;
					}
					else
					{
						// The node type decides below which child types can be created under the
						// selection.
						genericNodeType = NodeTypesAccessor.GetNodeType(vccBaseItem.NodeTypeId);
						commandProperties.Enabled = true;
					}

					// More than one selected node turns off rename, create and the log item
					// display.
					var multipleItemsSelected = SelectedNodes.Count > 1; // Mehrfachen Selektion
					var multiEditStandardText = string.Empty;

					// Multi-edit is offered only for the connections, credentials and applications
					// folders; for any other type the buttons are hidden and their text is
					// emptied.
					var isMultiEditAllowed =
						genericNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderConnections ||
						genericNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderCredentials ||
						genericNodeType.NodeTypeId == BaseIds.NodeTypeIds.FolderApplications;

					// neue standard Eigenschaften setzen
					if (isMultiEditAllowed)
					{
						multiEditStandardText = Resources.Command_MultiEditChilds;
					}
					buttonItemMultiEdit.Visible = isMultiEditAllowed;
					buttonItemContextMultiEdit.Visible = isMultiEditAllowed;
					buttonItemMultiEdit.Text = multiEditStandardText;
					buttonItemContextMultiEdit.Text = multiEditStandardText;

					// The global multi-edit permission is bypassed in the favorites context:
					// favorite links, favorite folders and folder links enable the buttons anyway.
					var userCanEditMultiple = DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.AllowMultiEdit);
					userCanEditMultiple =
						userCanEditMultiple || selectedNodeIsFavoriteLink || selectedNodeIsFolderFavorites || selectedNodeIsFolderLink;
					buttonItemMultiEdit.Enabled = userCanEditMultiple;
					buttonItemContextMultiEdit.Enabled = userCanEditMultiple;

					// Ebene "Gespeicherte Verbindungen" - nur für Verzeichnisumbennenung, NICHT für Kopieren!
					commandEnabledRename = tree.Parent != null && !sessionOpenedNode;
					// Copy follows the same root and session rule as rename but is not cleared for
					// a multiple selection.
					commandEnabledCopy = commandEnabledRename;

					if (multipleItemsSelected)
					{
						// Umbenennen für Mehrfachselektion nicht unterstützen, daher hier einschränken
						commandEnabledRename = false;
					}

					// The logbook is only updated when its control exists and its dock window is
					// visible; multiple or session selections clear it.
					if (m_ComputerLogControl != null && dockWinLogbook.Visible)
					{
						if (multipleItemsSelected || sessionOpenedNode)
						{
							m_ComputerLogControl.SetCurrentItem(Guid.Empty, string.Empty);
						}
						else
						{
							if (vccBaseItemFavoritePartner != null)
							{
								// bei Favoriten zugehöriges Element anzeigen
								m_ComputerLogControl.SetCurrentItem(vccBaseItemFavoritePartner.ItemId,
									vccBaseItemFavoritePartner.Text);
							}
							else
							{
								m_ComputerLogControl.SetCurrentItem(vccBaseItem.ItemId, vccBaseItem.Text);
							}
						}
					}

					// Linked nodes get no create menu, and subItemsIdList stays null for them,
					// which later disables paste.
					if (!selectedNodeIsLinked) // Verknüpfte Favoriten haben keine Erstell-Optionen
					{
						// Prüfen, welche Items im Verzeichnis angelegt werden dürfen (z.B. im Verzeichnis 'Verbindungen' nur Verzeichnisse oder Verbindungen erstellen (nicht vCredentials)
						// Untergeordnete Items anzeigen
						List<ButtonItem> bt_new_items = new List<ButtonItem>();

						// Each child relation not marked ReadOnlyNew adds one menu entry; a type
						// with writable Folder and Connection children gives two entries and two
						// ids in subItemsIdList.
						foreach (INodeRelation nodeRelation in genericNodeType.Childs)
						{
							if (nodeRelation.ReadOnlyNew == false)
							{
								commandEnabledCreateNew = true;

								var button_item = new ButtonItem();
								var nodeType = NodeTypesAccessor.GetNodeType(nodeRelation.NodeTypeId);

								button_item.Text = nodeType.Text;
								button_item.Image = ImagesAccessor.GetImage16(nodeType.ImageId);
								button_item.Tag = nodeType;
								button_item.Click += menuItem_Click;
								bt_new_items.Add(button_item);

								//Nodetypes merken
								if (subItemsIdList == null)
								{
									subItemsIdList = new List<Guid>();
								}
								// The id list is kept free of duplicates even when several
								// relations name the same node type.
								if (subItemsIdList.Contains(nodeType.NodeTypeId) == false)
								{
									subItemsIdList.Add(nodeType.NodeTypeId);
								}
							}
						}

						// erstellen des Untermenüs
						CreateNewSubItems(bt_new_items);
					}

					// The create flag is final only after excluding multiple selections and linked
					// nodes.
					commandEnabledCreateNew = commandEnabledCreateNew && !multipleItemsSelected && !selectedNodeIsLinked;

					// Permissions are read for non-private items outside the favorites folder; the
					// results replace the defaults set above.
					if (vccBaseItem != null && vccBaseItem.Private == false && !selectedNodeIsFolderFavorites)
					{
						// Berechtigung "_Löschen_" prüfen
						var iBaseItemDeletable =
							DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItem.ItemId, "_Delete_");
						vccBaseItemEditable =
							DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItem.ItemId, "_Edit_");
						vccBaseItemCreateNew =
							DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItem.ItemId, "_CreateSubItems_");
						// Without _CreateSubItems_, the _Private_ ident still allows creating sub
						// items.
						if (!vccBaseItemCreateNew)
						{
							vccBaseItemCreateNew =
								DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItem.ItemId, "_Private_");
						}
					}

					// For favorite links, editing follows the permission on the referenced item
					// rather than on the link.
					if (selectedNodeIsFavoriteLink)
					{
						if (vccBaseItemFavoritePartner != null)
						{
							vccBaseItemEditable =
								DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItemFavoritePartner.ItemId, "_Edit_");
						}
					}
				}

				#endregion
			}
			else
			{
				//Wenn nichts ausgewählt ist
				commandProperties.Enabled = false;
				// With nothing selected, properties and copy are switched off directly.
				commandCopy.Enabled = false;
			}

			#region Zwischenablage

			// Verschieben erlaubt?
			bool moveAllowed = DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.MoveItems);
			// Kopieren erlaubt?
			bool copyAllowed = DataAccessor.SecurityItemIsAllowedForIdent(SecurityIdents.CopyItems);

			#endregion

			#region Menü/Toolbar-Einträge

			// Erstellen / Klonen
			commandNew.Enabled = commandEnabledCreateNew && vccBaseItemCreateNew && !selectedNodeIsLinked;
			// Copy needs the structural rule, the edit permission and the global copy permission,
			// and is never offered on the favorites folder.
			commandCopy.Enabled = commandEnabledCopy && vccBaseItemEditable && copyAllowed && !selectedNodeIsFolderFavorites;
			// Paste starts with the same gate as New and is narrowed below by what the clipboard
			// holds.
			commandPaste.Enabled = commandEnabledCreateNew && vccBaseItemCreateNew && !selectedNodeIsLinked;

			// Dynamische Anpassung von Favoriten-Command
			if (selectedNodeIsFavoriteLink || selectedNodeIsFolderLink)
			{
				// Favorit löschen
				buttonItemBarDelete.Tooltip = Resources.Command_RemoveFavorite.Replace("&", string.Empty);
				// The tooltip strips the ampersand that marks the mnemonic in the command text.
				commandDelete.Text = Resources.Command_RemoveFavorite;
			}
			else
			{
				// Regulär löschen
				buttonItemBarDelete.Tooltip = Resources.Command_Delete.Replace("&", string.Empty);
				commandDelete.Text = Resources.Command_Delete;
			}

			// Delete uses IsDeleteAllowed, which checks the selected node again with its own
			// rules.
			commandDelete.Enabled = IsDeleteAllowed() && !selectedNodeIsLinked;
			// Cut depends on delete being allowed, plus the global move permission.
			commandCut.Enabled = commandDelete.Enabled && moveAllowed && !selectedNodeIsLinked;

			// Eigenschaften
			commandRename.Enabled = commandEnabledRename && vccBaseItemEditable && !selectedNodeIsFolderLink;

			#region Einfügen

			// The clipboard is only inspected when paste could still be enabled.
			if (commandPaste.Enabled)
			{
				// prüfen, ob der type des kopierten Objekts von diesem Branch
				//  unterstützt wird
				// Was ist in der Zwischenablage?
				IDataObject data = Clipboard.GetDataObject();

				// kann der Inhalt des Clipboards abgeholt werden?
				if (data == null || !data.GetDataPresent(typeof(NodesCopyData)))
				{
					// Returning here is harmless: every other command has already been set.
					commandPaste.Enabled = false;
					return;
				}

				// Objekt aus dem Clipboard bestimmen
				NodesCopyData clipboardObject = null;
				try
				{
					// A failed read is swallowed and leaves clipboardObject null, which disables
					// paste below.
					clipboardObject = (NodesCopyData) data.GetData(typeof(NodesCopyData));
				}
				catch (Exception)
				{
				}

				// Paste needs both a clipboard object and a list of allowed child types; either
				// missing disables it.
				if (clipboardObject != null && subItemsIdList != null)
				{
					// Einfügen von Favoriten///Verknüpfungen im Favoritenordner
					if (subItemsIdList.Contains(BaseIds.NodeTypeIds.FolderFavorites) &&
					    clipboardObject.CopyNodeTypeId
						    .Equals(BaseIds.NodeTypeIds.FavoritesLink)) // Einfügen von Favoriten-Verknüpfungen?
					{
						commandPaste.Enabled = true;
					}
					else
					{
						// Allgemeine Prüfung
						commandPaste.Enabled = subItemsIdList.Contains(clipboardObject.CopyNodeTypeId);
					}
				}
				else
				{
					// No readable clipboard object or no allowed child types: paste stays off.
					commandPaste.Enabled = false;
				}
			}

			#endregion

			#endregion
		}

		/// <summary>
		/// Ob Delete für den ausgewählten Eintrag erlaubt ist.
		/// </summary>
		private bool IsDeleteAllowed()
		{
			// Shares the selection logic's suppress flag; while it is set nothing may be deleted.
			if (m_DoNotCheckTreeSelectionChanged)
			{
				return false;
			}

			// Delete is only possible while the navigation tree or the layouts/views tree is the
			// active control.
			if (!IsNavigationControlActive() && !IsLayoutsViewsControlActive())
				return false;

			if (SelectedNode == null) return false;

			var tree = SelectedNode;

			// Merker für die Commandsteuerung
			var sessionOpenedNode = false;

			IBaseItem vccBaseItem = null;

			#region Check Datenquelle und Berechtigungen Tree

			// Unlike the selection logic, the Tag Guid is used as is, without mapping through
			// m_LinkedItems.
			vccBaseItem = DataAccessor.BaseItemGet((Guid) tree.Tag);

			// Spezielle Behandlung für Ordner "Sitzungen"(Off-Connected)
			if ((Guid) tree.DataKey == BaseIds.ImageIds.Session && vccBaseItem == null)
			{
				// Bei den verbundenen Sessions
				// Node-Infos für generischen Ordner "Sitzungen" holen
				CloudAdminAPI.Interfaces.INodeType genericNodeType = NodeTypesAccessor.GetNodeType(BaseIds.NodeTypeIds.Session);

				sessionOpenedNode = true;
				commandProperties.Enabled = false;
			}
			else
			{
				// An unknown item cannot be deleted.
				if (vccBaseItem == null) return false;
				CloudAdminAPI.Interfaces.INodeType nodeType = NodeTypesAccessor.GetNodeType(vccBaseItem.NodeTypeId);

				commandProperties.Enabled = true;
			}

			// This check comes before any use of vccBaseItem, so a session node whose item is null
			// returns here without being dereferenced.
			if (tree.Parent == null /* Root-Ebene */ || sessionOpenedNode)
			{
				return false;
			}
			// Favorites folders and favorite links are deletable by anyone, with no permission
			// lookup.
			if (vccBaseItem.NodeTypeId == BaseIds.NodeTypeIds.FolderFavorites ||
			    vccBaseItem.NodeTypeId == BaseIds.NodeTypeIds.FavoritesLink)
			{
				return true; //Jeder darf im Favoritenverzeichnis löschen
			}
			// Private items need the _Private_ ident, all others the _Delete_ ident.
			if (vccBaseItem.Private == true)
			{
				var iBaseItemDeletable = DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItem.ItemId, "_Private_");
				if (!iBaseItemDeletable)
				{
					return false;
				}
			}
			else
			{
				var iBaseItemDeletable = DataAccessor.SecurityItemIsAllowedForIdent(vccBaseItem.ItemId, "_Delete_");
				if (iBaseItemDeletable == false)
				{
					return false;
				}
			}

			#endregion

			return true;
		}

		/// <summary>
		/// Aktualisiert ein Node von dem übergeben Item.
		/// </summary>
		/// <param name="baseItem">IBaseItem vom Typ Ordner.</param>
		public void RefreshNodeChilds(IBaseItem baseItem)
		{
			// The one-argument overload always refreshes the navigation tree.
			RefreshNodeChilds(baseItem, advTreeNavigation);
		}

		/// <summary>
		/// Aktualisiert ein Node von dem übergeben Item.
		/// </summary>
		/// <param name="baseItem">IBaseItem vom Typ Ordner.</param>
		/// <param name="tree">Tree</param>
		public void RefreshNodeChilds(IBaseItem baseItem, AdvTree tree)
		{
			// Child nodes are rebuilt with the image size from the user's profile and the form's
			// shared tooltip.
			TreeBuilder.RefreshNodeChilds(tree.Nodes, baseItem, superTooltip1, ProfileAccessor.Profile.ImageSize);
		}

		#endregion
	}
}
