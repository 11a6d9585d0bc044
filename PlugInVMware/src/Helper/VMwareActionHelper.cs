using System;
using System.Collections.Generic;
using CloudAdminAPI.Access;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.Access;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CommonHelper.Helper;
using PlugInVMware.DataObjects;
using prileno.vVE;
using prileno.vVE.vVM;
using prileno.vVELogic;

namespace PlugInVMware.Helper
{
    /// <summary>The power actions on a virtual machine of an ESX/vCenter server.</summary>
    public enum EsxActionTypes
    {
        StartVM,
        StopVM,
        PauseVM,
        ResetVM,
        RebootVM,
        ShutdownVM
    }

    /// <summary>
    /// Reads the server settings a synced VMware connection belongs to (its sync folder's sync and
    /// access properties) and runs power actions on the connections' virtual machines.
    /// </summary>
    public static class VMwareActionHelper
    {
        /// <summary>The ESX sync settings of the sync folder; null when the folder has none.</summary>
        public static EsxSyncProperties GetEsxEnvironmentParameter(Guid hostFolderId)
        {
            return (EsxSyncProperties)SerializerFunctions.GetObjectFromXmlString(typeof(EsxSyncProperties), DataAccessor.PropertiesGet(hostFolderId, NodeTypeIds.FolderConnections, NodeRolePropertyIds.VMware_Folder_Sync));
        }

        /// <summary>The console access credentials of the sync folder; null when the folder has none.</summary>
        public static EsxAccessProperties GetEsxAccessParameter(Guid hostFolderId)
        {
            return (EsxAccessProperties)SerializerFunctions.GetObjectFromXmlString(typeof(EsxAccessProperties), DataAccessor.PropertiesGet(hostFolderId, NodeTypeIds.FolderConnections, VMwarePlugIn.PropertiesId_EsxAccess));
        }

        /// <summary>
        /// Runs the action on the virtual machine (the item's ExternalId) of each connection, on the
        /// server of the folder it was synced from, with the folder's access or sync credentials.
        /// A machine that cannot be reached or refuses the action is reported and the next one follows.
        /// </summary>
        public static void EsxStartAction(List<Guid> itemIds, EsxActionTypes action)
        {
            foreach (Guid itemId in itemIds)
            {
                IBaseItem item = DataAccessor.BaseItemGet(itemId);
                EsxMachineProperties machineProps = (EsxMachineProperties)SerializerFunctions.GetObjectFromXmlString(typeof(EsxMachineProperties), DataAccessor.PropertiesGet(itemId, NodeTypeIds.Connection, NodeRolePropertyIds.VMware_Connection));
                VirtualEnvironment environment = machineProps == null ? null : GetEsxEnvironment(machineProps.EsxHostId);
                if (item == null || environment == null)
                {
                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Warning, Properties.Resources.EsxConsoleControl_Message_NoValidCreds);
                    continue;
                }

                ESXEnvironment esx = new ESXEnvironment(environment);
                VirtualMachine machine = esx.GetVirtualMachineOrTemplate(item.ExternalId, false);
                if (machine == null)
                {
                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Warning, string.Format(Properties.Resources.EsxAction_NoMachine, item.Text));
                    continue;
                }

                VEFunctionsResult result;
                switch (action)
                {
                    case EsxActionTypes.StartVM:
                        result = esx.StartVM(machine, true);
                        break;
                    case EsxActionTypes.StopVM:
                        result = esx.StopVM(machine);
                        break;
                    case EsxActionTypes.PauseVM:
                        result = esx.PauseVM(machine);
                        break;
                    case EsxActionTypes.ResetVM:
                        result = esx.ResetVM(machine);
                        break;
                    case EsxActionTypes.RebootVM:
                        result = esx.GuestSystemReboot(machine);
                        break;
                    default:
                        result = esx.GuestSystemShutdown(machine);
                        break;
                }
                if (result != VEFunctionsResult.Success)
                    MessagesAccessor.Messages.AddMessage(null, MessageTypes.Warning, string.Format(Properties.Resources.EsxAction_Failed, action, item.Text, result + " " + VEConnector.LastErrorDescription));
            }
        }

        /// <summary>
        /// The server of the sync folder with the folder's access credentials, or its sync
        /// credentials when it has none of its own; null without usable credentials.
        /// </summary>
        private static VirtualEnvironment GetEsxEnvironment(Guid hostFolderId)
        {
            EsxSyncProperties serverProp = GetEsxEnvironmentParameter(hostFolderId);
            EsxAccessProperties accessProp = GetEsxAccessParameter(hostFolderId);
            if (serverProp == null)
                return null;
            CredentialsParameter credentials = StandardItemHelper.GetCredentials(accessProp != null && !accessProp.UseSyncCreds ? accessProp.CredId : serverProp.CredId);
            if (credentials == null || credentials.CredentialsProperties == null || credentials.CredentialsProperties.AlwaysPromptForPassword)
                return null;

            VirtualEnvironment environment = new VirtualEnvironment();
            environment.ServerAddress = serverProp.EsxHost;
            environment.Username = string.IsNullOrEmpty(credentials.CredentialsProperties.Domain) ? credentials.CredentialsProperties.Username : credentials.CredentialsProperties.Domain + "\\" + credentials.CredentialsProperties.Username;
            environment.Password = prileno.vSIT2.vSecureIT2.GetClearTextPassword(credentials.CredentialsProperties.Password);
            return environment;
        }
    }
}
