using CloudAdminAPI.Interfaces;

namespace CloudAdminAPI.Access
{
    /// <summary>The main window, set when it is created.</summary>
    public static class DesktopAccessor
    {
        public static IDesktop DesktopInterface { get; set; }
    }
}

namespace CloudAdminAPI.Desktop
{
    /// <summary>Placeholder: the data layer imports this namespace, whose desktop types the main window supplies.</summary>
    public static class DesktopNamespace
    {
    }
}
