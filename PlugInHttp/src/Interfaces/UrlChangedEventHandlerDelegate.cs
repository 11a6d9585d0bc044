namespace PlugInHttp.Interfaces
{
    /// <summary>
    /// Raised by a browser engine with the address of the page it has loaded.
    /// </summary>
    public delegate void UrlChangedEventHandlerDelegate(string url);
}
