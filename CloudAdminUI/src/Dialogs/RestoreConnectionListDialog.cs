/*
 * Shows a list of saved connection states as checked entries and returns the ones the user leaves
 * checked. Assigning ConnectionList fills the checked list box through ShowList, which keeps
 * m_ConnectionList in step with the box rows. Reading ConnectionList maps the checked row indices
 * back to those entries.
 */
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.Access;
using CloudAdminResources;
using DevComponents.DotNetBar;
using System.Collections.Generic;

namespace CloudAdminUI.Dialogs
{
    public partial class RestoreConnectionListDialog : Office2007Form
    {
        /// <summary>
        /// Holds only the entries that got a list box row, in row order, so row i matches entry i.
        /// It stays null until the first such entry is added.
        /// </summary>
        private List<ConnStateParams> m_ConnectionList;

        public RestoreConnectionListDialog()
        {
            InitializeComponent();
            LocalizeControls();
        }

        private void LocalizeControls()
        {
            buttonXCancel.Text = Resources.ButtonCancel;
            buttonXContinue.Text = Resources.ButtonContinue;
            labelInfo.Text = Properties.Resources.RestoreConnectionListInfo;
            this.Text = Properties.Resources.RestoreConnectionListTitle;
        }

        public List<ConnStateParams> ConnectionList
        {
            get
            {
                List<ConnStateParams> connectionStateParamsToRestore = new List<ConnStateParams>();
                // Example: three rows with rows 0 and 2 checked yields entries 0 and 2. With no
                // rows there are no checked indices, so a null list is never indexed.
                foreach (int connectedIndex in checkedListBoxRestoreConnections.CheckedIndices)
                {
                    connectionStateParamsToRestore.Add(m_ConnectionList[connectedIndex]);
                }
                return connectionStateParamsToRestore;
            }
            set { ShowList(value); }
        }

        private void ShowList(List<ConnStateParams> connectionList)
        {
            if (connectionList == null) return;

            foreach (ConnStateParams connectionStateParams in connectionList)
            {
                // An entry whose item lookup returns null is skipped both here and in
                // m_ConnectionList, which keeps the indices aligned.
                var item = DataAccessor.BaseItemGet(connectionStateParams.ItemId);
                if (item != null)
                {
                    checkedListBoxRestoreConnections.Items.Add(item.Text, true);
                    
                    if (m_ConnectionList == null)
                    {
                        m_ConnectionList = new List<ConnStateParams>();
                    }
                    m_ConnectionList.Add(connectionStateParams);
                }
            }
        }
    }
}
