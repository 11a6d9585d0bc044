/*
 * Collects a name, user name and password in a dialog and, on OK, stores them as a new private
 * credentials item under the credentials root folder. Save checks the name and calls
 * CreateCredentials, which writes the item first and then its properties XML under the new ItemId.
 * It then refreshes the folder's children in the desktop when both the desktop and the folder
 * exist. A failure is reported through the message list and keeps the dialog open.
 */
using System;
using System.Windows.Forms;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using prileno.vSIT2;
using BaseItem = CloudAdminAPI.DataObjects.BaseItem;

namespace CloudAdminCommon.Dialogs
{
    /// <summary>
    /// Stores a user name ("DOMAIN\user") and password as a new private credentials item under
    /// the credentials folder, under the name given; CreatedItem holds it after OK.
    /// </summary>
    public class AddCredentialsForm : Office2007Form
    {
        private readonly TextBoxX m_Name;
        private readonly TextBoxX m_Username;
        private readonly TextBoxX m_Password;

        public AddCredentialsForm(string username, string password)
        {
            TableLayoutPanel table = DialogLayout.Begin(this, "Add Credentials", 240);
            // Both the name box and the user name box start with the given username.
            m_Name = DialogLayout.Row(table, "Name:", new TextBoxX { Text = username });
            m_Username = DialogLayout.Row(table, "Username:", new TextBoxX { Text = username });
            m_Password = DialogLayout.Row(table, "Password:", new TextBoxX { Text = password, UseSystemPasswordChar = true });
            DialogLayout.Buttons(this, table, Save);
        }

        public IBaseItem CreatedItem { get; private set; }

        /// <summary>
        /// An empty or blank name makes OK do nothing, with no message. The name and user name are
        /// trimmed, but the password is kept as typed, spaces included.
        /// </summary>
        private bool Save()
        {
            if (m_Name.Text.Trim().Length == 0)
                return false;
            try
            {
                CreatedItem = CreateCredentials(m_Name.Text.Trim(), m_Username.Text.Trim(), m_Password.Text);
                return true;
            }
            catch (Exception ex)
            {
                // Any exception from the data calls is reported here and returns false, so the
                // dialog stays open with the input kept and CreatedItem unchanged.
                MessagesAccessor.Messages.AddMessage(this, MessageTypes.Error, Text, ex);
                return false;
            }
        }

        /// <summary>The new credentials item (private to the current user) with its user name, domain and encrypted password.</summary>
        public static IBaseItem CreateCredentials(string name, string fieldUsername, string password)
        {
            // Without a credentials root folder the item gets Guid.Empty as its parent, and no
            // refresh follows.
            IBaseItem folder = DataAccessor.GetRootItem(NodeTypeIds.FolderCredentials);
            BaseItem item = new BaseItem
            {
                ItemId = Guid.NewGuid(),
                ParentItemId = folder == null ? Guid.Empty : folder.ItemId,
                NodeTypeId = NodeTypeIds.Credential,
                ImageId = ImageIds.Credential_Private,
                Private = true,
                UserId = DataAccessor.UserId,
                Text = name
            };
            DataAccessor.BaseItemSet(item);

            // The properties point at item.ItemId, so BaseItemSet has to run first; a null
            // password is stored as if it were empty.
            CredentialsProperties props = new CredentialsProperties
            {
                Username = CredSyncHelper.GetUsernameFromFieldUsername(fieldUsername),
                Domain = CredSyncHelper.GetDomainFromFieldUsername(fieldUsername),
                Password = vSecureIT2.SetClearTextPassword(password ?? string.Empty)
            };
            DataAccessor.PropertiesSet(new PropertiesItemData
            {
                ItemId = item.ItemId,
                PropertiesId = NodeRolePropertyIds.CredentialProperties,
                XmlData = SerializerFunctions.GetXmlStringForObject(typeof(CredentialsProperties), props)
            });

            if (DesktopAccessor.DesktopInterface != null && folder != null)
                DesktopAccessor.DesktopInterface.RefreshNodeChilds(folder);
            return item;
        }
    }
}
