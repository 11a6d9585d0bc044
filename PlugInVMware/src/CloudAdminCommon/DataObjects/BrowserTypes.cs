namespace CloudAdminCommon.DataObjects
{
    /// <summary>
    /// The browser control that shows a virtual machine's HTML console (VMwareSettings.Browser);
    /// the settings page offers GeckoFx and Chromium by their values.
    /// </summary>
    public enum BrowserTypes
    {
        MicrosoftEdge = 0,
        GeckoFx = 1,
        Chromium = 2
    }
}
