namespace PlugInVNC.DataObjects
{
    /// <summary>
    /// What the viewer connects through; None (index 0 of the property page's list) connects
    /// directly.
    /// </summary>
    public enum VNCProxyTypes
    {
        None = 0,
        Socks5 = 1,
        HTTP = 2,
        UltraVNCRepeater = 3
    }
}
