namespace PlugInVNC.DataObjects
{
    /// <summary>
    /// How the viewer logs on; the values are the indexes of the property page's list.
    /// </summary>
    public enum VNCAuthenticationTypes
    {
        VNC = 0,
        Windows = 1
    }
}
