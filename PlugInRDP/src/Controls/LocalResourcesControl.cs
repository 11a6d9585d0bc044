/*
 * Shows the local drives available for redirection as checkable children of one three-state root
 * node, followed by a node for drives connected later. InitNodes must run once after construction:
 * it builds the drive nodes from the saved properties and the control's drive list, then derives
 * the root's state. The m_initDone flag is shared by every method that changes check states in
 * code; while it is false, the AfterCheck handler ignores events. The Get methods read the user's
 * choices back, writing each drive's Redirect flag onto the RdpDrive objects held in node tags.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using PlugInRDP.DataObjects;
using PlugInRDP.RDPControl;

namespace PlugInRDP.Controls
{
    public partial class LocalResourcesControl : UserControl
    {
        /// <summary>
        /// Added as the last child of the root by AddDrives. It has no Tag, which keeps it out of
        /// GetDrivesFromTree, but its check still counts toward the root's state.
        /// </summary>
        Node m_dynamicDrivesNode;
        Node treeNode3 = new Node();
        /// <summary>
        /// False until InitNodes finishes, and again during each programmatic check change, so
        /// AfterCheck does not react to the code's own updates.
        /// </summary>
        bool m_initDone;

        public LocalResourcesControl()
        {
            InitializeComponent();

            treeNode3.Name = "tnRootDrives";
            treeNode3.Text = PlugInRDP.Properties.Resources.Properties_LocalResources_LocalDrives2;
            treeNode3.CheckBoxVisible = true;
            treeNode3.CheckBoxThreeState = true;
            treeNode3.Expand();

            tvResources.Nodes.Add(treeNode3);

            m_dynamicDrivesNode = new Node();
            m_dynamicDrivesNode.Text = PlugInRDP.Properties.Resources.Properties_LocalResources_LocalDrivesLater;
            m_dynamicDrivesNode.CheckBoxVisible = true;

            tvResources.AfterCheck += new AdvTreeCellEventHandler(tvResources_AfterCheck);
        }

        public void InitNodes(RDPLocalResourcesProperties props, RdpControl control)
        {
            m_dynamicDrivesNode.Checked = props.DynamicLocalDrives;

            AddDrives(props, control.RdpDrives);

            m_initDone = true;

            FixRootNodesCheckedState(null);
        }

        /// <summary>
        /// With a node, copies its Checked value onto its children first, then recomputes the root;
        /// null skips the copy.
        /// </summary>
        private void FixRootNodesCheckedState(Node node)
        {
            if (node != null)
            {
                m_initDone = false;

                foreach (Node n in node.Nodes)
                {
                    n.Checked = node.Checked;
                }

                m_initDone = true;
            }

            ChangeRootNodeCheckedState(tvResources.Nodes[0]);
        }

        /// <summary>
        /// Example: two drives checked and the later-drives node unchecked gives Indeterminate.
        /// With no children both flags stay true and the result is Checked.
        /// </summary>
        private void ChangeRootNodeCheckedState(Node root)
        {
            m_initDone = false;

            bool allChecked = true;
            bool notChecked = true;

            foreach (Node n in root.Nodes)
            {
                if (!n.Checked)
                {
                    allChecked = false;
                }
                else
                {
                    notChecked = false;
                }
            }

            if (allChecked)
            {
                root.CheckState = CheckState.Checked;
            }
            else if (notChecked)
            {
                root.CheckState = CheckState.Unchecked;
            }
            else
            {
                root.CheckState = CheckState.Indeterminate;
            }

            m_initDone = true;
        }

        public void AddDrives(RDPLocalResourcesProperties props, List<RdpDrive> available)
        {
            Node rootnode = tvResources.Nodes[0];
            if (available != null && available.Count > 0)
            {
                foreach (RdpDrive rdpDrive in available)
                {
                    // Strips NUL characters in place on the caller's objects, which later become
                    // node tags.
                    rdpDrive.Name = rdpDrive.Name.Replace("\0", string.Empty);
                }
                foreach (RdpDrive rdpdrive in available)
                {
                    Node node = new Node();
                    node.Name = rdpdrive.Name.Replace("\0", string.Empty);
                    node.Text = rdpdrive.Name.Replace("\0", string.Empty);
                    node.CheckBoxVisible = true;

                    //Set the initial state of the check box:
                    if (props.LocalDrives && props.RdpDrives != null && props.RdpDrives.Count == 0)
                    {
                        // All drives start checked only when local drives are enabled and the
                        // saved list exists but is empty.
                        node.Checked = true;
                    }
                    // When saved drives exist, a matching name sets the box from its Redirect
                    // flag, with the last match winning; unmatched drives stay unchecked.
                    if (props.RdpDrives != null && props.RdpDrives.Count > 0)
                    {
                        foreach (RdpDrive rdpDrive in props.RdpDrives)
                        {
                            if (rdpDrive.Name == rdpdrive.Name)
                            {
                                node.Checked = rdpDrive.Redirect;
                            }
                        }
                    }
                    node.Tag = rdpdrive;
                    rootnode.Nodes.Add(node);
                }
            }
            // Appended even when no drives are available, so the root always has at least this
            // child after AddDrives.
            rootnode.Nodes.Add(m_dynamicDrivesNode);
        }


        public CheckState GetDriveMapping()
        {
            return treeNode3.CheckState;
        }

        public List<RdpDrive> GetDrivesFromTree()
        {
            List<RdpDrive> retval = new List<RdpDrive>();

            foreach (Node n in tvResources.Nodes[0].Nodes)
            {
                // Exact type match; the later-drives node has no Tag and is skipped.
                if (n.Tag != null && n.Tag.GetType() == typeof(RdpDrive))
                {
                    RdpDrive drive = (RdpDrive)n.Tag;
                    // Writes the choice onto the same objects that were tagged, so the list passed
                    // to AddDrives changes too.
                    drive.Redirect = n.Checked;
                    drive.Name = drive.Name.Replace("\0", string.Empty);
                    retval.Add(drive);
                }
            }

            return retval;
        }

        public bool GetDynamicDrives()
        {
            return m_dynamicDrivesNode.Checked;
        }

        private void tvResources_AfterCheck(object sender, AdvTreeCellEventArgs e)
        {
            if (!m_initDone)
            {
                return;
            }

            // The cell's parent is the node whose box changed; a node without a parent is the
            // root.
            if (e.Cell.Parent != null)
            {
                Node parent = e.Cell.Parent;
                if (parent.Parent == null)
                {   //root node

                    //If the root Node isn't set, check or uncheck the child nodes:
                    if (parent.CheckState == CheckState.Indeterminate)
                    {
                        // A click that cycles the three-state root to Indeterminate is turned into
                        // Unchecked, and handling stops without touching the children.
                        parent.CheckState = CheckState.Unchecked;
                        return;
                    }
                    m_initDone = false;

                    // Otherwise the root's new state is pushed to every child while events are
                    // suppressed.
                    foreach (Node n in parent.Nodes)
                    {
                        n.CheckState = parent.CheckState;
                    }

                    m_initDone = true;
                }
                else
                {
                    // A child changed, so the root is recomputed from all of its children.
                    FixRootNodesCheckedState(parent);
                }
            }
        }
    }
}
