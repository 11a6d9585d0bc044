using System.Drawing;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>A dock content that gives the icon of its floating window.</summary>
    public interface IFloatExtension
    {
        Icon FloatWindowIcon { get; }
    }
}
