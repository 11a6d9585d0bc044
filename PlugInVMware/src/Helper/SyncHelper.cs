/*
 * Synchronizes a folder in the connection tree with the virtual machines on a VMware ESX/vCenter
 * server or a Hyper-V host. StartSyncVMware and StartSyncHyperV check the license, host and
 * credentials, then call SyncVMFolder. SyncVMFolder reads the machines from the server, builds a
 * tree of SyncParameter objects, merges it into the database inside one transaction, and then tags
 * every item below the folder with host properties. When that succeeds, the caller stamps
 * LastSync, stores the sync settings as XML on the folder and, unless silent, refreshes the
 * folder's children in the desktop.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using vVE = prileno.vVE;
using vVM = prileno.vVE.vVM;
using vMSH = prileno.vVE.vMSH;

using PlugInVMware.DataObjects;

namespace PlugInVMware.Helper
{
	/// <summary>
	/// Helper for ESX/vCenterServer Sync
	/// </summary>
	public class SyncHelper
	{
		/// <summary>
		/// Start synchronisation of ESX machines
		/// </summary>
		/// <param name="owner"></param>
		/// <param name="folderParams"></param>
		/// <param name="props"></param>
		/// <param name="silent"></param>
		/// <returns></returns>
		public static bool StartSyncVMware(IWin32Window owner, CloudAdminAPI.Interfaces.IBaseItem folderParams, EsxSyncProperties props, bool silent)
		{
			// Checks run in order and each failure adds an information message and returns false,
			// so nothing is read from the server or written to the database until host, credential
			// id, stored credentials and a non-prompting password are all present.
			if(CloudAdminCommon.Access.ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.FREEWARE)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, CloudAdminResources.Resources.Information, CloudAdminResources.Resources.Sync_Freeware_NotAllowed);
				return false;
			}
			// The start message goes out before validation, so it is shown even when a later check
			// fails.
			CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, string.Empty, string.Format(Properties.Resources.SyncEsxStart, folderParams.Text), false);
			if(props.EsxHost == null || props.EsxHost.Length == 0)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.NoEsxHostSpecified);
				return false;
			}
			// get credentials
			if(props.CredId.Equals(Guid.Empty))
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.NoCredsSpecified);
				return false;
			}
			// A non-empty id can still point at credentials that no longer exist, so a null result
			// is reported the same way as a missing id.
			CloudAdminCommon.DataObjects.CredentialsParameter creds = CloudAdminCommon.Helper.StandardItemHelper.GetCredentials(props.CredId);
			if(creds == null)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.NoCredsSpecified);
				return false;
			}
			// no passwordprompt
			if(creds.CredentialsProperties.AlwaysPromptForPassword)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.CredsWithPasswordPromptSpecified);
				return false;
			}

			Cursor.Current = Cursors.WaitCursor;
			// Custom field settings are passed on only when they are enabled for ESX sync;
			// otherwise null is passed and no custom columns are filled.
			CloudAdminCommon.DataObjects.ConnectionCustomFieldsSettings customFields = CloudAdminCommon.Access.ConfigDataAccessor.CustomFieldsSettings;
			if(customFields == null || !customFields.UseForESXSync)
				customFields = null;
			if(SyncVMFolder(owner, folderParams, creds, props, customFields))
			{
				// LastSync is set before serializing, so the XML stored on the folder carries the
				// new UTC time and the next Equals against the old settings is false.
				props.LastSync = DateTime.UtcNow;
				CloudAdminCommon.Access.DataAccessor.PropertiesSet(new CloudAdminAPI.DataObjects.PropertiesItemData()
				{
					ItemId = folderParams.ItemId,
					PropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.VMware_Folder_Sync,
					XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(EsxSyncProperties), props)
				});
				// Silent runs skip the tree refresh, leaving the caller to update the view.
				if(!silent)
				{
					Cursor.Current = Cursors.WaitCursor;
					CloudAdminAPI.Access.DesktopAccessor.DesktopInterface.RefreshNodeChilds(folderParams);
					Cursor.Current = Cursors.Default;	
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Synchronize Hyper-V Machines
		/// </summary>
		/// <param name="owner"></param>
		/// <param name="folderParams"></param>
		/// <param name="props"></param>
		/// <param name="silent"></param>
		/// <returns></returns>
		public static bool StartSyncHyperV(IWin32Window owner, CloudAdminAPI.Interfaces.IBaseItem folderParams, HyperVSyncProperties props, bool silent)
		{
			if (CloudAdminCommon.Access.ConfigDataAccessor.License.ProdLicType == CommonHelper.License.ProductType.FREEWARE)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, CloudAdminResources.Resources.Information, CloudAdminResources.Resources.Sync_Freeware_NotAllowed);
				return false;
			}
			CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, string.Empty, string.Format(Properties.Resources.SyncHyperVStart, folderParams.Text), false);
			if (props.HyperVHost == null || props.HyperVHost.Length == 0)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.NoHyperVHostSpecified);
				return false;
			}
			// get credentials
			if (props.CredId.Equals(Guid.Empty))
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.NoCredsSpecified);
				return false;
			}
			CloudAdminCommon.DataObjects.CredentialsParameter creds = CloudAdminCommon.Helper.StandardItemHelper.GetCredentials(props.CredId);
			if (creds == null)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.NoCredsSpecified);
				return false;
			}
			// no passwordprompt
			if (creds.CredentialsProperties.AlwaysPromptForPassword)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.SyncTitle_NotPossible, Properties.Resources.CredsWithPasswordPromptSpecified);
				return false;
			}

			// Hyper-V passes null for custom fields, so its machines never get Custom1 to Custom3
			// values.
			if (SyncVMFolder(owner, folderParams, creds, props, null))
			{
				props.LastSync = DateTime.UtcNow;
				// The Hyper-V settings are stored under their own property id, separate from the
				// VMware folder settings.
				CloudAdminCommon.Access.DataAccessor.PropertiesSet(new CloudAdminAPI.DataObjects.PropertiesItemData()
				{
					ItemId = folderParams.ItemId,
					PropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.HyperV_Folder_Sync,
					XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(HyperVSyncProperties), props)
				});
				if(!silent)
				{
					Cursor.Current = Cursors.WaitCursor;
					CloudAdminAPI.Access.DesktopAccessor.DesktopInterface.RefreshNodeChilds(folderParams);
					Cursor.Current = Cursors.Default;	
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Synchronize a VMware Folder
		/// </summary>
		/// <param name="owner"></param>
		/// <param name="folderParams"></param>
		/// <param name="creds"></param>
		/// <param name="props"></param>
		/// <param name="customFields"></param>
		/// <returns></returns>
		public static bool SyncVMFolder(IWin32Window owner, CloudAdminAPI.Interfaces.IBaseItem folderParams, CloudAdminCommon.DataObjects.CredentialsParameter creds, object props, CloudAdminCommon.DataObjects.ConnectionCustomFieldsSettings customFields)
		{
			// parameters collects the top-level entries of the tree handed to SyncSubObjects: host
			// or inventory folders, or machines directly in flat mode.
			List<CloudAdminCommon.Helper.SyncParameter> parameters = new List<CloudAdminCommon.Helper.SyncParameter>();
			CloudAdminCommon.Helper.SyncOptions syncOptions = new CloudAdminCommon.Helper.SyncOptions();
			try
			{
				Cursor.Current = Cursors.WaitCursor;
				// prepare environment
				vVE.VirtualEnvironment environment = new vVE.VirtualEnvironment();
				environment.DisplayName = folderParams.Text;
				// The stored password is turned back into clear text here because the environment
				// logs on with it.
				environment.Password = prileno.vSIT2.vSecureIT2.GetClearTextPassword(creds.CredentialsProperties.Password);

				if (creds.CredentialsProperties.Domain != null && creds.CredentialsProperties.Domain.Length > 0)
					environment.Username = creds.CredentialsProperties.Domain + @"\" + creds.CredentialsProperties.Username;
				else
					environment.Username = creds.CredentialsProperties.Username;
				Dictionary<string, vVE.VirtualMachine> machines = null;
				vVE.VEStructureItem viewAndTemp = null;
				// These defaults hold when props is neither settings type; for Hyper-V the mapping
				// stays NameName, so the IPv4 name mapping applies only to VMware.
				SyncType t = SyncType.HostAndClusters;
				SyncMapping mapping = SyncMapping.NameName;
				bool flat = false;
				if(props is EsxSyncProperties)
				{
					EsxSyncProperties esxProps = (EsxSyncProperties)props;
					// Trailing whitespace is removed from the host name before it is used as the
					// server address.
					environment.ServerAddress = esxProps.EsxHost.TrimEnd();
					t = esxProps.SyncType;
					syncOptions.DeleteOption = esxProps.DeleteOption;
					mapping = esxProps.Mapping;
					flat = esxProps.FlatSync;
					
					vVM.ESXEnvironment env = new vVM.ESXEnvironment(environment);
					// Host sync asks for a flat dictionary of machines; every other VMware sync
					// type asks for the VMs-and-templates structure view instead.
					if(esxProps.SyncType == SyncType.Host)
					{
						machines = env.GetVirtualMachines(true);
					}
					else
					{
						viewAndTemp = env.GetVmAndTemplatesView(null, true);
					}
				}
				else if(props is HyperVSyncProperties)
				{
					HyperVSyncProperties hyperProps = (HyperVSyncProperties)props;
					environment.ServerAddress = hyperProps.HyperVHost.TrimEnd();
					t = hyperProps.SyncType;
					syncOptions.DeleteOption = hyperProps.DeleteOption;
					flat = hyperProps.FlatSync;
					vMSH.MSHEnvironment env = new vMSH.MSHEnvironment(environment);
                    // The Hyper-V environment is connected explicitly before it is queried.
                    env.ConnectEnvironment4Job(environment);
					
					// Only the Host sync type loads Hyper-V machines; for other types viewAndTemp
					// stays null and the structure branch below reports the server as not valid.
					if(hyperProps.SyncType == SyncType.Host)
					{
						machines = env.GetVirtualMachines(true);
					}
				}

				// t, not the type of props, picks the branch, so both VMware and Hyper-V host
				// syncs share the grouping code below.
				if(t == SyncType.Host)
				{
					if(machines == null)
					{
						CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.NoValidEsxServer);
						return false;
					}

					foreach(vVE.VirtualMachine m in machines.Values)
					{
						// Machines without a host are skipped entirely.
						if(m.VMHost != null)
						{
							// VMware groups by the host's identifier, Hyper-V by the host's name;
							// this key becomes the ExternalIdentifier of the host folder.
							string hostIdent = m.VMHost.HostIdentifier;
							if(props is HyperVSyncProperties)
							{
								hostIdent = m.VMHost.Name;
							}
							// Looking up an existing entry keeps all machines of one host under a
							// single folder. In flat mode the host entry is never added, so the
							// lookup misses each time and the machine is added directly to
							// parameters further down.
							CloudAdminCommon.Helper.SyncParameter hostParam = parameters.Find(delegate(CloudAdminCommon.Helper.SyncParameter cp){return cp.ExternalIdentifier == hostIdent;});
							if(hostParam == null)
							{
								hostParam = new CloudAdminCommon.Helper.SyncParameter();
								hostParam.ExternalIdentifier = hostIdent;
								hostParam.Name = m.VMHost.Name;
								hostParam.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections;
								if(!flat)
									parameters.Add(hostParam);
							}
							if(hostParam.Childs == null)
								hostParam.Childs = new List<CloudAdminCommon.Helper.SyncParameter>();

							CloudAdminCommon.Helper.SyncParameter param = new CloudAdminCommon.Helper.SyncParameter();
							param.Name = m.Name;
							// The computer name starts as the VM name, is replaced by the guest OS
							// host name when one is reported, and by the first adapter's IPv4 when
							// the mapping is NameIPv4 and that address is not empty.
							param.ComputerName = m.Name;
							if(m.OSHostName != null && m.OSHostName.Length > 0)
								param.ComputerName = m.OSHostName;
							if(m.NetworkAdapter != null && m.NetworkAdapter.Count > 0)
							{
								bool first = false;
								foreach(prileno.vVELogic.Networking.NetworkAdapter na in m.NetworkAdapter.Values)
								{
									if(!first)
									{
										param.MACAddress = na.MACAddress;
										if(mapping == SyncMapping.NameIPv4 && !string.IsNullOrEmpty(na.IP_v4))
											param.ComputerName = na.IP_v4;
										param.IPv4 = na.IP_v4;
										first = true;
									}
									else
									{
										param.AdditionalIPv4.Add(na.IP_v4);
									}
								}
							}
							param.ExternalIdentifier = m.Identifier;
							param.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection;
							param.Description = m.Description;
							param.ConsoleIdentifier = m.ConsoleIdentifier;
							// HostIdentifier is the host name for both platforms, even though
							// VMware groups by HostIdentifier above.
							param.HostIdentifier = m.VMHost.Name;
							// The protocol is set only for VMware syncs and defaults to RDP; any
							// mapping other than WindowsOthers keeps RDP.
							if(props != null && props is EsxSyncProperties)
							{
								param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.RDP;
								// With WindowsOthers the guest OS name decides: one containing
								// "windows" in any case gives RDP, any other non-empty name gives
								// SSH, and an empty name gives RDP. Because ProtocolMapping.RDP
								// has the same value 0, it takes this branch too.
								if(((EsxSyncProperties)props).ProtocolMapping == ProtocolMapping.WindowsOthers)
								{
									if(m.OSSystemname.ToLower().Contains("windows"))
									{
										param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.RDP;
									}
									else if(m.OSSystemname.Length > 0)
									{
										param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.SSH;
									}
									else
									{
										param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.RDP;
									}
								}
								// A custom column is filled only when the global setting is on,
								// the sync names a source field for it, and the column has a
								// label.
								if(customFields != null && customFields.UseForESXSync)
								{
									EsxSyncProperties esxProps = (EsxSyncProperties)props;
									if(!string.IsNullOrEmpty(esxProps.Custom1) && !string.IsNullOrEmpty(customFields.Custom1Text))
										param.Custom1 = GetESXField(esxProps.Custom1, m);
									if(!string.IsNullOrEmpty(esxProps.Custom2) && !string.IsNullOrEmpty(customFields.Custom2Text))
										param.Custom2 = GetESXField(esxProps.Custom2, m);
									if(!string.IsNullOrEmpty(esxProps.Custom3) && !string.IsNullOrEmpty(customFields.Custom3Text))
										param.Custom3 = GetESXField(esxProps.Custom3, m);
								}
							}
							// Flat mode puts every machine at the top level; otherwise it goes
							// under its host's folder entry.
							if (flat)
								parameters.Add(param);
							else
								hostParam.Childs.Add(param);
						}
					}
				}
				else // Vm and templates
				{
					// A missing structure view, including every non-Host Hyper-V sync, ends the
					// sync with the not-valid-server message.
					if(viewAndTemp == null)
					{
						CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Information, Properties.Resources.NoValidEsxServer);
						return false;
					}
					if(viewAndTemp != null)
						AddSyncObjectToList(parameters, viewAndTemp, null, mapping, props, customFields);
				}
			}
			catch(Exception ex)
			{
				// Any error while connecting or reading the server stops the sync before the
				// database is touched; finally restores the cursor on every path.
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Exception, Properties.Resources.Sync_Error, ex);
				return false;
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}

			// sync structure in database
			syncOptions.SyncExternalId = true;
			CloudAdminCommon.Access.DataAccessor.StartTransaction();
			// SyncSubObjects fills specialParams by reference; the Hyper-V tagging reads it, keyed
			// by database item id, with values of the form console identifier, pipe, real host.
			Dictionary<Guid, string> specialParams = new Dictionary<Guid, string>();
			CloudAdminCommon.Helper.CommonSyncHelper.SyncSubObjects(owner, folderParams, parameters, syncOptions, CloudAdminCommon.Helper.SyncColumns.GetVMSyncColumns(), ref specialParams);
			try
			{
				// Both calls start with the sync folder as source and parent, so every item below
				// it records that folder's id as its host; only after tagging succeeds is the
				// transaction committed, otherwise it is rolled back.
				if(props is EsxSyncProperties)
					_AddEsxHostsToConnections(folderParams, folderParams);
				else
					_AddHyperVHostsToConnections(folderParams, folderParams, specialParams);
				CloudAdminCommon.Access.DataAccessor.EndTransaction(true);
			}
			catch(Exception ex)
			{
				CloudAdminAPI.Access.MessagesAccessor.Messages.AddMessage(owner, CloudAdminAPI.Access.MessageTypes.Exception, Properties.Resources.Sync_Error, ex);
				CloudAdminCommon.Access.DataAccessor.EndTransaction(false);
				return false;
			}
			return true;
		}

		/// <summary>
		/// Get existing custom property
		/// </summary>
		/// <param name="fieldName"></param>
		/// <param name="machine"></param>
		/// <returns></returns>
		private static string GetESXField(string fieldName, vVE.VirtualMachine machine)
		{
			// Four names map to built-in machine properties; any other name is looked up among the
			// machine's custom fields, and an unknown name yields an empty string. For
			// "ToolsVersion" the result is machine.ToolsVersion.
			if(fieldName == "Memory")
			{
				return machine.Memory.ToString();
			}
			else if(fieldName == "ToolsStatus")
			{
				return machine.ToolsStatus.ToString();
			}
			else if(fieldName == "ToolsVersion")
			{
				return machine.ToolsVersion;
			}
			else if(fieldName == "GuestOSFullname")
			{
				return machine.OSSystemname;
			}

			if(machine.CustomFields.ContainsKey(fieldName))
				return machine.CustomFields[fieldName];

			return string.Empty;
		}

		/// <summary>
		/// Add esx machine
		/// </summary>
		/// <param name="sourceFolders"></param>
		/// <param name="child"></param>
		/// <param name="folderToAdd"></param>
		/// <param name="mapping"></param>
		private static void AddSyncObjectToList(List<CloudAdminCommon.Helper.SyncParameter> sourceFolders, vVE.VEStructureItem child, CloudAdminCommon.Helper.SyncParameter folderToAdd, SyncMapping mapping, object props, CloudAdminCommon.DataObjects.ConnectionCustomFieldsSettings customFields)
		{
			// folder
			if(child.MyType == vVE.VEStructureTypes.Folder_Vms_and_Templates || 
				child.MyType == vVE.VEStructureTypes.Datasets || 
				child.MyType == vVE.VEStructureTypes.Datacenter || 
				child.MyType == vVE.VEStructureTypes.ComputeResource ||
				child.MyType == vVE.VEStructureTypes.Folder_Hosts_and_Clusters)
			{
				// Only folder-like node types are handled; a child of any other type is ignored
				// along with everything beneath it. The existing-entry lookup searches only the
				// top-level list, so a nested folder that is not yet there is created and attached
				// to folderToAdd.
				CloudAdminCommon.Helper.SyncParameter _folder = sourceFolders.Find(delegate(CloudAdminCommon.Helper.SyncParameter cp){return cp.ExternalIdentifier == child.Identifier;});
				if(_folder == null)
				{
					_folder = new CloudAdminCommon.Helper.SyncParameter();
					_folder.ExternalIdentifier = child.Identifier;
					_folder.Name = child.Name;
					_folder.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections;
					if(folderToAdd != null)
						folderToAdd.Childs.Add(_folder);
					else
						sourceFolders.Add(_folder);
				}
				// Childs is always set here before the recursion below passes this folder as
				// folderToAdd, which is what lets a nested call add into folderToAdd.Childs.
				if(_folder.Childs == null)
					_folder.Childs = new List<CloudAdminCommon.Helper.SyncParameter>();

				if(child.VMsAndTemplates != null)
				{
					foreach(vVE.VEStructureItem vm in child.VMsAndTemplates.Values)
					{
						CloudAdminCommon.Helper.SyncParameter param = new CloudAdminCommon.Helper.SyncParameter();
						param.Name = vm.Name;
						// Unlike host sync, the guest OS host name is not used; the computer name
						// is the VM name, or the first adapter's IPv4 under NameIPv4.
						param.ComputerName = vm.Name;
						param.ExternalIdentifier = vm.Identifier;
						param.NodeTypeId = CloudAdminAPI.BaseIds.NodeTypeIds.Connection;
						// Details come from the VirtualMachine object stored in the item's
						// properties. If reading them throws, the entry keeps whatever was already
						// set and is still added to the folder.
						if(vm.Properties != null && vm.Properties["VirtualMachine"] != null)
						{
							try
							{
								vVE.VirtualMachine m = (vVE.VirtualMachine)vm.Properties["VirtualMachine"];
								param.Description = m.Description;
								if(m.NetworkAdapter != null && m.NetworkAdapter.Count > 0)
								{
									bool first = false;
									foreach(prileno.vVELogic.Networking.NetworkAdapter na in m.NetworkAdapter.Values)
									{
										if(!first)
										{
											param.MACAddress = na.MACAddress;
											if(mapping == SyncMapping.NameIPv4 && !string.IsNullOrEmpty(na.IP_v4))
												param.ComputerName = na.IP_v4;
											param.IPv4 = na.IP_v4;
											first = true;
										}
										else
										{
											param.AdditionalIPv4.Add(na.IP_v4);
										}
									}
								}
								// Protocol and custom fields follow the same rules as in the host
								// branch of SyncVMFolder.
								if(props != null && props is EsxSyncProperties)
								{
									param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.RDP;
									if(((EsxSyncProperties)props).ProtocolMapping == ProtocolMapping.WindowsOthers)
									{
										if(m.OSSystemname.ToLower().Contains("windows"))
										{
											param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.RDP;
										}
										else if(m.OSSystemname.Length > 0)
										{
											param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.SSH;
										}
										else
										{
											param.Protocol = CloudAdminAPI.DataObjects.ConnectionProtocols.RDP;
										}
									}
									if(customFields != null && customFields.UseForESXSync)
									{
										EsxSyncProperties esxProps = (EsxSyncProperties)props;
										if(!string.IsNullOrEmpty(esxProps.Custom1) && !string.IsNullOrEmpty(customFields.Custom1Text))
											param.Custom1 = GetESXField(esxProps.Custom1, m);
										if(!string.IsNullOrEmpty(esxProps.Custom2) && !string.IsNullOrEmpty(customFields.Custom2Text))
											param.Custom2 = GetESXField(esxProps.Custom2, m);
										if(!string.IsNullOrEmpty(esxProps.Custom3) && !string.IsNullOrEmpty(customFields.Custom3Text))
											param.Custom3 = GetESXField(esxProps.Custom3, m);
									}
								}
							}
							catch(Exception)
							{
							}
						}
						_folder.Childs.Add(param);
					}
				}


				// Sub-items are processed depth first, each nested under the folder entry built
				// for this item.
				if(child.Childs != null)
				{
					foreach(vVE.VEStructureItem ci in child.Childs.Values)
					{
						AddSyncObjectToList(sourceFolders, ci, _folder, mapping, props, customFields);
					}
				}
			}

		}

		#region Add ESX Hosts

		/// <summary>
		/// Add ESX/vCenter Information to the connections which are in this sync folder
		/// </summary>
		/// <param name="sourceItem"></param>
		/// <param name="parentItem"></param>
		private static void _AddEsxHostsToConnections(CloudAdminAPI.Interfaces.IBaseItem sourceItem, CloudAdminAPI.Interfaces.IBaseItem parentItem)
		{
			// Every child, folder or connection, has its VMware connection properties replaced
			// with a new object pointing at the sync folder; subfolders are then walked
			// recursively.
			foreach(CloudAdminAPI.Interfaces.IBaseItem child in CloudAdminCommon.Access.DataAccessor.BaseItemGetChilds(parentItem.ItemId))
			{
				EsxMachineProperties hostProps = new EsxMachineProperties();
				hostProps.EsxHostId = sourceItem.ItemId;
				CloudAdminCommon.Access.DataAccessor.PropertiesSet(new CloudAdminAPI.DataObjects.PropertiesItemData()
				{
					ItemId = child.ItemId,
					PropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.VMware_Connection,
					XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(EsxMachineProperties), hostProps)
				});

				if(child.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections)
				{
					_AddEsxHostsToConnections(sourceItem, child);
				}
			}
		}
		
		/// <summary>
		/// Add hyperv hosts to the connection
		/// </summary>
		/// <param name="sourceItem"></param>
		/// <param name="parentItem"></param>
		private static void _AddHyperVHostsToConnections(CloudAdminAPI.Interfaces.IBaseItem sourceItem, CloudAdminAPI.Interfaces.IBaseItem parentItem, Dictionary<Guid, string> specialParams)
		{
			foreach(CloudAdminAPI.Interfaces.IBaseItem child in CloudAdminCommon.Access.DataAccessor.BaseItemGetChilds(parentItem.ItemId))
			{
				HyperVMachineProperties hostProps = new HyperVMachineProperties();
				hostProps.HyperVHostId = sourceItem.ItemId;
				// Only items listed by SyncSubObjects get a console identifier and real host. A
				// value like "abc|hv01" gives "abc" and "hv01"; a value without a pipe sets the
				// console identifier, fails on the second part, and leaves the real host empty.
				if(specialParams.ContainsKey(child.ItemId))
				{
					try
					{
						string[] parts = specialParams[child.ItemId].Split('|');
						hostProps.ConsoleIdentifier = parts[0];
						hostProps.HyperVRealHost = parts[1];
					}
					catch(Exception)
					{
					}
				}
				// The properties are written even when no special entry exists, so every item
				// still records the sync folder as its Hyper-V host.
				CloudAdminCommon.Access.DataAccessor.PropertiesSet(new CloudAdminAPI.DataObjects.PropertiesItemData()
				{
					ItemId = child.ItemId,
					PropertiesId = CloudAdminAPI.BaseIds.NodeRolePropertyIds.HyperV_Connection,
					XmlData = CommonHelper.Helper.SerializerFunctions.GetXmlStringForObject(typeof(HyperVMachineProperties), hostProps)
				});

				if(child.NodeTypeId == CloudAdminAPI.BaseIds.NodeTypeIds.FolderConnections)
				{
					_AddHyperVHostsToConnections(sourceItem, child, specialParams);
				}
			}
		}

		#endregion

		/// <summary>
		/// Helper internal structure
		/// </summary>
		public class VMHostStructure
		{
			/// <summary>
			/// Pairs one host with its machines, keyed by string.
			/// </summary>
			public vVE.VEHost Host;
			public Dictionary<string, vVE.VirtualMachine> Machines;
		}
	
	}
}
