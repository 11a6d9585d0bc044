namespace PlugInSSHTelnet.DataObjects;
/// <summary>
/// An SSH key file kept in the data store: its file name and content.
/// </summary>
public class KeyFile
{
    public string Name = string.Empty;
    public byte[] Content = new byte[0];
}
