using System;
using System.Collections.Generic;
using System.Drawing;
using CloudAdminAPI.BaseIds;
using CloudAdminResources;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// The item images by id, in 16 and 24 pixels: the program's own (Initialize), the plug-ins'
    /// (added by PlugInAccessor.Initialize) and the environment's stored icons
    /// (AddStoredImagesToList). An unknown id gives null.
    /// </summary>
    public static class ImagesAccessor
    {
        // The images of the fixed root folders (their ids are stored with the roots) and of the node types.
        public static readonly Guid ID_IMAGE_CREDENTIALS_ROOT = new Guid("CFEC3AD2-3FD8-4F43-B0EB-DE71E2C5949F");
        public static readonly Guid ID_IMAGE_CONNECTIONS_ROOT = new Guid("5CE4F004-5D7B-41CC-92C6-B5F44FB3D0DB");
        public static readonly Guid ID_IMAGE_APPLICATIONS_ROOT = new Guid("4372B065-0E1C-488F-A913-C353C1E16431");
        public static readonly Guid ID_IMAGE_FAVORITES_ROOT = new Guid("CEBE0C92-EDFE-420E-B861-39ABD9BBDB15");
        public static readonly Guid ID_IMAGE_CREDENTIAL = new Guid("B3D0A6E2-3C47-4F5B-9E21-7A8C4D1F6E01");
        public static readonly Guid ID_IMAGE_APPLICATION = new Guid("B3D0A6E2-3C47-4F5B-9E21-7A8C4D1F6E02");
        public static readonly Guid ID_IMAGE_SETTINGS = new Guid("B3D0A6E2-3C47-4F5B-9E21-7A8C4D1F6E03");
        public static readonly Guid ID_IMAGE_FOLDER_LINK = new Guid("B3D0A6E2-3C47-4F5B-9E21-7A8C4D1F6E04");
        public static readonly Guid ID_IMAGE_FAVORITES_LINK = new Guid("B3D0A6E2-3C47-4F5B-9E21-7A8C4D1F6E05");

        private static readonly Dictionary<Guid, Image> m_Images16 = new Dictionary<Guid, Image>();
        private static readonly Dictionary<Guid, Image> m_Images24 = new Dictionary<Guid, Image>();

        public static void Initialize()
        {
            AddImage(ID_IMAGE_CREDENTIALS_ROOT, Icons.keys);
            AddImage(ID_IMAGE_CONNECTIONS_ROOT, Images.folder_blue16, Images.folder_blue24);
            AddImage(ID_IMAGE_APPLICATIONS_ROOT, Icons.application);
            AddImage(ID_IMAGE_FAVORITES_ROOT, Icons.star_yellow);
            AddImage(ID_IMAGE_CREDENTIAL, Images.id_card_16, null);
            AddImage(ID_IMAGE_APPLICATION, Images.application_run16, null);
            AddImage(ID_IMAGE_SETTINGS, Images.preferences16, null);
            AddImage(ID_IMAGE_FOLDER_LINK, Images.folder_green16, Images.folder_green24);
            AddImage(ID_IMAGE_FAVORITES_LINK, Images.star_yellow16, null);
            AddImage(ImageIds.Connection, Icons.server_to_client);
            AddImage(ImageIds.Connection_Connected, Images.server_client_exchange16, null);
            AddImage(ImageIds.Credential_Invalid, Images.document_warning16, null);
            AddImage(ImageIds.Credential_Private, Images.id_card2_16, null);
            AddImage(ImageIds.Deleted, Images.delete16, null);
            AddImage(ImageIds.FolderRed, Images.folder_red16, Images.folder_red24);
            AddImage(ImageIds.Session, Images.user_monitor16, null);
        }

        /// <summary>Adds the environment's own icons (IconSettings), so items can show them.</summary>
        public static void AddStoredImagesToList()
        {
            foreach (CloudAdminCommon.DataObjects.IconParams icon in ConfigDataAccessor.IconSettings.Icons)
            {
                try
                {
                    AddImage(icon.Id, icon.GetIcon32());
                }
                catch (ArgumentException)
                {
                    // Icon data that is no icon is left out.
                }
            }
        }

        /// <summary>Adds or replaces the image of the id, taking the 16 and 24 pixel sizes from the icon.</summary>
        public static void AddImage(Guid imageId, Icon icon)
        {
            if (icon == null)
                return;
            AddImage(imageId, new Icon(icon, 16, 16).ToBitmap(), new Icon(icon, 24, 24).ToBitmap());
        }

        /// <summary>Without a 24 pixel image the 16 pixel one is scaled.</summary>
        public static void AddImage(Guid imageId, Image image16, Image image24)
        {
            if (image16 == null)
                return;
            lock (m_Images16)
            {
                m_Images16[imageId] = image16;
                m_Images24[imageId] = image24 ?? new Bitmap(image16, 24, 24);
            }
        }

        public static Image GetImage16(Guid imageId)
        {
            Image image;
            lock (m_Images16)
                return m_Images16.TryGetValue(imageId, out image) ? image : null;
        }

        public static Image GetImage24(Guid imageId)
        {
            Image image;
            lock (m_Images16)
                return m_Images24.TryGetValue(imageId, out image) ? image : null;
        }
    }
}
