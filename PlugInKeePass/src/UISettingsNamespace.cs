namespace CloudAdminAPI.UICommon.Helper.UISettings
{
    /// <summary>Placeholder: the sync page imports this namespace but uses none of its types.</summary>
    internal static class UISettingsNamespace
    {
    }
}
