namespace PlugInVNC.DataObjects
{
    /// <summary>
    /// The encoding the viewer asks for first; the values are the indexes of the property page's
    /// list.
    /// </summary>
    public enum VNCEncodingTypes
    {
        Raw = 0,
        RRE = 1,
        CoRRE = 2,
        Hextile = 3,
        Zlib = 4,
        Tight = 5,
        ZlibHex = 6,
        ZRLE = 7,
        ULTRA = 8,
        ZYWRLE = 9
    }
}
