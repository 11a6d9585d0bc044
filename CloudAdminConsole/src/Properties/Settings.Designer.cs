namespace CloudAdminConsole.Properties
{
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }

        // The update check's addresses: a user setting, or the address in the resources when none is set.

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string UpdateCheckUrl
        {
            get { return Url("UpdateCheckUrl"); }
            set { this["UpdateCheckUrl"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string UpdateLatestVersionUrl
        {
            get { return Url("UpdateLatestVersionUrl"); }
            set { this["UpdateLatestVersionUrl"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string UpdateLatestVersionPublishDate
        {
            get { return Url("UpdateLatestVersionPublishDate"); }
            set { this["UpdateLatestVersionPublishDate"] = value; }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string UpdateLinkUrl
        {
            get { return Url("UpdateLinkUrl"); }
            set { this["UpdateLinkUrl"] = value; }
        }

        private string Url(string name)
        {
            string url = (string)this[name];
            return string.IsNullOrEmpty(url) ? Resources.ResourceManager.GetString(name, Resources.Culture) : url;
        }
    }
}
