using TD.SandDock.Rendering;

namespace CloudAdminUI.Helper
{
    /// <summary>
    /// The main window's docking renderer. Each connection tab carries its colour as the back
    /// colour of its window (ConnectionControl); the SandDock stand-in draws its tabs as plain
    /// Windows Forms tabs, so the renderer adds nothing to the Office 2007 one.
    /// </summary>
    public class ColoredTabsRenderer : Office2007Renderer
    {
    }
}
