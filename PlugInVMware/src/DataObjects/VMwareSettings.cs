using System;

namespace PlugInVMware.DataObjects
{
	/// <summary>
	/// vmware settings
	/// </summary>
	[Serializable()]
	public class VMwareSettings
	{
		#region properties
		/// <summary>
		/// Ignore certificates
		/// </summary>
		public bool IgnoreCertificates = true;
		/// <summary>
		/// preffered browser to connect vCenterServer
		/// </summary>
		public CloudAdminCommon.DataObjects.BrowserTypes Browser = CloudAdminCommon.DataObjects.BrowserTypes.MicrosoftEdge;

		/// <summary>
		/// preffered browser to connect vCenterServer
		/// </summary>
		public bool UseHTMLClient = true;
		#endregion

		#region Overrides
		/// <summary>
		/// Compares all three settings. GetHashCode stays reference-based, so equal instances may
		/// hash differently.
		/// </summary>
		public override bool Equals(object obj)
		{
			if(!(obj is VMwareSettings))
				return false;
			VMwareSettings eap = (VMwareSettings)obj;
			return	(IgnoreCertificates==eap.IgnoreCertificates && Browser==eap.Browser && UseHTMLClient==eap.UseHTMLClient);
		}
		
		public override int GetHashCode()
		{
			return base.GetHashCode ();
		}
		public object Clone()
		{
			return base.MemberwiseClone();
		}
		#endregion
	}
}
