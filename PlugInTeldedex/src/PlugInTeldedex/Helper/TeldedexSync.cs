/*
 * Pulls credentials from a Teldedex KeyHub server over OAuth2 and mirrors them into the local
 * credential tree. SyncTeldedex signs in through CreateTeldedexSourceStructureList and builds a
 * tree of CredSyncParameter folders and credentials from the personal vault and each group vault.
 * It hands that tree to CredSyncHelper inside a data transaction and then stores the updated sync
 * properties on the start node. GetRotatingPwd fetches one provisioning password, and
 * SaveRotatingPwdinCreds writes it into every flagged credential. GetCredentialsFromTeldedex reads
 * a single vault on demand, and the Authenticated flag and OAuth2Connection are shared across
 * calls on one instance.
 */
using PlugInTeldedex.DataObjects;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using prileno.vSIT2;
using CloudAdminAPI;
using CloudAdminCommon.Access;
using CloudAdminAPI.Access;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Helper;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.BaseIds;
using CloudAdminCommon;
using OAuthConnector.KeyHub;
using CommonHelper.Helper;
using CloudAdminCommon.DataObjects;

namespace PlugInTeldedex.Helper
{
  public class TeldedexSync
  {
    /// <summary>
    /// Supplies HostIp, which prefixes every endpoint URL built below, plus the OAuth client id and
    /// secret.
    /// </summary>
    TeldedexSettings m_TeldedexSettings;
    /// <summary>
    /// Set only after a successful sign-in in CreateTeldedexSourceStructureList and never reset
    /// here. GetRotatingPwd uses it to skip a second sign-in on the same instance.
    /// </summary>
    bool Authenticated = false;
    /// <summary>
    /// Owner window passed to every message and to CredSyncHelper.SyncSubObjects.
    /// </summary>
    IWin32Window m_Owner;

    /// <summary>
    /// Replaced by each AuthenticateKeyHub call, even one that fails. Every KeyHubClient is built
    /// from whatever connector is current.
    /// </summary>
    public OAuth2Connector OAuth2Connection { get; set; }
    public TeldedexSyncProperties SyncProperties { get; set; }

    public TeldedexSync(IWin32Window owner)
    {
      m_TeldedexSettings = TeldedexConfigDataAccessor.TeldedexSettings;
      m_Owner = owner;
    }

    /// <summary>
    /// Returns false when the source list cannot be built, or when any later step throws. In the
    /// throwing case the transaction is ended with false and no message is shown here.
    /// </summary>
    public bool SyncTeldedex(Guid startItemId, TeldedexSyncProperties props)
    {
      try
      {
        // The finally block restores the cursor on every path, including the early return.
        Cursor.Current = Cursors.WaitCursor;

        SyncProperties = props;

        List<CredSyncParameter> syncList = new List<CredSyncParameter>();

        // The remote tree is read before any local transaction starts, so a sign-in or read
        // failure leaves local data untouched.
        if (!CreateTeldedexSourceStructureList(props, ref syncList))
        {
          return false;
        }

        SyncOptions syncOpt = new SyncOptions();
        syncOpt.DeleteOption = props.DeleteOption;
        syncOpt.ImportOnly = false;
        syncOpt.ResolveCredExternal = false;
        // These exclusions mirror the props flags that already kept the same folder kinds out of
        // syncList.
        syncOpt.ExcludePersonalFolder = !props.SyncPrivateObjects;
        syncOpt.ExcludePublicFolders = !props.SyncPublicObjects;
        syncOpt.PersonalFolderExternalIdentifier = "PERSONAL-ROOT-FOLDER";

        IBaseItem syncNode = DataAccessor.BaseItemGet(startItemId);

        DataAccessor.StartTransaction();
        Dictionary<Guid, string> newExternalIdentifiers = null;
        // Runs between StartTransaction and EndTransaction(true). An exception here skips the
        // commit and reaches the catch, which ends the transaction with false.
        CredSyncHelper.SyncSubObjects(m_Owner, syncNode, syncList, syncOpt, CredSyncColumns.GetSyncColumns(), ref newExternalIdentifiers, "Teldedex");
        DataAccessor.EndTransaction(true);

        // props is the caller's object, so the caller also sees the new LastSync. The whole object
        // is then serialized into the start node's Teldedex sync property entry.
        props.LastSync = DateTime.UtcNow;
        DataAccessor.PropertiesSet(new PropertiesItemData() { ItemId = startItemId, PropertiesId = NodeRolePropertyIds.Sync_CredFolder_Teldedex, XmlData = SerializerFunctions.GetXmlStringForObject(typeof(TeldedexSyncProperties), props) });

        if (!ConfigDataAccessor.RunInSilentMode)
        {
          DesktopAccessor.DesktopInterface.RefreshNodeChilds(syncNode);
        }
      }
      catch (Exception)
      {
        DataAccessor.EndTransaction(false);
        return false;
      }
      finally
      {
        Cursor.Current = Cursors.Default;
      }

      return true;
    }

    /// <summary>
    /// Builds a fresh OAuth2Connector from the stored settings and runs an authorization-code
    /// sign-in. The redirect goes to a fixed local callback, and the requested scopes cover
    /// profile, vault access and provisioning.
    /// </summary>
    public bool AuthenticateKeyHub()
    {
      OAuth2Connection = new OAuth2Connector();

      OAuth2Connection.ClientId = m_TeldedexSettings.ClientId;
      OAuth2Connection.ClientSecret = m_TeldedexSettings.ClientSecret;
      OAuth2Connection.AppCallbackUrl = "http://localhost:3017";
      OAuth2Connection.AuthorizationEndpoint =
        string.Format("{0}/login/oauth2/authorize?response_type=code&client_id={1}&state=authenticated&redirect_uri={2}&scope=profile+access_vault+provisioning&authVault=access",
            m_TeldedexSettings.HostIp, m_TeldedexSettings.ClientId, OAuth2Connection.AppCallbackUrl);
      OAuth2Connection.TokenEndpoint = string.Format("{0}/login/oauth2/token", m_TeldedexSettings.HostIp);

      if (OAuth2Connection.Authenticate() == true)
      {
        return true;
      }
      else
      {
        return false;
      }
    }

    /// <summary>
    /// Returns true only when sign-in succeeds and an account id is found. A failed sign-in returns
    /// false with no message, while a missing id or any exception adds an error message. syncList
    /// is filled in place and may be partly filled when a read throws.
    /// </summary>
    public bool CreateTeldedexSourceStructureList(TeldedexSyncProperties props, ref List<CredSyncParameter> syncList)
    {
      try
      {
        if (AuthenticateKeyHub() == true)
        {
          Authenticated = true;
          string accountId = GetAccountId();

          if (string.IsNullOrEmpty(accountId))
          {
            MessagesAccessor.Messages.AddMessage(m_Owner, MessageTypes.Error, Properties.Resources.NodeRoleProperty_Teldedex, Properties.Resources.SyncErrorReadingAccountId);
            return false;
          }

          this.ReadCredsFromKeyHub(props, accountId, ref syncList);

          return true;
        }
      }
      catch (Exception exc)
      {
        MessagesAccessor.Messages.AddMessage(m_Owner, MessageTypes.Error, Properties.Resources.SyncErrorReadingFromTeldedex, exc);
        return false;
      }

      return false;
    }

    /// <summary>
    /// Asks the account/me endpoint for the signed-in account and returns its link id, or an empty
    /// string when no account comes back. The caller treats empty as an error.
    /// </summary>
    string GetAccountId()
    {
      KeyHubClient client = new KeyHubClient(OAuth2Connection);
      Account account = client.GetMyAccountID(string.Format("{0}/keyhub/rest/v1/account/me", m_TeldedexSettings.HostIp));

      if (account != null)
      {
        return account.Link.Id;
      }

      return string.Empty;
    }

    /// <summary>
    /// Builds the tree handed to CredSyncHelper: a "Personal" folder with the account's own vault
    /// records, then one folder per group with that group's vault records. Each record costs one
    /// more request to read its secret.
    /// </summary>
    void ReadCredsFromKeyHub(TeldedexSyncProperties props, string accountId, ref List<CredSyncParameter> syncList)
    {
      if (syncList == null)
      {
        syncList = new List<CredSyncParameter>();
      }

      // client is created on first need and shared by the personal and group branches.
      KeyHubClient client = null;
      Vault vault = null;

      if (props.SyncPrivateObjects)
      {
        CredSyncParameter credSyncPersonal = new CredSyncParameter();
        credSyncPersonal.NodeTypeId = NodeTypeIds.FolderCredentials;
        credSyncPersonal.Name = "Personal";
        credSyncPersonal.Personal = true;
        // Same identifier as SyncOptions.PersonalFolderExternalIdentifier in SyncTeldedex.
        credSyncPersonal.ExternalIdentifier = "PERSONAL-ROOT-FOLDER";

        if (client == null)
        {
          client = new KeyHubClient(OAuth2Connection);
        }

        vault = client.GetMyVaults(string.Format("{0}/keyhub/rest/v1/account/{1}/vault", m_TeldedexSettings.HostIp, accountId));
        // The personal folder is added only when a vault with a record list comes back. A list
        // with zero records still adds the folder, with Childs left null.
        if (vault != null && vault.Records != null)
        {
          syncList.Add(credSyncPersonal);

          foreach (Record rec in vault.Records)
          {
            CredSyncParameter credSyncObj = new CredSyncParameter();
            credSyncObj.NodeTypeId = NodeTypeIds.Credential;
            credSyncObj.ExternalIdentifier = rec.Link.Id;
            credSyncObj.Name = rec.Name;
            credSyncObj.Personal = true;
            // Username and Domain are both split out of the record's single username field.
            credSyncObj.Username = CredSyncHelper.GetUsernameFromFieldUsername(rec.Username);
            credSyncObj.Domain = CredSyncHelper.GetDomainFromFieldUsername(rec.Username);


            VaultRecord vaultRecord = client.GetMyVaultPassword(string.Format("{0}/keyhub/rest/v1/account/{1}/vault/record/{2}?additional=secret", m_TeldedexSettings.HostIp, accountId, rec.Link.Id));
            if (vaultRecord != null && vaultRecord.AdditionalObjects != null)
            {
              // Each additional object overwrites Password, so the last one wins. With none,
              // Password stays unset.
              foreach (AdditionalObject ado in vaultRecord.AdditionalObjects)
              {
                credSyncObj.Password = vSecureIT2.SetClearTextPassword(ado.Value.Password);
              }
            }

            if (credSyncPersonal.Childs == null)
            {
              credSyncPersonal.Childs = new List<CredSyncParameter>();
            }

            credSyncPersonal.Childs.Add(credSyncObj);
          }
        }
      }

      if (props.SyncPublicObjects)
      {
        if (client == null)
        {
          client = new KeyHubClient(OAuth2Connection);
        }

        // Fetches only the groups that contain this account, with their vault data requested
        // alongside.
        List<Group> groups = client.GetMyGroups(string.Format("{0}/keyhub/rest/v1/group?containsAccount={1}&additional=vault", m_TeldedexSettings.HostIp, accountId));

        if (groups != null)
        {
          foreach (Group group in groups)
          {
            CredSyncParameter credSyncPublic = new CredSyncParameter();
            credSyncPublic.NodeTypeId = NodeTypeIds.FolderCredentials;
            credSyncPublic.ExternalIdentifier = group.Link.Id;
            credSyncPublic.Name = group.Name;
            credSyncPublic.Personal = false;

            // Each group folder is keyed by the group's link id and is added even when its vault
            // read returns nothing.
            syncList.Add(credSyncPublic);

            if (client == null)
            {
              client = new KeyHubClient(OAuth2Connection);
            }

            // Reuses the vault variable from the personal branch and overwrites it for each group.
            vault = client.GetMyVaults(string.Format("{0}/keyhub/rest/v1/group/{1}/vault", m_TeldedexSettings.HostIp, group.Link.Id));
            if (vault != null && vault.Records != null)
            {
              foreach (Record rec in vault.Records)
              {
                CredSyncParameter credSyncObj = new CredSyncParameter();
                credSyncObj.NodeTypeId = NodeTypeIds.Credential;
                credSyncObj.ExternalIdentifier = rec.Link.Id;
                credSyncObj.Name = rec.Name;
                credSyncObj.Personal = false;
                credSyncObj.Username = CredSyncHelper.GetUsernameFromFieldUsername(rec.Username);
                credSyncObj.Domain = CredSyncHelper.GetDomainFromFieldUsername(rec.Username);

                VaultRecord vaultRecord = client.GetMyVaultPassword(string.Format("{0}/keyhub/rest/v1/group/{1}/vault/record/{2}?additional=secret", m_TeldedexSettings.HostIp, group.Link.Id, rec.Link.Id));
                if (vaultRecord != null && vaultRecord.AdditionalObjects != null)
                {
                  foreach (AdditionalObject ado in vaultRecord.AdditionalObjects)
                  {
                    credSyncObj.Password = vSecureIT2.SetClearTextPassword(ado.Value.Password);
                  }
                }

                if (credSyncPublic.Childs == null)
                {
                  credSyncPublic.Childs = new List<CredSyncParameter>();
                }

                credSyncPublic.Childs.Add(credSyncObj);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Reads the vault at account/{accountId}/vault/{id} and copies username, domain and password
    /// into one CredentialsProperties. With several records the last one's values remain, and with
    /// none an empty object is returned.
    /// </summary>
    CredentialsProperties ReadCredFromKeyHub(TeldedexSyncProperties props, string id, string accountId)
    {
      CredentialsProperties credProps = new CredentialsProperties();
      KeyHubClient client = new KeyHubClient(OAuth2Connection);
      Vault vault = client.GetMyVaults(string.Format("{0}/keyhub/rest/v1/account/{1}/vault/{2}", m_TeldedexSettings.HostIp, accountId, id));

      if (vault != null && vault.Records != null)
      {
        foreach (Record rec in vault.Records)
        {
          credProps.Username = CredSyncHelper.GetUsernameFromFieldUsername(rec.Username);
          credProps.Domain = CredSyncHelper.GetDomainFromFieldUsername(rec.Username);

          VaultRecord vaultRecord = client.GetMyVaultPassword(string.Format("{0}/keyhub/rest/v1/account/{1}/vault/record/{2}?additional=secret", m_TeldedexSettings.HostIp, accountId, rec.Link.Id));
          if (vaultRecord != null && vaultRecord.AdditionalObjects != null)
          {
            foreach (AdditionalObject ado in vaultRecord.AdditionalObjects)
            {
              credProps.Password = vSecureIT2.SetClearTextPassword(ado.Value.Password);
            }
          }
        }
      }

      return credProps;
    }

    /// <summary>
    /// Returns the account's provisioning token password, or an empty string when sign-in fails or
    /// a call throws. An error message is added only for exceptions.
    /// </summary>
    public string GetRotatingPwd()
    {
      try
      {
        // Skips a new sign-in when CreateTeldedexSourceStructureList already signed in on this
        // instance.
        if (Authenticated == true || AuthenticateKeyHub() == true)
        {
          KeyHubClient client = new KeyHubClient(OAuth2Connection);
          RotatingPwd pwd = client.GetMyRotatingPwd(string.Format("{0}/keyhub/rest/v1/account/provisioning/tokenpwd", m_TeldedexSettings.HostIp));
          // A null response makes this line throw, which lands in the catch and yields an empty
          // string.
          return pwd.Password;
        }
      }
      catch (Exception exc)
      {
        MessagesAccessor.Messages.AddMessage(m_Owner, MessageTypes.Error, Properties.Resources.SyncErrorReadingFromTeldedex, exc);
        return string.Empty;
      }

      return string.Empty;
    }

    /// <summary>
    /// Writes the given password into every credential whose Teldedex properties enable
    /// UseRotatingPwd.
    /// </summary>
    public void SaveRotatingPwdinCreds(string rotatingPwd)
    {
      try
      {
        // Scans every stored Teldedex credential property entry across all items, not only those
        // under one sync folder.
        IEnumerable<IPropertiesItemData> props = DataAccessor.PropertiesGetAllByType(NodeRolePropertyIds.TeldedexCredentialProperties);
        foreach (IPropertiesItemData prop in props)
        {
          // An exception at any step stops the whole loop. Credentials handled before it keep the
          // new password, and those after it stay unchanged.
          TeldedexCredentialProperties tProps = (TeldedexCredentialProperties) SerializerFunctions.GetObjectFromXmlString(typeof(TeldedexCredentialProperties), prop.XmlData);

          if (tProps.UseRotatingPwd == true)
          {
            IEnumerable<IPropertiesItemData> itemProps = DataAccessor.PropertiesGetAll(prop.ItemId);
            foreach (IPropertiesItemData item in itemProps)
            {
              if (item.PropertiesId == NodeRolePropertyIds.CredentialProperties)
              {
                CredentialsProperties credProps = (CredentialsProperties) SerializerFunctions.GetObjectFromXmlString(typeof(CredentialsProperties), item.XmlData);
                if (credProps != null)
                {
                  credProps.AlwaysPromptForPassword = false;
                  credProps.Password = vSecureIT2.SetClearTextPassword(rotatingPwd);
                  item.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(CredentialsProperties), credProps);
                  DataAccessor.PropertiesSet(item);
                  // Only the first credential property entry on the item that deserializes is
                  // written. The break then moves on to the next flagged item.
                  break;
                }
              }
            }
          }
        }
      }
      catch (Exception exc)
      {
        MessagesAccessor.Messages.AddMessage(m_Owner, MessageTypes.Error, Properties.Resources.Error_SaveRotatingPwd, exc);
        return;
      }
    }

    /// <summary>
    /// Get credentitals from Teldedex Server
    /// </summary>
    public string GetCredentialsFromTeldedex(ref CredentialsProperties credProps, string ident, ref string errorMessage)
    {
      // Returns "?" when sign-in fails or an exception occurs, and "!" after a read. On an
      // exception errorMessage gets its message and credProps keeps its earlier value. Unlike
      // GetRotatingPwd, this always signs in again.
      string ret = "?";

      try
      {
        if (AuthenticateKeyHub() == true)
        {
          string accountId = GetAccountId();
          // SyncProperties is whatever SyncTeldedex last set and can be null if it was never
          // called.
          credProps = ReadCredFromKeyHub(SyncProperties, ident, accountId);
          ret = "!";
        }
      }
      catch (Exception exc)
      {
        errorMessage = exc.Message;
      }

      return ret;
    }
  }
}
