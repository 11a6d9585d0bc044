using TD.SandDock;

namespace CloudAdminUI.DockControls
{
    /// <summary>The main window's tool windows (navigation, find, logs, ...): dockable windows of the SandDock manager.</summary>
    public class ExtendedDockWIndow : DockableWindow
    {
    }
}
