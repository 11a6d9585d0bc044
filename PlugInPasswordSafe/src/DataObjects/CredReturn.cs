namespace PlugInPasswordSafe.DataObjects
{
    public class CredReturn
    {
        /// <summary>
        /// Set to "?" while a lookup is pending and to "!" after a successful one.
        /// </summary>
        public string Result = string.Empty;
        public string ErrorMessage = string.Empty;
        public CloudAdminCommon.DataObjects.CredentialsProperties CredProps;
    }
}
