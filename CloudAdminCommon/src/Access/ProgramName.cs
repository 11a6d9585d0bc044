namespace CloudAdminCommon.Access
{
    /// <summary>The product's name as windows, dialogs and the tray icon show it.</summary>
    public static class ProgramName
    {
        public const string Fullname = "JALVOTRO-RemoteDesktop 2020";
    }
}
