/*
 * Holds the fixed Guid ids of node types, property sets, node roles, role groups and images as
 * static readonly fields, with one static class per kind. Each Guid is parsed from its string
 * once, when its class is first used. A malformed string would throw during class initialization,
 * and then no id of that class could be read. Stored records carry these values
 * (PropertiesItemData.PropertiesId holds a property set id), so changing a value cuts the link to
 * data saved under the old one.
 */
using System;

namespace CloudAdminAPI.BaseIds
{
    /// <summary>Ids of the node types.</summary>
    public static class NodeTypeIds
    {
        /// <summary>
        /// Guid is a value type and these fields are readonly, so no code can change an id after
        /// initialization. Comparing with == checks all 128 bits of the value.
        /// </summary>
        public static readonly Guid Application = new Guid("1B3AA8C6-1EC2-442D-A223-85174FCC6F47");
        public static readonly Guid Connection = new Guid("6A285986-4302-48BA-9563-A73DCB817742");
        public static readonly Guid Credential = new Guid("6CCD9EFB-E048-41CE-BCEC-0FE654B3DBE8");
        public static readonly Guid FavoritesLink = new Guid("0A898B46-173C-4A81-AFCB-899B19F51403");
        /// <summary>
        /// The node type ids are the kind of value held by INodeType.NodeTypeId,
        /// INodeRelation.NodeTypeId and an item's NodeTypeId. A NodeRelation built from one of them
        /// is what lets that type appear below a parent type.
        /// </summary>
        public static readonly Guid FolderApplications = new Guid("F25199AA-A2F3-4C39-AA0D-4DD518278665");
        public static readonly Guid FolderConnections = new Guid("F2956824-ACEE-4D9D-AACE-80997EC4816B");
        public static readonly Guid FolderCredentials = new Guid("17ADD9E5-5ACC-4E54-BF4E-D1D719E8047A");
        public static readonly Guid FolderFavorites = new Guid("D0437C90-240A-42E4-A572-9E3BD7742BBD");
        public static readonly Guid FolderLink = new Guid("FC4F135A-CC9B-4361-88BF-DD071EF3705B");
        public static readonly Guid Session = new Guid("97D35DC5-2F0C-4A86-BE07-781FC3C8E5E3");
        public static readonly Guid Settings = new Guid("3F53DF83-0923-48D7-8387-B4973A3F3D52");
    }

    /// <summary>Ids of the property sets (node role properties); PropertiesItemData.PropertiesId holds one.</summary>
    public static class NodeRolePropertyIds
    {
        /// <summary>
        /// Property set ids fill NodeRoleProperties.RolePropertiesId and the PropertiesId of the
        /// stored PropertiesItemData and PropertiesItemUsage records. In those records this id is
        /// part of both Equals and GetHashCode, so one wrong digit makes a record match no page.
        /// </summary>
        public static readonly Guid BaseDisplay = new Guid("3F944AA4-B986-497A-9AA6-96C91EC6EED5");
        public static readonly Guid BaseProperties = new Guid("C6AA94A0-2408-455F-983B-AA84450E6519");
        public static readonly Guid BaseRoles = new Guid("D47FF251-8533-4035-B410-7A95B8B9F622");
        public static readonly Guid BaseSecurity = new Guid("D42A6026-F7EB-4B0C-AEC5-033B8CF5DEDF");
        public static readonly Guid ConnectionProperties = new Guid("48C30FC8-2449-4E88-8705-3BDCA4C0FE12");
        public static readonly Guid CredAssignment = new Guid("3FA9CD16-3436-494A-A156-393F76E38EBC");
        public static readonly Guid CredentialProperties = new Guid("A4CDC570-0062-42D4-9676-D6C6148342E4");
        public static readonly Guid EnvironmentSettings_Teldedex = new Guid("EAF0E2FA-C2C0-4198-BA57-BD86BE58EBEE");
        public static readonly Guid ExtAppProperties = new Guid("66663AD7-9916-4B93-8564-ED3FDF2517F7");
        public static readonly Guid FolderConnection = new Guid("F3F2249C-8803-4EC5-8AC5-4B99C194385A");
        public static readonly Guid HTTP_General = new Guid("B35AC064-7922-4148-A018-A6F27654C256");
        public static readonly Guid HyperV_Connection = new Guid("5198D88C-434A-4749-84AD-3C92E1546308");
        public static readonly Guid HyperV_Folder_Sync = new Guid("0EF32AE9-499B-4010-9753-B9D26F3DD78D");
        public static readonly Guid ProfileSettings_Common = new Guid("3E9DDAD9-CF3C-4F45-AAD0-4C81A4E341E0");
        public static readonly Guid RDP_Connection = new Guid("06242826-E2F8-46AC-8121-9BAE3F9BF4DB");
        public static readonly Guid RDP_Experience = new Guid("4604117B-FEE6-4415-8A4B-D08EF25F05C6");
        public static readonly Guid RDP_Gateway = new Guid("7CDD8FAD-0018-4A10-8B09-E3AD2F694AA7");
        public static readonly Guid RDP_Program = new Guid("FDA0DE7D-FEA7-4FDF-9F0C-FFF9F4B41BC1");
        public static readonly Guid RDP_Resources = new Guid("5FD6BEE6-B607-46DF-93D2-6E65BE061A30");
        /// <summary>
        /// Each name here stands as its own id. None is derived from another entry, so a new
        /// property set needs a new Guid of its own.
        /// </summary>
        public static readonly Guid Sync_CredFolder_PasswordSafe = new Guid("EC01F263-1085-4CA8-8A7C-ED68A8C92B97");
        public static readonly Guid Sync_CredFolder_Teldedex = new Guid("24E22AB2-F07A-406F-A609-7C0931242E51");
        public static readonly Guid Sync_Folder_ActiveDirectory = new Guid("6048229E-5804-42B1-A83E-E3D10D191EFB");
        public static readonly Guid Sync_Folder_Csv = new Guid("D946EB7A-D4CC-456F-A615-AC7E5EED1557");
        public static readonly Guid TeldedexCredentialProperties = new Guid("96E49709-D15B-4B49-BD81-4C587D76C1BA");
        public static readonly Guid UserSettings_Http = new Guid("75065CA6-970F-445A-B0A2-2E421E0AEAB0");
        public static readonly Guid UserSettings_Internal = new Guid("7EEE2253-B213-42DA-837E-3870ACF7024F");
        public static readonly Guid UserSettings_VMware = new Guid("81B8F011-355A-43CD-8B62-C6207EBE949D");
        public static readonly Guid VMware_Connection = new Guid("273BDC64-94AE-48AF-98BF-7A1A15D57078");
        public static readonly Guid VMware_Folder_Sync = new Guid("AACAE6AD-DB6B-484E-BAB2-011FADEFD1D4");
    }

    /// <summary>Ids of the node roles.</summary>
    public static class NodeRoleIds
    {
        /// <summary>
        /// Role ids are the entries of BaseItemRoleAssignments.RoleIds and the value of
        /// NodeRole.NodeRoleId and NodeRoleProperties.NodeRoleId, which ties each property page to
        /// its role.
        /// </summary>
        public static readonly Guid CredFolder_Sync = new Guid("1AB04647-5FA2-41DB-98EB-77D1AD53F960");
        public static readonly Guid General = new Guid("AF0EE5E1-A13D-45D4-AB06-3F6A804B9D51");
        public static readonly Guid RemoteAccessHTTP = new Guid("437E62ED-5E1A-41A6-981A-2AE5B0982643");
        public static readonly Guid UserSettings = new Guid("A9E4C58E-CD7E-4EFD-AEA7-26DDEF85C821");
    }

    /// <summary>Ids of the node role groups.</summary>
    public static class NodeRoleGroupIds
    {
        /// <summary>
        /// Group ids fill INodeRole.NodeRoleGroupId. Roles that carry the same one of these values
        /// belong to one group.
        /// </summary>
        public static readonly Guid CredFolder_PasswordSource = new Guid("7AF7FFC9-4B36-471C-A5FC-33B7FCBB1F34");
        public static readonly Guid RemoteAccess = new Guid("C514C95A-3730-4F4E-BD24-980E708A08E2");
    }

    /// <summary>Ids of the item images.</summary>
    public static class ImageIds
    {
        /// <summary>
        /// Image ids are the values of ImageId on items, node types and roles. An IBaseImage pairs
        /// one of these ids with the Icon to draw.
        /// </summary>
        public static readonly Guid Connection = new Guid("F0DE4AC2-211D-472F-BB26-000CAB64AC7B");
        public static readonly Guid Connection_Connected = new Guid("DC77A627-9196-4393-9753-3AAAB32DEA50");
        public static readonly Guid Credential_Invalid = new Guid("ABC80103-B836-4F3E-AF84-4E2DEBFFCB8C");
        public static readonly Guid Credential_Private = new Guid("79F58F06-9712-42C4-A884-0B45D2EAF810");
        public static readonly Guid Deleted = new Guid("92C11E3D-15EB-4AC1-A5F0-0987A4C158DA");
        public static readonly Guid FolderRed = new Guid("14C5CAA0-AC6D-4137-8286-987EAE6FE84E");
        public static readonly Guid NodeRole_HTTP = new Guid("2E7B1682-3A3E-4DE7-9E2E-F4C4C6EF1AAD");
        public static readonly Guid NodeRole_Keys = new Guid("8D239881-86C0-45F1-9455-51B0DEE75D29");
        public static readonly Guid PasswordSafe = new Guid("0C9550AD-6DDB-4AA9-8BAE-06B4B59CECB8");
        public static readonly Guid Session = new Guid("385E9A52-A195-40A2-9E47-2A942CDC24F4");
    }
}
