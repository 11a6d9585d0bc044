using System;

namespace PlugInVMware.DataObjects
{
	/// <summary>
	///  Defines wich field to use for comparision
	/// </summary>
	public enum SyncField
	{
		/// <summary>
		/// Use IPv4 Address
		/// </summary>
		ByIPv4,
		/// <summary>
		/// Use IPv4 and MAC Address
		/// </summary>
		ByIPv4_MAC
	}

	/// <summary>
	/// Which hostname to use for sync
	/// </summary>
	public enum SyncMapping
	{
		/// <summary>
		/// Both Name from VMware
		/// </summary>
		NameName,
		/// <summary>
		/// Use the IPv4 from VMware
		/// </summary>
		NameIPv4
	}

	/// <summary>
	/// What to sync
	/// </summary>
	public enum SyncType
	{
		/// <summary>
		/// Sync Host information but without folders
		/// </summary>
		Host,
		/// <summary>
		/// Sync VMs and template and folders
		/// </summary>
		VMsAndTemplates,
		/// <summary>
		/// After logon into esx server is clusters are avaliable sync them also
		/// </summary>
		HostAndClusters
	}

	/// <summary>
	/// How to get the hosts name via gateway plugin
	/// </summary>
	public enum ProtocolMapping
	{
		/// <summary>
		/// Windows - 0, Othe - 3
		/// </summary>
		WindowsOthers = 0,
		/// <summary>
		/// Take OS from VMware-Host
		/// </summary>
		HostOS = 1,
		/// <summary>
		/// Take Hostname from VMware-Host
		/// </summary>
		Hostname = 2,
		/// <summary>
		/// Other - 3
		/// </summary>
		Other = 3,
		/// <summary>
		/// RDP - 0
		/// </summary>
		RDP = 0,
		/// <summary>
		/// SSH - 1
		/// </summary>
		SSH = 1
	}

	/// <summary>
	/// Esx sync properties saved to the database
	/// </summary>
	[Serializable()]
	public class EsxSyncProperties  : ICloneable
	{
		/// <summary>
		/// Last time synchronized
		/// </summary>
		public DateTime LastSync = DateTime.MinValue;

		/// <summary>
		/// Server to get sync information from
		/// </summary>
		public string EsxHost;

		/// <summary>
		/// Credentials for server
		/// </summary>
		public Guid CredId;

		/// <summary>
		/// Sync type
		/// </summary>
		public SyncType SyncType;

		/// <summary>
		/// Field used for compare
		/// </summary>
		public SyncField CompareField;

		/// <summary>
		/// How to handle deleted items
		/// </summary>
		public CloudAdminCommon.Helper.SyncOptions.SyncDeleteOptions DeleteOption;

		/// <summary>
		/// Mapping for Namefield name -> ? (Name, IPv4)
		/// </summary>
		public SyncMapping Mapping;

		/// <summary>
		/// Protocolmapping for gateway connections
		/// </summary>
		public ProtocolMapping ProtocolMapping = ProtocolMapping.WindowsOthers;

		/// <summary>
		/// Sync all hosts without folder structure
		/// </summary>
		public bool FlatSync;

		/// <summary>
		/// Connection if RDP is possible to html5 client
		/// </summary>
		public bool ConnectUsingHtml;

		/// <summary>
		/// Custom1 to Custom3 hold field names for GetESXField, for example "Memory" or a custom
		/// attribute name; empty means the field is not filled.
		/// </summary>
		public string Custom1 = string.Empty;

		public string Custom2 = string.Empty;

		public string Custom3 = string.Empty;

		/// <summary>
		/// All settings, including LastSync, take part; a null EsxHost compares equal only to another
		/// null EsxHost.
		/// </summary>
		public override bool Equals(object obj)
		{
			if(!(obj is EsxSyncProperties))
				return false;
			
			EsxSyncProperties esp = (EsxSyncProperties)obj;
			return	(string.Equals(EsxHost, esp.EsxHost) &&
				CredId.Equals(esp.CredId) && SyncType.Equals(esp.SyncType) &&
				CompareField.Equals(esp.CompareField) &&
				Mapping.Equals(esp.Mapping) && ProtocolMapping.Equals(esp.ProtocolMapping) &&
				FlatSync.Equals(esp.FlatSync) && DeleteOption.Equals(esp.DeleteOption) && ConnectUsingHtml.Equals(esp.ConnectUsingHtml) &&
				Custom1.Equals(esp.Custom1) && Custom2.Equals(esp.Custom2) && Custom3.Equals(esp.Custom3) &&
				LastSync.Equals(esp.LastSync));
		}
		
		/// <summary>
		/// The hash is reference-based and does not match Equals, so do not use this type as a hash
		/// key.
		/// </summary>
		public override int GetHashCode()
		{
			return base.GetHashCode ();
		}
		/// <summary>
		/// A shallow copy; the strings are immutable, so the clone is independent.
		/// </summary>
		public object Clone()
		{
			return base.MemberwiseClone();
		}
	}
}
