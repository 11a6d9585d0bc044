using System;

namespace PlugInVMware.DataObjects
{
	/// <summary>
	/// Hyper-V Machines additional information
	/// </summary>
	[Serializable()]
	public class HyperVMachineProperties : ICloneable
	{
		#region Access properties

		/// <summary>
		/// Host id
		/// </summary>
		public Guid HyperVHostId = Guid.Empty;

		/// <summary>
		/// direct issue remote desktop connection because remote desktop is not possible
		/// </summary>
		public string HyperVRealHost = string.Empty;

		/// <summary>
		/// Console identifier for theUrl
		/// </summary>
		public string ConsoleIdentifier = string.Empty;

		#endregion



		#region Overrides
		/// <summary>
		/// HyperVRealHost is left out of equality, so records that differ only in the real host
		/// compare equal.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (!(obj is HyperVMachineProperties))
				return false;
			HyperVMachineProperties eap = (HyperVMachineProperties)obj;
			return (HyperVHostId.Equals(eap.HyperVHostId) 
				&& ConsoleIdentifier.Equals(eap.ConsoleIdentifier)
				);
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}
		public object Clone()
		{
			return base.MemberwiseClone();
		}
		#endregion
	}
}
