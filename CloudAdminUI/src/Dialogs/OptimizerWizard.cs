/*
 * Finds and repairs six kinds of inconsistency in the item store: items whose parent chain loops,
 * items whose parent is gone, property and usage records whose item is gone, child property
 * records identical to the parent's, identical child records that can move up to the parent, and
 * favorites links whose target item is gone. Each check pairs an analyse worker, which fills a
 * result field, with a fix worker that acts on that field, so a fix always works on whatever the
 * latest analysis of the same check left there. Interactively, a page's Analyse click starts the
 * analyse worker, its completed handler shows the count and enables Fix, and the Fix click opens a
 * DataAccessor transaction that the fix completed handler commits or rolls back. StartOptimizer
 * reuses the same DoWork handlers synchronously, in a fixed order, without the completed handlers.
 * Every fix worker sets DataAccessor.TurnOffChangeLog to true, and each path sets it back to false
 * afterwards.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.Access;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminAPI.DataObjects;
using CloudAdminUI.Properties;
using CloudAdminAPI.BaseIds;
using CloudAdminCommon.Helper;

namespace CloudAdminUI.Dialogs
{
    public partial class OptimizerWizard : DevComponents.DotNetBar.Office2007Form
    {
        #region Fields

        private const bool TurnOffChangeLog = true;

        /// <summary>
        /// Set only by the constructor that takes options and read only by StartOptimizer. It stays
        /// null under the parameterless constructor, so StartOptimizer must only be called on an
        /// instance built with options.
        /// </summary>
        private DataOptimizerOptions m_Options;
        /// <summary>
        /// Ids of items whose ParentItemId names no existing item. Filled by the lost-items
        /// analysis; the fix removes each id, and Show List displays them. It is null until the
        /// first analysis runs.
        /// </summary>
        private List<Guid> m_LostBaseItemIds;
        /// <summary>
        /// Ids of items found to close a loop in a parent chain, filled by
        /// CheckItemForRecursiveParent. The fix removes each id, and the Show List button passes
        /// this same list to the list dialog.
        /// </summary>
        private List<Guid> m_RecursiveIds;
        /// <summary>
        /// Ids of favorites link items whose ExternalId matches no item id. The analyse DoWork only
        /// adds to it, so the Analyse click and StartOptimizer each create a new list before that
        /// handler runs.
        /// </summary>
        private List<Guid> m_InvalidFavoritesIds;
        /// <summary>
        /// Property records and usage records whose ItemId matches no item. Both lists are filled
        /// by the same lost-properties analysis; the fix removes the data records first, then the
        /// usage records.
        /// </summary>
        private List<IPropertiesItemData> m_LostPropertiesData;
        private List<IPropertiesItemUsage> m_LostPropertiesUsage;
        /// <summary>
        /// Child property records whose XmlData equals the parent's record with the same property
        /// id and user id. The fix removes each one and changes its usage type.
        /// </summary>
        private List<IPropertiesItemData> m_StandardChildEqualsStandardParentProps;
        /// <summary>
        /// Merge groups, nested as parent item id, then property id, then the exact XmlData text,
        /// then the child (item, user) pairs holding that text. CheckItemMergeChildProperties adds
        /// an entry for every item it visits, even one with no children, so leaves appear with an
        /// empty inner dictionary.
        /// </summary>
        private Dictionary<Guid, Dictionary<Guid, Dictionary<string, List<ItemAndUser>>>> m_EqualProperties;
        /// <summary>
        /// Number of (parent item, property id) pairs that have at least one text held by two or
        /// more children. MergePropertiesAfterCheck recomputes it after each analysis; it is the
        /// fix's progress total and ends StartOptimizer's merge loop when it reaches zero.
        /// </summary>
        private int m_ItemsFoundToMerge = 0;
        /// <summary>
        /// Filled in the parameterless constructor with two property ids. The merge analysis builds
        /// its own five-id list and passes that to CheckItemMergeChildProperties instead.
        /// </summary>
        private List<Guid> m_IgnorePropertyIds = new List<Guid>();
        /// <summary>
        /// Read by the merge analysis and the invalid-favorites analysis to decide whether shared
        /// records (UserId equal to Guid.Empty) may be listed. The other analyses ask
        /// DataAccessor.SecurityIsAdministrator for each record instead.
        /// </summary>
        private bool m_IsAdmin = false;

        #endregion

        #region Constructor
        /// <summary>
        /// Builds the form for interactive use: it localizes the controls, blanks the fix labels,
        /// wires every worker's three events and the help events, and shows the personal-items
        /// notes to non-administrators.
        /// </summary>
        public OptimizerWizard()
        {
            // Must run before LocalizeControls and before any wiring below, because it creates
            // every control and worker those steps touch.
            InitializeComponent();

            LocalizeControls();

            m_IsAdmin = DataAccessor.SecurityIsAdministrator();

            // The designer gives the fix labels a placeholder text; clearing them keeps each label
            // empty until a fix reports progress or a result.
            labelXRecursiveAnalyseFix.Text = string.Empty;
            labelXLostItemsFixResult.Text = string.Empty;
            labelXLostPropertiesFixResult.Text = string.Empty;
            labelXEqualParentChildFixResult.Text = string.Empty;
            labelXMergePropertiesFixResult.Text = string.Empty;
            labelXInvalidFavFixResult.Text = string.Empty;

            m_IgnorePropertyIds.Add(NodeRolePropertyIds.BaseProperties);
            m_IgnorePropertyIds.Add(NodeRolePropertyIds.ConnectionProperties);

            // Each worker gets its DoWork, ProgressChanged and RunWorkerCompleted handlers here
            // rather than in the designer. The constructor that takes options does no wiring,
            // which StartOptimizer does not need because it calls the DoWork handlers directly.
            backgroundWorkerLostItemsAnalyse.DoWork += backgroundWorkerLostItems_DoWork;
            backgroundWorkerLostItemsAnalyse.ProgressChanged += backgroundWorkerLostItems_ProgressChanged;
            backgroundWorkerLostItemsAnalyse.RunWorkerCompleted += backgroundWorkerLostItems_RunWorkerCompleted;

            backgroundWorkerLostItemsFix.DoWork += backgroundWorkerLostItemsFix_DoWork;
            backgroundWorkerLostItemsFix.ProgressChanged += backgroundWorkerLostItemsFix_ProgressChanged;
            backgroundWorkerLostItemsFix.RunWorkerCompleted += backgroundWorkerLostItemsFix_RunWorkerCompleted;

            backgroundWorkerRecursiveAnalyse.DoWork += BackgroundWorkerRecursiveAnalyse_DoWork;
            backgroundWorkerRecursiveAnalyse.ProgressChanged += BackgroundWorkerRecursiveAnalyse_ProgressChanged;
            backgroundWorkerRecursiveAnalyse.RunWorkerCompleted += BackgroundWorkerRecursiveAnalyse_RunWorkerCompleted;

            backgroundWorkerRecursiveFix.DoWork += BackgroundWorkerRecursiveFix_DoWork;
            backgroundWorkerRecursiveFix.ProgressChanged += BackgroundWorkerRecursiveFix_ProgressChanged;
            backgroundWorkerRecursiveFix.RunWorkerCompleted += BackgroundWorkerRecursiveFix_RunWorkerCompleted;

            //============= LostProperties ===============
            backgroundWorkerLostPropertiesAnalyse.DoWork += backgroundWorkerLostProperties_DoWork;
            backgroundWorkerLostPropertiesAnalyse.ProgressChanged += backgroundWorkerLostProperties_ProgressChanged;
            backgroundWorkerLostPropertiesAnalyse.RunWorkerCompleted += backgroundWorkerLostProperties_RunWorkerCompleted;

            backgroundWorkerLostPropertiesFix.DoWork += backgroundWorkerLostPropertiesFix_DoWork;
            backgroundWorkerLostPropertiesFix.ProgressChanged += backgroundWorkerLostPropertiesFix_ProgressChanged;
            backgroundWorkerLostPropertiesFix.RunWorkerCompleted += backgroundWorkerLostPropertiesFix_RunWorkerCompleted;

            //============ ChildEqualsParent ===============
            backgroundWorkerEqualParentChildAnalyse.DoWork += backgroundWorkerEqualParentChild_DoWork;
            backgroundWorkerEqualParentChildAnalyse.ProgressChanged += backgroundWorkerEqualParentChild_ProgressChanged;
            backgroundWorkerEqualParentChildAnalyse.RunWorkerCompleted += backgroundWorkerEqualParentChild_RunWorkerCompleted;

            backgroundWorkerEqualParentChildFix.DoWork += backgroundWorkerEqualParentChildFix_DoWork;
            backgroundWorkerEqualParentChildFix.ProgressChanged += backgroundWorkerEqualParentChildFix_ProgressChanged;
            backgroundWorkerEqualParentChildFix.RunWorkerCompleted += backgroundWorkerEqualParentChildFix_RunWorkerCompleted;

            //============ MergeProperties ===============
            backgroundWorkerMergePropertiesAnalyse.DoWork += backgroundWorkerMergeProperties_DoWork;
            backgroundWorkerMergePropertiesAnalyse.ProgressChanged += backgroundWorkerMergeProperties_ProgressChanged;
            backgroundWorkerMergePropertiesAnalyse.RunWorkerCompleted += backgroundWorkerMergeProperties_RunWorkerCompleted;

            backgroundWorkerMergePropertiesFix.DoWork += backgroundWorkerMergePropertiesFix_DoWork;
            backgroundWorkerMergePropertiesFix.ProgressChanged += backgroundWorkerMergePropertiesFix_ProgressChanged;
            backgroundWorkerMergePropertiesFix.RunWorkerCompleted += backgroundWorkerMergePropertiesFix_RunWorkerCompleted;

            //============ InvalidFavorites ===============
            backgroundWorkerInvalidFavAnalyse.DoWork += BackgroundWorkerInvalidFavAnalyse_DoWork;
            backgroundWorkerInvalidFavAnalyse.ProgressChanged += BackgroundWorkerInvalidFavAnalyse_ProgressChanged;
            backgroundWorkerInvalidFavAnalyse.RunWorkerCompleted += BackgroundWorkerInvalidFavAnalyse_RunWorkerCompleted;

            backgroundWorkerInvalidFavFix.DoWork += BackgroundWorkerInvalidFavFix_DoWork;
            backgroundWorkerInvalidFavFix.ProgressChanged += BackgroundWorkerInvalidFavFix_ProgressChanged;
            backgroundWorkerInvalidFavFix.RunWorkerCompleted += BackgroundWorkerInvalidFavFix_RunWorkerCompleted;

            HelpButtonClicked += OptimizerWizard_HelpButtonClicked;
            HelpRequested += OptimizerWizard_HelpRequested;

            // For non-administrators the red notes become visible on five pages, and the
            // child-equals-parent Analyse button is disabled, so that check cannot be run from the
            // dialog without administrator rights.
            if (!DataAccessor.SecurityIsAdministrator())
            {
                labelXLostItemsNoAdminInfo.Visible = true;
                labelXLostPropertiesNoAdminInfo.Visible = true;
                labelXChildEqualParentNoAdminInfo.Visible = true;
                labelXMergePropertiesNoAdminInfo.Visible = true;
                labelXInvalidFavNoAdminInfo.Visible = true;
                buttonXEqualParentChildAnalyse.Enabled = false;
            }

            // Finish only closes the form; nothing here commits or rolls back, because each fix
            // has already ended its own transaction in its completed handler.
            wizard1.FinishButtonClick += wizard1_FinishButtonClick;
        }

        /// <summary>
        /// Used for the unattended run through StartOptimizer. It still calls InitializeComponent
        /// because the DoWork handlers read the workers' WorkerReportsProgress flags and call
        /// ReportProgress on them.
        /// </summary>
        public OptimizerWizard(DataOptimizerOptions options)
        {
            InitializeComponent();

            LocalizeControls();

            m_Options = options;
        }
        #endregion

        /// <summary>
        /// Runs the checks unattended, on the calling thread, using the options passed to the
        /// options constructor. It calls the DoWork handlers directly with a null sender. Progress
        /// reporting is switched off first, because ReportProgress throws InvalidOperationException
        /// when WorkerReportsProgress is false. It also must not raise events outside
        /// RunWorkerAsync. The completed handlers, with their transaction commit and change-log
        /// reset, do not run on this path; the change log is switched back on at the end instead.
        /// </summary>
        public void StartOptimizer()
        {
            // Refreshed here because this constructor path never set it, and the merge and
            // invalid-favorites analyses read it.
            m_IsAdmin = DataAccessor.SecurityIsAdministrator();

            #region Start Recursive
            // Single pass: the analysis fills m_RecursiveIds and the fix runs only when it found
            // something, removing every listed id.
            if (m_Options.DeleteRecursion)
            {
                backgroundWorkerRecursiveAnalyse.WorkerReportsProgress = false;
                backgroundWorkerRecursiveFix.WorkerReportsProgress = false;

                // The current UI culture is passed as the argument because the DoWork handlers
                // that read e.Argument cast it to CultureInfo and assign it to the current thread;
                // here that is the same thread, so the culture does not change.
                BackgroundWorkerRecursiveAnalyse_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                if (m_RecursiveIds.Count > 0)
                {
                    BackgroundWorkerRecursiveFix_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                }
            }
            #endregion

            #region Start LostItems
            // Repeats analyse and fix until an analysis finds no item with a missing parent. A
            // pass only sees parents that are absent at that moment. Example: item A names a
            // parent that no longer exists, and B is A's child; pass one lists A and removes it,
            // pass two can then list B, and a pass that lists nothing ends the loop.
            if (m_Options.NoParentItem)
            {
                bool ende = true;
                backgroundWorkerLostItemsAnalyse.WorkerReportsProgress = false;
                backgroundWorkerLostItemsFix.WorkerReportsProgress = false;

                while (ende)
                {
                    backgroundWorkerLostItems_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                    if (m_LostBaseItemIds.Count > 0)
                    {
                        backgroundWorkerLostItemsFix_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                    }
                    else
                    {
                        ende = false;
                    }
                }
            }
            #endregion

            #region Star LostProperties
            // Single pass; the fix runs when either the data list or the usage list is non-empty,
            // and removes the entries of both lists.
            if (m_Options.PropsWithoutItem)
            {
                backgroundWorkerLostPropertiesAnalyse.WorkerReportsProgress = false;
                backgroundWorkerLostPropertiesFix.WorkerReportsProgress = false;

                backgroundWorkerLostProperties_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                if (m_LostPropertiesData.Count > 0 || m_LostPropertiesUsage.Count > 0)
                {
                    backgroundWorkerLostPropertiesFix_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                }
            }
            #endregion

            #region Start ChildEqualsParent
            // Repeats analyse and fix until an analysis finds no child property record equal to
            // its parent's. Each pass re-reads the store, so it sees the records removed by the
            // previous fix.
            if (m_Options.SamePropsParentAndChild)
            {
                bool ende = true;
                backgroundWorkerEqualParentChildAnalyse.WorkerReportsProgress = false;
                backgroundWorkerEqualParentChildFix.WorkerReportsProgress = false;

                while (ende)
                {
                    backgroundWorkerEqualParentChild_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                    if (m_StandardChildEqualsStandardParentProps.Count > 0)
                    {
                        backgroundWorkerEqualParentChildFix_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                    }
                    else
                    {
                        ende = false;
                    }
                }
            }
            #endregion

            #region Start MergeProperties
            // Each pass re-reads the tree from the roots. After a fix, a parent holds the merged
            // text, so at the next level up it can form a new group with its siblings. Example:
            // children A1 and A2 of A share text x, and A's sibling B also holds x; pass one moves
            // x onto A, pass two groups A and B under their common parent.
            if (m_Options.SamePropsUseInheritParent)
            {
                bool ende = true;
                backgroundWorkerMergePropertiesAnalyse.WorkerReportsProgress = false;
                backgroundWorkerMergePropertiesFix.WorkerReportsProgress = false;

                while (ende)
                {
                    backgroundWorkerMergeProperties_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));

                    // The merge analysis DoWork does not count groups; the interactive completed
                    // handler normally does, so this call is needed before m_ItemsFoundToMerge is
                    // tested.
                    MergePropertiesAfterCheck();

                    if (m_ItemsFoundToMerge > 0)
                    {
                        backgroundWorkerMergePropertiesFix_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                    }
                    else
                    {
                        ende = false;
                    }
                }
            }
            #endregion

            if (m_Options.InvalidFavorites)
            {
                // A new empty list is needed here because the analyse DoWork only appends to it.
                // The fix then runs unconditionally; with an empty list it removes nothing.
                m_InvalidFavoritesIds = new List<Guid>();
                backgroundWorkerInvalidFavAnalyse.WorkerReportsProgress = false;
                backgroundWorkerInvalidFavFix.WorkerReportsProgress = false;
                BackgroundWorkerInvalidFavAnalyse_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
                BackgroundWorkerInvalidFavFix_DoWork(null, new DoWorkEventArgs(System.Threading.Thread.CurrentThread.CurrentUICulture));
            }

            DataAccessor.TurnOffChangeLog = false;
        }

        /// <summary>
        /// F1 is routed to the help-button handler with null arguments, which that handler checks
        /// for before touching its event argument.
        /// </summary>
        private void OptimizerWizard_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            OptimizerWizard_HelpButtonClicked(null, null);
        }

        private void OptimizerWizard_HelpButtonClicked(object sender, CancelEventArgs e)
        {
            if (e != null)
            {
                // Cancelling the HelpButtonClicked event stops the form from entering its
                // context-help cursor mode; the help topic is opened directly instead.
                e.Cancel = true;
            }

            HelpFileCaller.OpenHelpTopic(HelpTopicIds.ItemsOptimizerBaseItems);
        }

        /// <summary>
        /// Replaces the designer texts with resource strings and sets the icon. Both constructors
        /// call it right after InitializeComponent. The invalid-favorites Analyse and Fix buttons
        /// and that page's note label are not set here and keep their designer text.
        /// </summary>
        private void LocalizeControls()
        {
            this.Icon = CloudAdminResources.Icons.chart_radar;
            this.Text = Resources.OptimizerDialog_Title;

            wizardPageRecursive.PageDescription = Resources.Optimizer_RecursiveInfo;
            wizardPageLostItems.PageDescription = Resources.Optimizer_LostItemsInfo;
            wizardPageLostProperties.PageDescription = Resources.Optimizer_LostPropertiesInfo;
            wizardPageChildEqualsParent.PageDescription = Resources.Optimizer_EqualParentChildInfo;
            wizardPageMergeProperties.PageDescription = Resources.Optimizer_MergePropertiesInfo;
            wizardPageInvalidFavorites.PageDescription = Resources.Optimizer_InvalidFavoritesInfo;

            labelXLostItemsNoAdminInfo.Text = Resources.Optimizer_LostItemsNoAdminInfo;
            labelXLostPropertiesNoAdminInfo.Text = Resources.Optimizer_LostPropertiesNoAdminInfo;
            labelXChildEqualParentNoAdminInfo.Text = Resources.Optimizer_ChildEqualParentNoAdminInfo;
            labelXMergePropertiesNoAdminInfo.Text = Resources.Optimizer_MergePropertiesNoAdminInfo;

            // Every analyse-result label starts with the not-executed text; the analyse
            // ProgressChanged and completed handlers overwrite it later.
            labelXRecursiveAnaylseResult.Text = Resources.Optimizer_NotExecuted;
            labelXLostItemsAnalyseResult.Text = Resources.Optimizer_NotExecuted;
            labelXLostPropertiesAnalyseResult.Text = Resources.Optimizer_NotExecuted;
            labelXEqualParentChildAnalyseResult.Text = Resources.Optimizer_NotExecuted;
            labelXMergePropertiesAnalyseResult.Text = Resources.Optimizer_NotExecuted;
            labelXInvalidFavAnalyseResult.Text = Resources.Optimizer_NotExecuted;

            labelXRecursiveAnaylseResult.Image = CloudAdminResources.Images.information2_16;
            labelXLostItemsAnalyseResult.Image = CloudAdminResources.Images.information2_16;
            labelXLostPropertiesAnalyseResult.Image = CloudAdminResources.Images.information2_16;
            labelXEqualParentChildAnalyseResult.Image = CloudAdminResources.Images.information2_16;
            labelXMergePropertiesAnalyseResult.Image = CloudAdminResources.Images.information2_16;

            buttonXEqualParentChildAnalyse.Text = Resources.Optimizer_Analyse;
            buttonXRecursiveAnalyse.Text = Resources.Optimizer_Analyse;
            buttonXLostItemsAnalyse.Text = Resources.Optimizer_Analyse;
            buttonXLostPropertiesAnalyse.Text = Resources.Optimizer_Analyse;
            buttonXMergePropertiesAnalyse.Text = Resources.Optimizer_Analyse;

            buttonXEqualParentChildFix.Text = Resources.Optimizer_Fix;
            buttonXRecursiveFix.Text = Resources.Optimizer_Fix;
            buttonXShowListRecursive.Text = Resources.Optimizer_ShowList;
            buttonXLostItemsFix.Text = Resources.Optimizer_Fix;
            buttonXShowListLostItems.Text = Resources.Optimizer_ShowList;
            buttonXLostPropertiesFix.Text = Resources.Optimizer_Fix;
            buttonXMergePropertiesFix.Text = Resources.Optimizer_Fix;

            labelXWelcomeTitle.Text = Resources.Optimizer_WelcomeTitle;
            labelXWelcomeInfo.Text = Resources.Optimizer_WelcomeInfo;

            wizard1.FinishButtonText = CloudAdminResources.Resources.ButtonFinish;
            wizard1.BackButtonText = CloudAdminResources.Resources.ButtonBack;
            wizard1.NextButtonText = CloudAdminResources.Resources.ButtonNext;
            wizard1.CancelButtonText = CloudAdminResources.Resources.ButtonCancel;
        }

        private void wizard1_FinishButtonClick(object sender, CancelEventArgs e)
        {
            Close();
        }

        private void buttonXClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        #region Analyse/Fix Recursive

        /// <summary>
        /// Fix and Show List are disabled first so neither can act on a list that the analysis is
        /// about to rebuild; the completed handler enables them again only if items were found.
        /// </summary>
        private void buttonXRecursiveAnalyse_Click(object sender, EventArgs e)
        {
            buttonXRecursiveFix.Enabled = false;
            buttonXShowListRecursive.Enabled = false;

            if (m_RecursiveIds != null)
            {
                m_RecursiveIds.Clear();
            }

            // A new list replaces the old one before the worker starts. The DoWork handler then
            // finds a non-null list and clears it again.
            m_RecursiveIds = new List<Guid>();

            this.CustomizeButtonsRecursive(true);
            // The worker receives the UI thread's culture and assigns it to its own thread in
            // DoWork. RunWorkerAsync throws InvalidOperationException if the worker is still busy,
            // which the disabled Analyse button prevents.
            backgroundWorkerRecursiveAnalyse.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }


        /// <summary>
        /// The transaction is started on the UI thread before the worker runs; the fix completed
        /// handler ends it in every case, committing only after a clean run.
        /// </summary>
        private void buttonXRecursiveFix_Click(object sender, EventArgs e)
        {
            this.CustomizeButtonsRecursive(true);

            buttonXRecursiveFix.Enabled = false;
            buttonXShowListRecursive.Enabled = false;

            DataAccessor.StartTransaction();
            backgroundWorkerRecursiveFix.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        /// <summary>
        /// Passing true locks the page's Next, Back and Cancel buttons and the Analyse button and
        /// shows the wait cursor; false restores all of them. Fix and Show List are not touched
        /// here; the click and completed handlers set those.
        /// </summary>
        private void CustomizeButtonsRecursive(Boolean backgroundWorkerActive)
        {
            if (backgroundWorkerActive)
            {
                wizardPageRecursive.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageRecursive.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageRecursive.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;

                buttonXRecursiveAnalyse.Enabled = false;
                this.Cursor = Cursors.WaitCursor;
                Cursor.Current = Cursors.WaitCursor;
            }
            else
            {
                wizardPageRecursive.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageRecursive.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageRecursive.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;

                buttonXRecursiveAnalyse.Enabled = true;
                this.Cursor = Cursors.Default;
                Cursor.Current = Cursors.Default;
            }
        }

        private void BackgroundWorkerRecursiveFix_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The change log is switched back on before the transaction ends, whichever way it
            // ends.
            DataAccessor.TurnOffChangeLog = false;

            // The && short-circuits, so e.Result, which throws when Error is set, is read only
            // after DoWork returned without an exception. Cancellation is not checked; the fix
            // workers never report it.
            if ((e.Error == null) && (((bool)e.Result) == true))
            {
                // Commit transaction
                DataAccessor.EndTransaction(true);

                labelXRecursiveAnalyseFix.Text = Resources.Optimizer_RecursiveItemsRemoved;
                labelXRecursiveAnalyseFix.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Rollback transaction
                DataAccessor.EndTransaction(false);

                labelXRecursiveAnalyseFix.Text = Resources.Optimizer_ActionCancelled;
                labelXRecursiveAnalyseFix.Image = CloudAdminResources.Images.warning16;
            }

            CustomizeButtonsRecursive(false);
        }

        private void BackgroundWorkerRecursiveFix_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Every report carries the same ProgressInfo instance, which the worker keeps
            // changing, so the label shows the counts at the moment this handler runs; these can
            // be ahead of the reported step.
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXRecursiveAnalyseFix.Text = String.Format(Resources.Optimizer_RecursiveItemsFixProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Removes every id that the last analysis listed, inside the transaction opened by the Fix
        /// click, or outside any transaction when StartOptimizer calls it.
        /// </summary>
        private void BackgroundWorkerRecursiveFix_DoWork(object sender, DoWorkEventArgs e)
        {
            DataAccessor.TurnOffChangeLog = true;
            ProgressInfo info = new ProgressInfo();
            info.Amount = m_RecursiveIds.Count;

            foreach (Guid id in m_RecursiveIds)
            {
                // The counter is raised before the report, so with five ids the label reads 1 of 5
                // for the first item and 5 of 5 for the last.
                info.Count++;
                if (backgroundWorkerRecursiveFix.WorkerReportsProgress)
                {
                    backgroundWorkerRecursiveFix.ReportProgress(0, info);
                }

                DataAccessor.BaseItemRemove(id);
            }

            // Reached only when every removal returned; an exception from BaseItemRemove ends the
            // handler before this line, and the completed handler then rolls back.
            e.Result = true;
        }

        private void BackgroundWorkerRecursiveAnalyse_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Controls are restored before the result is shown; Fix and Show List are enabled only
            // in the branch that found items.
            CustomizeButtonsRecursive(false);

            if (m_RecursiveIds.Count == 0)
            {
                labelXRecursiveAnaylseResult.Text = Resources.Optimizer_NoRecursiveItemsFound;
                labelXRecursiveAnaylseResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                buttonXRecursiveFix.Enabled = true;
                buttonXShowListRecursive.Enabled = true;
                labelXRecursiveAnaylseResult.Image = CloudAdminResources.Images.warning16;
                labelXRecursiveAnaylseResult.Text = String.Format(Resources.Optimizer_RecursiveItemsFound, m_RecursiveIds.Count);
            }
        }

        private void BackgroundWorkerRecursiveAnalyse_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXRecursiveAnaylseResult.Text = String.Format(Resources.Optimizer_RecursiveItemsAnalyseProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Walks the parent chain of every item, starting each walk with an empty visited list, and
        /// records the items that close a loop. The list is cleared or created first because it can
        /// arrive null on the StartOptimizer path.
        /// </summary>
        private void BackgroundWorkerRecursiveAnalyse_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

            if (m_RecursiveIds == null)
            {
                m_RecursiveIds = new List<Guid>();
            }
            else
            {
                m_RecursiveIds.Clear();
            }

            List<IBaseItem> allItems = DataAccessor.BaseItemGetAll();
            ProgressInfo info = new ProgressInfo();
            info.Amount = allItems.Count;

            foreach (IBaseItem item in allItems)
            {
                info.Count++;
                if (backgroundWorkerRecursiveAnalyse.WorkerReportsProgress)
                {
                    backgroundWorkerRecursiveAnalyse.ReportProgress(0, info);
                }

                // A fresh visited list for each starting item, so ids seen in one walk do not
                // count as visited in the next.
                List<Guid> parentIds = new List<Guid>();
                CheckItemForRecursiveParent(item, ref parentIds);
            }
        }

        /// <summary>
        /// Adds the item to the visited ids, then follows ParentItemId upward one item at a time.
        /// It returns true when the parent is already among the visited ids, recording the current
        /// item. Example: A's parent is B, B's parent is C, C's parent is A. Starting at A the walk
        /// visits A, B, C and records C; starting at B it records A; starting at C it records B. An
        /// item D under A visits D, A, B, C and records only C again.
        /// </summary>
        private bool CheckItemForRecursiveParent(IBaseItem item, ref List<Guid> parentIds)
        {
            parentIds.Add(item.ItemId);

            // A root item ends the walk; its chain cannot loop.
            if (item.ParentItemId.Equals(Guid.Empty))
            {
                return false;
            }

            if (parentIds.Contains(item.ParentItemId))
            {
                // The same item can close the loop for several starting items, as C does for both
                // A and D in the example above, so it is added only once.
                if (!m_RecursiveIds.Contains(item.ItemId))
                {
                    m_RecursiveIds.Add(item.ItemId);
                }
                return true;
            }

            // Each step reads the parent from DataAccessor rather than from the list loaded in
            // DoWork. A parent id that names no item ends the walk without recording anything; the
            // lost-items check covers that case.
            IBaseItem parentItem = DataAccessor.BaseItemGet(item.ParentItemId);
            if (parentItem == null)
            {
                return false;
            }
            if (CheckItemForRecursiveParent(parentItem, ref parentIds))
            {
                return true;
            }

            return false;
        }
        #endregion

        #region Analyse/Fix LostItems
        /// <summary>
        /// Passing true locks the page's Next, Back and Cancel buttons and the Analyse button and
        /// shows the wait cursor; false restores all of them. Fix and Show List are handled by the
        /// click and completed handlers.
        /// </summary>
        private void CustomizeButtonsLostItems(Boolean backgroundWorkerActive)
        {
            if (backgroundWorkerActive)
            {
                wizardPageLostItems.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageLostItems.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageLostItems.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;

                buttonXLostItemsAnalyse.Enabled = false;

                this.Cursor = Cursors.WaitCursor;
                Cursor.Current = Cursors.WaitCursor;
            }
            else
            {
                wizardPageLostItems.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageLostItems.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageLostItems.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;

                buttonXLostItemsAnalyse.Enabled = true;

                this.Cursor = Cursors.Default;
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Fix and Show List are disabled so the list cannot be changed or displayed while items
        /// are being removed; the transaction opens before the worker starts.
        /// </summary>
        private void buttonXLostItemsFix_Click(object sender, EventArgs e)
        {
            CustomizeButtonsLostItems(true);

            buttonXLostItemsFix.Enabled = false;
            buttonXShowListLostItems.Enabled = false;

            DataAccessor.StartTransaction();
            backgroundWorkerLostItemsFix.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void backgroundWorkerLostItemsFix_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            DataAccessor.TurnOffChangeLog = false;
            // The && short-circuits, so e.Result is read only when DoWork returned without an
            // exception; otherwise the transaction is rolled back and the cancelled text is shown.
            if ((e.Error == null) && (((bool)e.Result) == true))
            {
                // Commit transaction
                DataAccessor.EndTransaction(true);

                labelXLostItemsFixResult.Text = Resources.Optimizer_LostItemsRemoved;
                labelXLostItemsFixResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Rollback transaction
                DataAccessor.EndTransaction(false);

                labelXLostItemsFixResult.Text = Resources.Optimizer_ActionCancelled;
                labelXLostItemsFixResult.Image = CloudAdminResources.Images.warning16;
            }

            CustomizeButtonsLostItems(false);
        }

        private void backgroundWorkerLostItemsFix_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXLostItemsFixResult.Text = String.Format(Resources.Optimizer_LostItemsFixProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Removes every id listed by the last lost-items analysis, with the change log off; the
        /// completed handler or StartOptimizer switches it back on.
        /// </summary>
        private void backgroundWorkerLostItemsFix_DoWork(object sender, DoWorkEventArgs e)
        {
            DataAccessor.TurnOffChangeLog = true;
            ProgressInfo info = new ProgressInfo();
            info.Amount = m_LostBaseItemIds.Count;

            foreach (Guid id in m_LostBaseItemIds)
            {
                info.Count++;
                if (backgroundWorkerLostItemsFix.WorkerReportsProgress)
                {
                    backgroundWorkerLostItemsFix.ReportProgress(0, info);
                }

                DataAccessor.BaseItemRemove(id);
            }

            e.Result = true;
        }

        /// <summary>
        /// The list is not reset here; the DoWork handler clears it when it starts.
        /// </summary>
        private void buttonXLostItemsAnalyse_Click(object sender, EventArgs e)
        {
            buttonXLostItemsFix.Enabled = false;
            buttonXShowListLostItems.Enabled = false;

            CustomizeButtonsLostItems(true);
            backgroundWorkerLostItemsAnalyse.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void backgroundWorkerLostItems_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            CustomizeButtonsLostItems(false);

            // The count shown is the number of ids the analysis listed; the list is left intact
            // for Fix and Show List.
            if (m_LostBaseItemIds.Count == 0)
            {
                labelXLostItemsAnalyseResult.Text = Resources.Optimizer_NoLostItemsFound;
                labelXLostItemsAnalyseResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                buttonXLostItemsFix.Enabled = true;
                buttonXShowListLostItems.Enabled = true;
                labelXLostItemsAnalyseResult.Image = CloudAdminResources.Images.warning16;
                labelXLostItemsAnalyseResult.Text = String.Format(Resources.Optimizer_LostItemsFound, m_LostBaseItemIds.Count);
            }
        }

        private void backgroundWorkerLostItems_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXLostItemsAnalyseResult.Text = String.Format(Resources.Optimizer_LostItemsAnalyseProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// An item is listed when its ParentItemId is not empty and no item in the freshly loaded
        /// list has that id. Every item is checked against the whole list, so the work grows with
        /// the square of the item count. Example: items A (root), B (parent A) and C (parent X,
        /// which is absent): A is skipped as a root, B finds A, and only C is listed.
        /// </summary>
        private void backgroundWorkerLostItems_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

            if (m_LostBaseItemIds != null)
            {
                m_LostBaseItemIds.Clear();
            }
            else
            {
                m_LostBaseItemIds = new List<Guid>();
            }

            List<IBaseItem> allItems = DataAccessor.BaseItemGetAll();
            ProgressInfo info = new ProgressInfo();
            info.Amount = allItems.Count;

            foreach (IBaseItem item in allItems)
            {
                info.Count++;
                if (backgroundWorkerLostItemsAnalyse.WorkerReportsProgress)
                {
                    backgroundWorkerLostItemsAnalyse.ReportProgress(0, info);
                }

                if (item.ParentItemId.Equals(Guid.Empty))
                {
                    continue;
                }

                // Without administrator rights shared items, whose UserId is Guid.Empty, are
                // skipped, so only personal items can be listed and removed.
                if (!DataAccessor.SecurityIsAdministrator())
                {
                    if (item.UserId.Equals(Guid.Empty))
                    {
                        continue;
                    }
                }

                Predicate<IBaseItem> predi = delegate(IBaseItem cp)
                {
                    return item.ParentItemId.Equals(cp.ItemId);
                };

               // Find searches the same snapshot loaded at the start, so a parent removed by
               // another user during the run is not noticed.
               IBaseItem parentItem = allItems.Find(predi);

                if (parentItem == null)
                {
                    m_LostBaseItemIds.Add(item.ItemId);
                }
            }
        }
        #endregion

        #region Analyse/Fix LostProperties
        private void backgroundWorkerLostPropertiesFix_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Unlike the other fix handlers, this one restores the controls before the change log
            // and the transaction are handled. The success text reuses the lost-items resource.
            CustomizeButtonsLostProperties(false);
            DataAccessor.TurnOffChangeLog = false;

            if ((e.Error == null) && (((bool)e.Result) == true))
            {
                // Commit transaction
                DataAccessor.EndTransaction(true);

                labelXLostPropertiesFixResult.Text = Resources.Optimizer_LostItemsRemoved;
                labelXLostPropertiesFixResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Rollback transaction
                DataAccessor.EndTransaction(false);

                labelXLostPropertiesFixResult.Text = Resources.Optimizer_ActionCancelled;
                labelXLostPropertiesFixResult.Image = CloudAdminResources.Images.warning16;
            }
        }

        private void backgroundWorkerLostPropertiesFix_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXLostPropertiesFixResult.Text = String.Format(Resources.Optimizer_LostPropertiesFixProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Removes the orphaned data records first and the orphaned usage records second. The
        /// progress total is the sum of both lists, so the counter runs on across the two loops:
        /// with three data records and two usage records it goes 1 of 5 up to 5 of 5.
        /// </summary>
        private void backgroundWorkerLostPropertiesFix_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

            DataAccessor.TurnOffChangeLog = true;
            ProgressInfo info = new ProgressInfo();
            info.Amount = m_LostPropertiesData.Count + m_LostPropertiesUsage.Count;

            foreach (IPropertiesItemData toDelete in m_LostPropertiesData)
            {
                info.Count++;
                if (backgroundWorkerLostPropertiesFix.WorkerReportsProgress)
                {
                    backgroundWorkerLostPropertiesFix.ReportProgress(0, info);
                }

                DataAccessor.PropertiesRemove(toDelete);
            }

            foreach (IPropertiesItemUsage toDelete in m_LostPropertiesUsage)
            {
                info.Count++;
                if (backgroundWorkerLostPropertiesFix.WorkerReportsProgress)
                {
                    backgroundWorkerLostPropertiesFix.ReportProgress(0, info);
                }

                DataAccessor.PropertiesUsageRemove(toDelete);
            }

            e.Result = true;
        }

        private void CustomizeButtonsLostProperties(Boolean backgroundWorkerActive)
        {
            if (backgroundWorkerActive)
            {
                wizardPageLostProperties.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageLostProperties.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageLostProperties.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;

                buttonXLostPropertiesAnalyse.Enabled = false;
                this.Cursor = Cursors.WaitCursor;
                Cursor.Current = Cursors.WaitCursor;
            }
            else
            {
                wizardPageLostProperties.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageLostProperties.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageLostProperties.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;

                buttonXLostPropertiesAnalyse.Enabled = true;
                this.Cursor = Cursors.Default;
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Fix is disabled while the analysis runs and is enabled again only when a record is
        /// found.
        /// </summary>
        private void buttonXLostPropertiesAnalyse_Click(object sender, EventArgs e)
        {
            buttonXLostPropertiesFix.Enabled = false;

            CustomizeButtonsLostProperties(true);
            backgroundWorkerLostPropertiesAnalyse.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void buttonXLostPropertiesFix_Click(object sender, EventArgs e)
        {
            // The page is locked and Fix disabled before the transaction opens, so Fix cannot be
            // pressed a second time while the worker runs.
            CustomizeButtonsLostProperties(true);
            buttonXLostPropertiesFix.Enabled = false;

            DataAccessor.StartTransaction();
            backgroundWorkerLostPropertiesFix.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void backgroundWorkerLostProperties_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            CustomizeButtonsLostProperties(false);

            // Fix is enabled when either list has entries; the result text gets the data count and
            // the usage count as two separate format arguments.
            if ((m_LostPropertiesData.Count == 0) && (m_LostPropertiesUsage.Count == 0))
            {
                labelXLostPropertiesAnalyseResult.Text = Resources.Optimizer_NoLostPropertiesFound;
                labelXLostPropertiesAnalyseResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                buttonXLostPropertiesFix.Enabled = true;
                labelXLostPropertiesAnalyseResult.Image = CloudAdminResources.Images.warning16;
                labelXLostPropertiesAnalyseResult.Text = String.Format(Resources.Optimizer_LostPropertiesFound, m_LostPropertiesData.Count, m_LostPropertiesUsage.Count);
            }
            this.Cursor = Cursors.Default;
        }

        private void backgroundWorkerLostProperties_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXLostPropertiesAnalyseResult.Text = String.Format(Resources.Optimizer_LostPropertiesAnalyseProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Loads all items, usage records and property records once, then lists every record whose
        /// ItemId matches no loaded item. The progress total is the number of property records plus
        /// the number of usage records.
        /// </summary>
        private void backgroundWorkerLostProperties_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

            if (m_LostPropertiesData != null)
            {
                m_LostPropertiesData.Clear();
            }
            else
            {
                m_LostPropertiesData = new List<IPropertiesItemData>();
            }

            if (m_LostPropertiesUsage != null)
            {
                m_LostPropertiesUsage.Clear();
            }
            else
            {
                m_LostPropertiesUsage = new List<IPropertiesItemUsage>();
            }

            List<IBaseItem> allItems = DataAccessor.BaseItemGetAll();
            List<IPropertiesItemUsage> allUsage = DataAccessor.PropertiesUsageGetAll();
            List<IPropertiesItemData> allItemProperties = DataAccessor.PropertiesGetAll();

            ProgressInfo info = new ProgressInfo();
            info.Amount = allItemProperties.Count + allUsage.Count;

            foreach (IPropertiesItemData itemProperties in allItemProperties)
            {
                info.Count++;
                if (backgroundWorkerLostPropertiesAnalyse.WorkerReportsProgress)
                {
                    backgroundWorkerLostPropertiesAnalyse.ReportProgress(0, info);
                }

                // Records keyed to the settings id or to the default connection id are never
                // listed, whether or not an item with that id exists.
                if (itemProperties.ItemId.Equals(ConfigDataAccessor.SettingsId))
                {
                    continue;
                }

                if (itemProperties.ItemId.Equals(DataAccessor.ID_DEFAULT_CONNECTION))
                {
                    continue;
                }

                // Without administrator rights shared records, whose UserId is Guid.Empty, are
                // skipped, so only personal records can be listed.
                if (!DataAccessor.SecurityIsAdministrator())
                {
                    if (itemProperties.UserId.Equals(Guid.Empty))
                    {
                        continue;
                    }
                }


                Predicate<IBaseItem> predi = delegate(IBaseItem cp)
                {
                    return itemProperties.ItemId.Equals(cp.ItemId);
                };

               IBaseItem parentItem = allItems.Find(predi);

                if (parentItem == null)
                {
                    m_LostPropertiesData.Add(itemProperties);
                }
            }

            // Usage records follow the same three skip rules as the data records above, and are
            // listed when no loaded item has their ItemId.
            foreach (IPropertiesItemUsage itemUsage in allUsage)
            {
                info.Count++;
                if (backgroundWorkerLostPropertiesAnalyse.WorkerReportsProgress)
                {
                    backgroundWorkerLostPropertiesAnalyse.ReportProgress(0, info);
                }

                if (itemUsage.ItemId.Equals(ConfigDataAccessor.SettingsId))
                {
                    continue;
                }

                if (itemUsage.ItemId.Equals(DataAccessor.ID_DEFAULT_CONNECTION))
                {
                    continue;
                }

                if (!DataAccessor.SecurityIsAdministrator())
                {
                    if (itemUsage.UserId.Equals(Guid.Empty))
                    {
                        continue;
                    }
                }


                Predicate<IBaseItem> predi = delegate(IBaseItem cp)
                {
                   return itemUsage.ItemId.Equals(cp.ItemId);
                };

               IBaseItem parentItem = allItems.Find(predi);

                if (parentItem == null)
                {
                    m_LostPropertiesUsage.Add(itemUsage);
                }
            }
        }
        #endregion

        #region Analyse/Fix Parent Child Equal Properties
        private void backgroundWorkerEqualParentChildFix_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Controls are restored first; commit happens only when DoWork returned without an
            // exception and set a true result, otherwise the transaction is rolled back.
            CustomizeButtonsEqualParentChild(false);
            DataAccessor.TurnOffChangeLog = false;

            if ((e.Error == null) && (((bool)e.Result) == true))
            {
                // Commit transaction
                DataAccessor.EndTransaction(true);

                labelXEqualParentChildFixResult.Text = Resources.Optimizer_StandardChildEqualsStandardParentChanged;
                labelXEqualParentChildFixResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Rollback transaction
                DataAccessor.EndTransaction(false);

                labelXEqualParentChildFixResult.Text = Resources.Optimizer_ActionCancelled;
                labelXEqualParentChildFixResult.Image = CloudAdminResources.Images.warning16;
            }
        }

        private void backgroundWorkerEqualParentChildFix_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXEqualParentChildFixResult.Text = String.Format(Resources.Optimizer_EqualParentChildFixProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// For each listed child record, removes the record and then adjusts the child's usage for
        /// that property id. Only a usage of type CurrentProperties is changed, to
        /// InheritedOverrided; any other usage type is left as it is.
        /// </summary>
        private void backgroundWorkerEqualParentChildFix_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;
            DataAccessor.TurnOffChangeLog = true;
            ProgressInfo info = new ProgressInfo();

            info.Amount = m_StandardChildEqualsStandardParentProps.Count;

            foreach (IPropertiesItemData item in m_StandardChildEqualsStandardParentProps)
            {
                info.Count++;
                if (backgroundWorkerEqualParentChildFix.WorkerReportsProgress)
                {
                    backgroundWorkerEqualParentChildFix.ReportProgress(0, info);
                }

                DataAccessor.PropertiesRemove(item);

                // The usage lookup takes the item id and property id but no user id, so the same
                // usage record is found for a shared and for a personal copy of the property.
                IPropertiesItemUsage itemUsage = DataAccessor.PropertiesUsageGet(item.ItemId, item.PropertiesId);
                if (itemUsage != null && itemUsage.UsageType == PropertiesUsageTypes.CurrentProperties)
                {
                    itemUsage.UsageType = PropertiesUsageTypes.InheritedOverrided;
                    DataAccessor.PropertiesUsageSet(itemUsage);
                }
            }

            e.Result = true;
        }

        private void CustomizeButtonsEqualParentChild(Boolean backgroundWorkerActive)
        {
            if (backgroundWorkerActive)
            {
                wizardPageChildEqualsParent.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageChildEqualsParent.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageChildEqualsParent.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;

                buttonXEqualParentChildAnalyse.Enabled = false;
                this.Cursor = Cursors.WaitCursor;
                Cursor.Current = Cursors.WaitCursor;
            }
            else
            {
                wizardPageChildEqualsParent.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageChildEqualsParent.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageChildEqualsParent.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;

                buttonXEqualParentChildAnalyse.Enabled = true;

                this.Cursor = Cursors.Default;
                Cursor.Current = Cursors.Default;
            }
        }

        private void buttonXEqualParentChildAnalyse_Click(object sender, EventArgs e)
        {
            // The page is locked while the analysis runs; the completed handler unlocks it and
            // enables Fix only when records were found.
            CustomizeButtonsEqualParentChild(true);

            backgroundWorkerEqualParentChildAnalyse.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void buttonXEqualParentChildFix_Click(object sender, EventArgs e)
        {
            CustomizeButtonsEqualParentChild(true);
            buttonXEqualParentChildFix.Enabled = false;

            DataAccessor.StartTransaction();
            backgroundWorkerEqualParentChildFix.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void backgroundWorkerEqualParentChild_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            CustomizeButtonsEqualParentChild(false);

            // The count shown is the number of child records that will be removed, not the number
            // of items involved.
            if (m_StandardChildEqualsStandardParentProps.Count == 0)
            {
                labelXEqualParentChildAnalyseResult.Text = Resources.Optimizer_NoStandardChildEqualsStandardParent;
                labelXEqualParentChildAnalyseResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                buttonXEqualParentChildFix.Enabled = true;
                labelXEqualParentChildAnalyseResult.Image = CloudAdminResources.Images.warning16;
                labelXEqualParentChildAnalyseResult.Text = String.Format(Resources.Optimizer_StandardChildEqualsStandardParent, m_StandardChildEqualsStandardParentProps.Count);
            }
        }

        private void backgroundWorkerEqualParentChild_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXEqualParentChildAnalyseResult.Text = String.Format(Resources.Optimizer_EqualParentChildAnalyseProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// For every item that has a parent, except the settings item and the default connection,
        /// compares each child record that has text with the parent's record of the same property
        /// id and user id. Text is compared with string equality, so it must match exactly.
        /// Example: child and parent both hold property P for user U with text x, so the child
        /// record is listed; a parent record for P with a different user does not match.
        /// </summary>
        private void backgroundWorkerEqualParentChild_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

            if (m_StandardChildEqualsStandardParentProps == null)
            {
                m_StandardChildEqualsStandardParentProps = new List<IPropertiesItemData>();
            }
            else
            {
                m_StandardChildEqualsStandardParentProps.Clear();
            }

            List<IBaseItem> allItems = DataAccessor.BaseItemGetAll();

            ProgressInfo info = new ProgressInfo();
            info.Amount = allItems.Count;

            foreach (IBaseItem item in allItems)
            {
                info.Count++;
                if (backgroundWorkerEqualParentChildAnalyse.WorkerReportsProgress)
                {
                    backgroundWorkerEqualParentChildAnalyse.ReportProgress(0, info);
                }

                if (item.ItemId.Equals(ConfigDataAccessor.SettingsId))
                {
                    continue;
                }

                if (item.ItemId.Equals(DataAccessor.ID_DEFAULT_CONNECTION))
                {
                    continue;
                }

                if (item.ParentItemId.Equals(Guid.Empty))
                {
                    continue;
                }

                // Two reads per item, one for the item and one for its parent. The parent's
                // records are searched with Find for each child record.
                List<IPropertiesItemData> childItemAllProperties = DataAccessor.PropertiesGetAll(item.ItemId);
                List<IPropertiesItemData> parentItemAllProperties = DataAccessor.PropertiesGetAll(item.ParentItemId);

                foreach (IPropertiesItemData props in childItemAllProperties)
                {
                    // Records with empty or null text are never listed, even when the parent's
                    // text is empty too.
                    if (string.IsNullOrEmpty(props.XmlData))
                    {
                        continue;
                    }

                    Predicate<IPropertiesItemData> predi = delegate(IPropertiesItemData cp)
                    {
                        return (cp.PropertiesId.Equals(props.PropertiesId) && cp.UserId.Equals(props.UserId));
                    };

                    IPropertiesItemData parentProps = parentItemAllProperties.Find(predi);

                    if (parentProps != null && parentProps.XmlData == props.XmlData)
                    {
                        m_StandardChildEqualsStandardParentProps.Add(props);
                    }
                }
            }
        }
        #endregion

        #region Analyse/Fix Merge Properties
        private void backgroundWorkerMergePropertiesFix_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Controls are restored first; the success text reuses the child-equals-parent
            // resource.
            CustomizeButtonsMergeProperties(false);
            DataAccessor.TurnOffChangeLog = false;

            if ((e.Error == null) && (((bool)e.Result) == true))
            {
                // Commit transaction
                DataAccessor.EndTransaction(true);

                labelXMergePropertiesFixResult.Text = Resources.Optimizer_StandardChildEqualsStandardParentChanged;
                labelXMergePropertiesFixResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Rollback transaction
                DataAccessor.EndTransaction(false);

                labelXMergePropertiesFixResult.Text = Resources.Optimizer_ActionCancelled;
                labelXMergePropertiesFixResult.Image = CloudAdminResources.Images.warning16;
            }
        }

        private void backgroundWorkerMergePropertiesFix_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXMergePropertiesFixResult.Text = String.Format(Resources.Optimizer_MergePropertiesFixProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Applies the groups found by the merge analysis. For each parent item and property id, the
        /// first XmlData held by more than one child has every child copy deleted and one copy
        /// written to the parent. Example: children A and B both hold shared setting P with text "x". Both
        /// copies are removed, their usage becomes InheritedOverrided, and the parent gets one
        /// shared P = "x".
        /// </summary>
        private void backgroundWorkerMergePropertiesFix_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

                // All property records are loaded once before any change, so the parent lookups
                // below read this snapshot and do not see records written earlier in the same run.
                List<IPropertiesItemData> allProperties = DataAccessor.PropertiesGetAll();

                ProgressInfo info = new ProgressInfo();
                // The total is the number of pairs that had a group, but the counter rises for
                // every property id of every visited item. Example: a parent with three property
                // ids of which only one has a group gives a total of 1 and counts 1, 2 and 3.
                info.Amount = m_ItemsFoundToMerge;
                DataAccessor.TurnOffChangeLog = true;

                foreach (Guid itemId in m_EqualProperties.Keys)
                {
                    Dictionary<Guid, Dictionary<string, List<ItemAndUser>>> peqProperties = m_EqualProperties[itemId];
                    foreach (Guid propsId in peqProperties.Keys)
                    {
                        info.Count++;
                        if (backgroundWorkerMergePropertiesFix.WorkerReportsProgress)
                        {
                            backgroundWorkerMergePropertiesFix.ReportProgress(0, info);
                        }

                        Dictionary<string, List<ItemAndUser>> pData = peqProperties[propsId];

                        foreach (string xmlData in pData.Keys)
                        {
                            List<ItemAndUser> dataItems = pData[xmlData];
                            // A text held by only one child is skipped; the loop goes on to the
                            // next text of the same property id.
                            if (dataItems.Count > 1)
                            {
                                Predicate<IPropertiesItemData> predi = delegate(IPropertiesItemData cp)
                                {
                                    // Matches the parent's record for this property id whatever
                                    // its user id; Find returns the first such record in the
                                    // snapshot.
                                    return cp.PropertiesId.Equals(propsId) && cp.ItemId.Equals(itemId);
                                };

                                IPropertiesItemData parentItem = allProperties.Find(predi);

                                if (parentItem != null)
                                {
                                    // When the parent already holds this property with a different
                                    // text, the break leaves the text loop, so nothing is merged
                                    // for this property id. If the parent already holds the same
                                    // text, the children's copies are still removed and the
                                    // parent's record is written again.
                                    if (parentItem.XmlData != xmlData)
                                    {
                                        break;
                                    }
                                }

                                // Becomes true when the group contains a shared copy, that is one
                                // whose UserId is Guid.Empty; only then is a shared copy written
                                // to the parent.
                                bool userAllreadyExist = false;
                                List<Guid> parentItemUserIds = new List<Guid>();

                                foreach (ItemAndUser itemUser in dataItems)
                                {
                                    if (itemUser.UserId.Equals(Guid.Empty))
                                    {
                                        userAllreadyExist = true;

                                        IPropertiesItemData toDelete = new PropertiesItemData();
                                        toDelete.ItemId = itemUser.ItemId;
                                        toDelete.PropertiesId = propsId;
                                        toDelete.UserId = Guid.Empty;

                                        IPropertiesItemUsage itemUsage = DataAccessor.PropertiesUsageGet(itemUser.ItemId, propsId);
                                        // Only a usage of type CurrentProperties changes to
                                        // InheritedOverrided; the usage is updated before the
                                        // record is removed.
                                        if (itemUsage != null && itemUsage.UsageType == PropertiesUsageTypes.CurrentProperties)
                                        {
                                            itemUsage.UsageType = PropertiesUsageTypes.InheritedOverrided;
                                            DataAccessor.PropertiesUsageSet(itemUsage);
                                        }

                                        // The record to remove is described only by item id,
                                        // property id and user id; the text is not needed for the
                                        // removal.
                                        DataAccessor.PropertiesRemove(toDelete);
                                    }
                                    else
                                    {
                                        // A personal child copy: usage switches from
                                        // InheritedCredential to InheritedOverrided. Each user
                                        // seen here gets a personal copy on the parent.
                                        parentItemUserIds.Add(itemUser.UserId);

                                        IPropertiesItemData toDelete = new PropertiesItemData();
                                        toDelete.ItemId = itemUser.ItemId;
                                        toDelete.PropertiesId = propsId;
                                        toDelete.UserId = itemUser.UserId;

                                        IPropertiesItemUsage itemUsage = DataAccessor.PropertiesUsageGet(itemUser.ItemId, propsId);
                                        if (itemUsage != null && itemUsage.UsageType == PropertiesUsageTypes.InheritedCredential)
                                        {
                                            itemUsage.UsageType = PropertiesUsageTypes.InheritedOverrided;
                                            DataAccessor.PropertiesUsageSet(itemUsage);
                                        }

                                        DataAccessor.PropertiesRemove(toDelete);
                                    }
                                }

                                // One shared record is written for the parent, with the group's
                                // text, regardless of how many shared child copies were removed.
                                if (userAllreadyExist)
                                {
                                    DataAccessor.PropertiesSet(new PropertiesItemData()
                                    {
                                        ItemId = itemId,
                                        PropertiesId = propsId,
                                        UserId = Guid.Empty,
                                        XmlData = xmlData
                                    });
                                }

                                // Written in addition to the shared copy when the group also held
                                // personal copies, one per user.
                                foreach (Guid parentItemUserId in parentItemUserIds)
                                {
                                    DataAccessor.PropertiesSet(new PropertiesItemData()
                                    {
                                        ItemId = itemId,
                                        PropertiesId = propsId,
                                        UserId = parentItemUserId,
                                        XmlData = xmlData
                                    });
                                }

                                // The parent holds one text per property id, so only this first
                                // group moves up, as MergePropertiesAfterCheck counts it; the other
                                // texts stay on their children.
                                break;
                            }
                        }
                    }
                }
                // Set only after every group was processed; an exception skips it and goes to the
                // catch below.
                e.Result = true;
            }
            catch (Exception ex)
            {
                // The exception is rethrown, so the worker reports it in e.Error and the completed
                // handler rolls back. On the StartOptimizer path it propagates to the caller
                // instead.
                e.Result = false;
                throw ex;
            }
        }

        /// <summary>
        /// This page toggles the Finish button instead of Next, because the merge page is the last
        /// page of the wizard; Back, Cancel and Analyse follow the same pattern as the other pages.
        /// </summary>
        private void CustomizeButtonsMergeProperties(Boolean backgroundWorkerActive)
        {
            if (backgroundWorkerActive)
            {
                wizardPageMergeProperties.FinishButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageMergeProperties.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageMergeProperties.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;

                buttonXMergePropertiesAnalyse.Enabled = false;
                this.Cursor = Cursors.WaitCursor;
                Cursor.Current = Cursors.WaitCursor;
            }
            else
            {
                wizardPageMergeProperties.FinishButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageMergeProperties.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageMergeProperties.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;

                buttonXMergePropertiesAnalyse.Enabled = true;

                this.Cursor = Cursors.Default;
                Cursor.Current = Cursors.Default;
            }
        }

        private void buttonXMergePropertiesAnalyse_Click(object sender, EventArgs e)
        {
            CustomizeButtonsMergeProperties(true);

            backgroundWorkerMergePropertiesAnalyse.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void buttonXMergePropertiesFix_Click(object sender, EventArgs e)
        {
            // The page is locked and Fix disabled before the transaction opens, so the same groups
            // cannot be applied twice at once.
            CustomizeButtonsMergeProperties(true);
            buttonXMergePropertiesFix.Enabled = false;

            DataAccessor.StartTransaction();
            backgroundWorkerMergePropertiesFix.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        /// <summary>
        /// Counts the (parent item, property id) pairs that have at least one text held by two or
        /// more children. The break stops after the first such text, so each pair counts once.
        /// Example: parent A with property P holding x for children c1 and c2 and y for c3 and c4,
        /// and property Q holding z for c1 only, counts 1.
        /// </summary>
        private void MergePropertiesAfterCheck()
        {
            m_ItemsFoundToMerge = 0;
            foreach (Guid itemId in m_EqualProperties.Keys)
            {
                Dictionary<Guid, Dictionary<string, List<ItemAndUser>>> peqProperties = m_EqualProperties[itemId];
                foreach (Guid propsId in peqProperties.Keys)
                {
                    Dictionary<string, List<ItemAndUser>> pData = peqProperties[propsId];

                    foreach (string xmlData in pData.Keys)
                    {
                        if (pData[xmlData].Count > 1)
                        {
                            m_ItemsFoundToMerge++;
                            break;
                        }
                    }
                }
            }
        }

        private void backgroundWorkerMergeProperties_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            this.CustomizeButtonsMergeProperties(false);
            this.buttonXMergePropertiesAnalyse.Enabled = true;

            // The analysis DoWork leaves the count unset, so it is computed here on the UI thread
            // before the result is shown.
            MergePropertiesAfterCheck();

            if (m_ItemsFoundToMerge == 0)
            {
                labelXMergePropertiesAnalyseResult.Text = Resources.Optimizer_NoMergeProperties;
                labelXMergePropertiesAnalyseResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Fix is enabled only when at least one pair has a group; the message shows the
                // pair count, not the number of records.
                buttonXMergePropertiesFix.Enabled = true;
                labelXMergePropertiesAnalyseResult.Image = CloudAdminResources.Images.warning16;
                labelXMergePropertiesAnalyseResult.Text = String.Format(Resources.Optimizer_MergeProperties, m_ItemsFoundToMerge);
            }
        }

        private void backgroundWorkerMergeProperties_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXMergePropertiesAnalyseResult.Text = String.Format(Resources.Optimizer_MergePropertiesAnalyseProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Depth first from one item: registers the item in m_EqualProperties, groups its direct
        /// children's records by property id and exact text, then repeats for each child. A child
        /// record is skipped when the item itself already holds any record for that property id,
        /// whatever the user of either record. Example: the item holds P for user U; a child's
        /// shared P with text x is skipped.
        /// </summary>
        private void CheckItemMergeChildProperties(IBaseItem item, ref ProgressInfo info, List<Guid> ignoreIds)
        {
            Dictionary<Guid, Dictionary<string, List<ItemAndUser>>> peqProperties =
                new Dictionary<Guid, Dictionary<string, List<ItemAndUser>>>();
            // Each item may be reached only once from the roots: Dictionary.Add throws
            // ArgumentException for a key that is already present.
            m_EqualProperties.Add(item.ItemId, peqProperties);

            List<IPropertiesItemData> itemAllProperties = DataAccessor.PropertiesGetAll(item.ItemId);
            List<IBaseItem> allItems = DataAccessor.BaseItemGetChilds(item.ItemId);

            // The counter rises once per visited item. The total is the count of all items, so
            // items not reachable from any root leave the counter below the total at the end.
            info.Count++;
            if (backgroundWorkerMergePropertiesAnalyse.WorkerReportsProgress)
            {
                backgroundWorkerMergePropertiesAnalyse.ReportProgress(0, info);
            }

            // An item without children keeps an empty entry, which the fix and the counting loops
            // pass over.
            if (allItems == null || allItems.Count == 0)
            {
                return;
            }

            List<IPropertiesItemData> childItemAllProperties = new List<IPropertiesItemData>();

            foreach (IBaseItem childItem in allItems)
            {
                List<IPropertiesItemData> List2 = DataAccessor.PropertiesGetAll(childItem.ItemId);
                childItemAllProperties.AddRange(List2);
            }

            foreach (IPropertiesItemData props in childItemAllProperties)
            {
                // Without administrator rights shared child records, whose UserId is Guid.Empty,
                // are not grouped.
                if (!m_IsAdmin)
                {
                    if (props.UserId.Equals(Guid.Empty))
                    {
                       continue;
                    }
                }
                     
                // Property ids in ignoreIds, and settings with null text, are never grouped or
                // merged.
                if (!ignoreIds.Contains(props.PropertiesId) && props.XmlData != null)
                {
                    IPropertiesItemData itemProps = itemAllProperties.Find(
                        cp =>
                        {
                            return props.PropertiesId.Equals(cp.PropertiesId) &&
                                    props.UserId.Equals(Guid.Empty);
                        }
                        );

                    IPropertiesItemData itemProps2 = itemAllProperties.Find(
                       cp =>
                       {
                           return props.PropertiesId.Equals(cp.PropertiesId) &&
                                  !props.UserId.Equals(Guid.Empty);
                       }
                       );

                    if (props.UserId.Equals(Guid.Empty) && itemProps != null ||
                        !props.UserId.Equals(Guid.Empty) && itemProps2 != null)
                    {
                        continue;
                    }

                    // The nested dictionaries are created on first use. Example: children c1 and
                    // c2 both hold P with text x for no user; the entry becomes P, then x, then
                    // the pairs (c1, empty) and (c2, empty).
                    Dictionary<string, List<ItemAndUser>> pData = null;
                    if (peqProperties.ContainsKey(props.PropertiesId))
                    {
                        pData = peqProperties[props.PropertiesId];
                    }
                    else
                    {
                        pData = new Dictionary<string, List<ItemAndUser>>();
                        peqProperties.Add(props.PropertiesId, pData);
                    }

                    List<ItemAndUser> userItems = null;
                    if (pData.ContainsKey(props.XmlData))
                    {
                        userItems = pData[props.XmlData];
                    }
                    else
                    {
                        userItems = new List<ItemAndUser>();
                        pData.Add(props.XmlData, userItems);
                    }
                    // The pair records the child's own item id and user id; shared and personal
                    // copies of the same text end up in the same list.
                    userItems.Add(new ItemAndUser(props.ItemId, props.UserId));
                }
            }

            // The children are visited after this item's groups are built, so a parent's entry is
            // always added before the entries of its children.
            foreach (IBaseItem subItem in allItems)
            {
                CheckItemMergeChildProperties(subItem, ref info, ignoreIds);
            }
        }

        /// <summary>
        /// Rebuilds m_EqualProperties from scratch by walking every root item's subtree. Five
        /// property ids are excluded from grouping; the count of groups is computed later by
        /// MergePropertiesAfterCheck.
        /// </summary>
        private void backgroundWorkerMergeProperties_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;

            if (m_EqualProperties != null)
            {
                m_EqualProperties.Clear();
            }
            else
            {
                m_EqualProperties = new Dictionary<Guid, Dictionary<Guid, Dictionary<string, List<ItemAndUser>>>>();
            }

            List<Guid> ignoreProps = new List<Guid>();
            ignoreProps.Add(NodeRolePropertyIds.BaseProperties); //Don't merge Base
            ignoreProps.Add(NodeRolePropertyIds.ConnectionProperties); //Don't merge Connection
            ignoreProps.Add(NodeRolePropertyIds.ExtAppProperties);//Don't merge ExtApp
            ignoreProps.Add(NodeRolePropertyIds.CredentialProperties);//Don't merge Credentials
            ignoreProps.Add(NodeRolePropertyIds.CredAssignment);//Don't merge CredAssignments

            List<IBaseItem> allRootItems = DataAccessor.GetRootItems();
            ProgressInfo info = new ProgressInfo();

            // The progress total is the count of every item in the store, read separately from the
            // root list.
            info.Amount = DataAccessor.BaseItemGetAll().Count;

            foreach (IBaseItem item in allRootItems)
            {
                CheckItemMergeChildProperties(item, ref info, ignoreProps);
            }
        }
        #endregion

        #region Analyse/Fix Invalid favorites

        /// <summary>
        /// Passing true locks the page's Next, Back and Cancel buttons and the Analyse button and
        /// shows the wait cursor; false restores them. Fix is set by the click and completed
        /// handlers.
        /// </summary>
        private void CustomizeButtonsInvalidFavorites(Boolean backgroundWorkerActive)
        {
            if (backgroundWorkerActive)
            {
                wizardPageInvalidFavorites.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageInvalidFavorites.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;
                wizardPageInvalidFavorites.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.False;

                buttonXInvalidFavAnalyse.Enabled = false;
                this.Cursor = Cursors.WaitCursor;
                Cursor.Current = Cursors.WaitCursor;
            }
            else
            {
                wizardPageInvalidFavorites.NextButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageInvalidFavorites.BackButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;
                wizardPageInvalidFavorites.CancelButtonEnabled = DevComponents.DotNetBar.eWizardButtonState.True;

                buttonXInvalidFavAnalyse.Enabled = true;
                this.Cursor = Cursors.Default;
                Cursor.Current = Cursors.Default;
            }
        }

        private void buttonXInvalidFavAnalyse_Click(object sender, EventArgs e)
        {
            buttonXInvalidFavFix.Enabled = false;

            if (m_InvalidFavoritesIds != null)
            {
                m_InvalidFavoritesIds.Clear();
            }

            // A new list is required because the analyse DoWork only appends to it and never
            // creates one.
            m_InvalidFavoritesIds = new List<Guid>();
            CustomizeButtonsInvalidFavorites(true);

            backgroundWorkerInvalidFavAnalyse.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void buttonXInvalidFavFix_Click(object sender, EventArgs e)
        {
            // The page is locked and Fix disabled before the transaction opens, so the removal
            // cannot be started twice.
            CustomizeButtonsInvalidFavorites(true);
            buttonXInvalidFavFix.Enabled = false;

            DataAccessor.StartTransaction();
            backgroundWorkerInvalidFavFix.RunWorkerAsync(System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        private void BackgroundWorkerInvalidFavFix_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The change log is switched back on before the transaction ends. The success text
            // reuses the lost-items resource.
            DataAccessor.TurnOffChangeLog = false;

            if ((e.Error == null) && (((bool)e.Result) == true))
            {
                // Commit transaction
                DataAccessor.EndTransaction(true);

                labelXInvalidFavFixResult.Text = Resources.Optimizer_LostItemsRemoved;
                labelXInvalidFavFixResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                // Rollback transaction
                DataAccessor.EndTransaction(false);

                labelXInvalidFavFixResult.Text = Resources.Optimizer_ActionCancelled;
                labelXInvalidFavFixResult.Image = CloudAdminResources.Images.warning16;
            }

            CustomizeButtonsInvalidFavorites(false);
        }

        private void BackgroundWorkerInvalidFavFix_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXInvalidFavFixResult.Text = String.Format(Resources.Optimizer_InvalidFavFixProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Removes every favorites link item the last analysis listed, with the change log off
        /// until the completed handler or StartOptimizer switches it back on.
        /// </summary>
        private void BackgroundWorkerInvalidFavFix_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;
            DataAccessor.TurnOffChangeLog = true;
            ProgressInfo info = new ProgressInfo();
            info.Amount = m_InvalidFavoritesIds.Count;

            foreach (Guid id in m_InvalidFavoritesIds)
            {
                info.Count++;
                if (backgroundWorkerInvalidFavFix.WorkerReportsProgress)
                {
                    backgroundWorkerInvalidFavFix.ReportProgress(0, info);
                }

                DataAccessor.BaseItemRemove(id);
            }

            e.Result = true;
        }

        private void BackgroundWorkerInvalidFavAnalyse_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            CustomizeButtonsInvalidFavorites(false);

            // The empty case reuses the no-lost-items resource; the found case shows the number of
            // link items that Fix will remove.
            if (m_InvalidFavoritesIds.Count == 0)
            {
                labelXInvalidFavAnalyseResult.Text = Resources.Optimizer_NoLostItemsFound;
                labelXInvalidFavAnalyseResult.Image = CloudAdminResources.Images.check16;
            }
            else
            {
                buttonXInvalidFavFix.Enabled = true;
                labelXInvalidFavAnalyseResult.Image = CloudAdminResources.Images.warning16;
                labelXInvalidFavAnalyseResult.Text = String.Format(Resources.Optimizer_InvalidFavoritesFound, m_InvalidFavoritesIds.Count);
            }
        }

        private void BackgroundWorkerInvalidFavAnalyse_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if (e.UserState is ProgressInfo)
            {
                ProgressInfo info = (ProgressInfo)e.UserState;
                labelXInvalidFavAnalyseResult.Text = String.Format(Resources.Optimizer_InvalidFavAnalyseProgress, info.Count, info.Amount);
            }
        }

        /// <summary>
        /// Loads all items and all items of the favorites link node type, then lists every link
        /// whose ExternalId equals the string form of no item's id. The comparison is ordinal
        /// string equality against Guid.ToString, whose default form uses lowercase hex with
        /// hyphens, so an ExternalId stored in another Guid format does not match.
        /// </summary>
        private void BackgroundWorkerInvalidFavAnalyse_DoWork(object sender, DoWorkEventArgs e)
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = (System.Globalization.CultureInfo)e.Argument;
            List<IBaseItem> allItems = DataAccessor.BaseItemGetAll();
            List<IBaseItem> allFavoriteItems = DataAccessor.BaseItemGetFromNodeType(NodeTypeIds.FavoritesLink);
            ProgressInfo info = new ProgressInfo();
            info.Amount = allFavoriteItems.Count;

            foreach (IBaseItem favItem in allFavoriteItems)
            {
                info.Count++;
                if (backgroundWorkerInvalidFavAnalyse.WorkerReportsProgress)
                {
                    backgroundWorkerInvalidFavAnalyse.ReportProgress(0, info);
                }

                // Non-admins only get personal links listed, matching the "personal items only"
                // note.
                if (!m_IsAdmin && favItem.UserId.Equals(Guid.Empty))
                {
                    continue;
                }

                Predicate<IBaseItem> predi = delegate(IBaseItem cp)
                {
                   return favItem.ExternalId.Equals(cp.ItemId.ToString());
                };

               // Each link is searched against the whole item list, so the work grows with links
               // times items.
               IBaseItem linkedItem = allItems.Find(predi);

                if (linkedItem == null)
                {
                    m_InvalidFavoritesIds.Add(favItem.ItemId);
                }
            }
        }
        #endregion

        /// <summary>
        /// The dialog receives the list field itself as the last analysis left it; the button is
        /// enabled only after an analysis found items.
        /// </summary>
        private void buttonXShowListRecursive_Click(object sender, EventArgs e)
        {
            OptimizerAffectedItems showList = new OptimizerAffectedItems();
            showList.FillList(m_RecursiveIds);
            showList.ShowDialog();
        }

        private void buttonXShowListLostItems_Click(object sender, EventArgs e)
        {
            OptimizerAffectedItems showList = new OptimizerAffectedItems();
            showList.FillList(m_LostBaseItemIds);
            showList.ShowDialog();
        }

        #region helper class
        /// <summary>
        /// Counters shared by reference with the ProgressChanged handlers: Count is the number of
        /// steps reached so far and Amount the total for the current run.
        /// </summary>
        private class ProgressInfo
        {
            public int Count = 0;
            public int Amount = 0;
        }

        /// <summary>
        /// One child property record in a merge group: the child's item id and its user id, which
        /// is Guid.Empty for a shared record.
        /// </summary>
        private class ItemAndUser
        {
            public Guid ItemId;
            public Guid UserId;

            public ItemAndUser(Guid itemId, Guid userId)
            {
                this.ItemId = itemId;
                this.UserId = userId;
            }

            /// <summary>
            /// Two instances are equal when both the user id and the item id match; any other
            /// object type is never equal.
            /// </summary>
            public override bool Equals(object obj)
            {
                if (!(obj is ItemAndUser))
                {
                    return false;
                }

                ItemAndUser itemAndUser = (ItemAndUser)obj;

                return itemAndUser.UserId.Equals(this.UserId) && itemAndUser.ItemId.Equals(this.ItemId);
            }

            public override int GetHashCode()
            {
                return base.GetHashCode();
            }
        }
        #endregion
    }
}
