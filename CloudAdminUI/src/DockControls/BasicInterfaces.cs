using System.Windows.Forms;
using System.Drawing;

namespace CloudAdminUI.DockControls
{
    /// <summary>
    /// Extension interface for docking content controls.
    /// If implemented the ContextMenuStrip is used when
    /// the user right-clicks on the tab of the dock control.
    /// </summary>
    public interface IDockContextMenu
    {
        /// <summary>
        /// Gets the ContextMenu that will be displayed when right-clicking on the tab
        /// of the dock content.
        /// </summary>
        ContextMenuStrip ContextMenuStrip { get; }
    }

    /// <summary>
    /// Defines the interface implemented by a dock content when the an icon should
    /// be shown in the window title when the dock content is undocked.
    /// </summary>
    public interface IFloatExtension : CloudAdminAPI.Interfaces.IFloatExtension
    {
        /// <summary>
        /// Gets the icon to be shown in the title of the floating dock content window.
        /// </summary>
        Icon FloatWindowIcon { get; }
    }
}
