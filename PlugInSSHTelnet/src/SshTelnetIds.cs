using System;

namespace PlugInSSHTelnet
{
    /// <summary>
    /// Ids of the SSH and Telnet roles, property sets and images; no other part names them.
    /// </summary>
    public static class SshTelnetIds
    {
        public static readonly Guid NodeRole_SSH = new Guid("F69871FF-1F1C-40DF-AFD7-B36C6725053F");
        public static readonly Guid NodeRole_Telnet = new Guid("B748B561-2E1A-48A3-86A5-8A414000F740");
        public static readonly Guid Properties_SSH_Connection = new Guid("213CE350-885B-482F-A776-FA21876E41E3");
        public static readonly Guid Properties_Telnet_Connection = new Guid("FCAE2F23-61D4-4752-90DA-A00DF06347C2");
        public static readonly Guid Image_SSH = new Guid("5DEF37CB-6901-4426-90E7-7C18F37BFFF2");
        public static readonly Guid Image_Telnet = new Guid("612717B6-CA20-45D3-BB4A-A49A1FC801B7");
        /// <summary>PuTTY sessions kept in the data store, on the settings item.</summary>
        public static readonly Guid Properties_PuttySessions = new Guid("7E8ACEED-A1D6-4C9F-9C2E-56CDB7B30D93");
        /// <summary>SSH key files kept in the data store, on the settings item.</summary>
        public static readonly Guid Properties_KeyFiles = new Guid("D31DF6A2-24FA-4B97-B882-81FD579FA439");
    }
}
