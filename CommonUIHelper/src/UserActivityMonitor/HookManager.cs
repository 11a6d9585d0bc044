// Plain stand-in for the Windows global keyboard hook: on Linux there is no such hook, so its events never fire.
using System.Windows.Forms;

namespace CommonUIHelper.UserActivityMonitor
{
    public static class HookManager
    {
        public static event KeyEventHandler KeyDown;
    }
}
