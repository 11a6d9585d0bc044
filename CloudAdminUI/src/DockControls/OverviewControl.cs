/*
 * Shows each added connection tab as a tile in a large-icon list. The tile's picture is a scaled
 * snapshot of the tab's control, and its text is the tab's title plus the user name when there is
 * one. The document list, the image list and the list items are kept in step, with each item's
 * image index pointing at its own snapshot, so a removal rebuilds everything through RefreshAll.
 * Open acts on the first selected tile only, while Disconnect in the context menu reaches every
 * selected tile.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Interfaces;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// The overview of the open connections: a tile with a picture of each connection tab.
    /// Opening a tile (double-click, Enter or Open) brings its tab to the front.
    /// </summary>
    public class OverviewControl : UserControl, IOverviewDocument, IFloatExtension
    {
        /// <summary>
        /// Every snapshot is drawn at this size whatever the tab's shape, and the image list holds
        /// images of the same size.
        /// </summary>
        private static readonly Size ThumbnailSize = new Size(160, 120);
        private readonly ListViewEx m_List = new ListViewEx { Dock = DockStyle.Fill, View = View.LargeIcon, MultiSelect = true, HideSelection = false };
        private readonly ImageList m_Images = new ImageList { ImageSize = ThumbnailSize, ColorDepth = ColorDepth.Depth24Bit };
        /// <summary>
        /// Sets the order of the tiles; the list items and images are derived from this list and
        /// rebuilt from it.
        /// </summary>
        private readonly List<IConnectionDocument> m_Documents = new List<IConnectionDocument>();

        public OverviewControl()
        {
            m_List.LargeImageList = m_Images;
            Controls.Add(m_List);

            ContextMenuStrip menu = new ContextMenuStrip();
            menu.Items.Add(Properties.Resources.OverviewDocument_ContextMenu_Open, null, (s, e) => OpenSelected());
            menu.Items.Add(Properties.Resources.OverviewDocument_ContextMenu_RefreshThumbnails, null, (s, e) => RefreshAll());
            ToolStripItem disconnect = menu.Items.Add(string.Empty, null, (s, e) => DisconnectSelected());
            // The disconnect entry's text is rebuilt each time the menu opens, so the count
            // matches the selection at that moment; any '&' is stripped from the formatted text.
            menu.Opening += (s, e) => disconnect.Text = string.Format(Properties.Resources.OverviewDocument_ContextMenu_DisconnectTotal, m_List.SelectedItems.Count).Replace("&", string.Empty);
            m_List.ContextMenuStrip = menu;
            m_List.DoubleClick += (s, e) => OpenSelected();
            m_List.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter)
                    OpenSelected();
            };
        }

        public Icon FloatWindowIcon { get; set; }

        /// <summary>The connection tabs shown, in the order they were added.</summary>
        public List<IConnectionDocument> Documents
        {
            // A copy, so callers cannot add or remove entries without the list items following.
            get { return new List<IConnectionDocument>(m_Documents); }
        }

        public void AddConnectionDocument(IConnectionDocument document)
        {
            // A document already shown is ignored, so adding it again still leaves one tile.
            if (m_Documents.Contains(document))
                return;
            m_Documents.Add(document);
            m_Images.Images.Add(Thumbnail(document));
            // The snapshot was just appended, so its index is the last one: after the third add,
            // Count is 3 and the item gets index 2.
            m_List.Items.Add(new ListViewItem(Title(document), m_Images.Images.Count - 1) { Tag = document });
        }

        public void RemoveConnectionDocument(IConnectionDocument document)
        {
            // An unknown document returns early. A known one forces a full rebuild, because
            // deleting a single image would shift the indexes of all later items: removing the
            // second of three leaves tiles at indexes 0 and 1.
            if (!m_Documents.Remove(document))
                return;
            RefreshAll();
        }

        public void RefreshThumbnail(IConnectionDocument document)
        {
            foreach (ListViewItem item in m_List.Items)
            {
                if (item.Tag == document)
                {
                    // Replaces the snapshot in place at the item's own index, so no other item's
                    // index moves.
                    m_Images.Images[item.ImageIndex] = Thumbnail(document);
                    item.Text = Title(document);
                    // Repaints the list so the new picture shows.
                    m_List.Invalidate();
                }
            }
        }

        /// <summary>Rebuilds every tile from the open tabs.</summary>
        public void RefreshAll()
        {
            // BeginUpdate and EndUpdate hold back repainting while the list is emptied and
            // refilled.
            m_List.BeginUpdate();
            m_List.Items.Clear();
            m_Images.Images.Clear();
            foreach (IConnectionDocument document in m_Documents)
            {
                m_Images.Images.Add(Thumbnail(document));
                m_List.Items.Add(new ListViewItem(Title(document), m_Images.Images.Count - 1) { Tag = document });
            }
            m_List.EndUpdate();
        }

        private void OpenSelected()
        {
            // With nothing selected nothing happens; with several selected, only the first is
            // brought to the front.
            if (m_List.SelectedItems.Count > 0)
                ((IConnectionDocument)m_List.SelectedItems[0].Tag).SelectDocument();
        }

        private void DisconnectSelected()
        {
            foreach (ListViewItem item in m_List.SelectedItems)
                ((IConnectionDocument)item.Tag).Disconnect();
        }

        private static string Title(IConnectionDocument document)
        {
            return string.IsNullOrEmpty(document.UserName) ? document.Title : document.Title + " (" + document.UserName + ")";
        }

        /// <summary>A picture of the tab, scaled to the tile; blank while the tab cannot be drawn.</summary>
        private static Image Thumbnail(IConnectionDocument document)
        {
            // Starts black, which is what the tile keeps when the tab cannot be drawn.
            Bitmap thumbnail = new Bitmap(ThumbnailSize.Width, ThumbnailSize.Height);
            using (Graphics g = Graphics.FromImage(thumbnail))
            {
                g.Clear(Color.Black);
                Control control = document.DockControl;
                // A control with no size is skipped, since a bitmap cannot be created with a zero
                // width or height.
                if (control != null && control.Width > 0 && control.Height > 0)
                {
                    try
                    {
                        using (Bitmap picture = new Bitmap(control.Width, control.Height))
                        {
                            control.DrawToBitmap(picture, new Rectangle(Point.Empty, control.Size));
                            // Stretches the whole picture to the tile without keeping its aspect:
                            // an 800x600 tab shrinks by 5 on both axes, and a 1000x500 tab by
                            // about 6 across and about 4 down.
                            g.DrawImage(picture, new Rectangle(Point.Empty, ThumbnailSize));
                        }
                    }
                    catch (Exception)
                    {
                        // an undrawable tab keeps the blank tile
                    }
                }
            }
            return thumbnail;
        }
    }
}
