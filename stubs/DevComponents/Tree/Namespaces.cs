// Stand-in for DevComponents DotNetBar: the DevComponents.Tree, DevComponents.Tree.Editors and DotNetBar.SuperGrid namespaces, which the program only imports.
namespace DevComponents.Tree
{
    /// <summary>Marks the namespace; the program uses no type of it.</summary>
    internal static class NamespaceMarker { }
}

namespace DevComponents.Tree.Editors
{
    /// <summary>Marks the namespace; the program uses no type of it.</summary>
    internal static class NamespaceMarker { }
}

namespace DevComponents.DotNetBar.SuperGrid
{
    /// <summary>Marks the namespace; the program uses no type of it.</summary>
    internal static class NamespaceMarker { }
}
