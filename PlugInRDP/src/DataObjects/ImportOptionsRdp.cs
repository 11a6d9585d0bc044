using CloudAdminAPI.DataObjects;

namespace PlugInRDP.DataObjects
{
    /// <summary>
    /// How each group of settings read from an .rdp file is stored: NotUsed keeps the inherited
    /// values, Public stores them as the item's default values, any other usage per user.
    /// </summary>
    public class ImportOptionsRdp
    {
        public PropertiesUsageTypes Credentials;
        public PropertiesUsageTypes Display;
        public PropertiesUsageTypes Connection;
        public PropertiesUsageTypes Experience;
        public PropertiesUsageTypes Gateway;
        public PropertiesUsageTypes Programs;
        public PropertiesUsageTypes Resources;
    }
}
