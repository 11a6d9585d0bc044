Imports prileno.vVELogic.Networking

''' <summary>A network adapter of a machine with the platform's network assignment.</summary>
Public Class VENetworkAdapter
    Inherits NetworkAdapter
    Public Identifier As Integer
    ''' <summary>Position of the adapter; the machine's adapters are keyed by it.</summary>
    Public Order As Integer
    Public VEAdapterID As String
    Public NetWorkControllerType As NetworkControllerTypes = NetworkControllerTypes.Unknown
    Public Description As String
    Public UseManualMacAddress As Boolean
    Public VMNetworkOptimizationEnabled As Boolean?
    Public MACAddressSpoofingEnabled As Boolean?
    Public GuestIPNetworkVirtualizationUpdatesEnabled As Boolean?
    Public LogicalNetworkName As String
    Public VMNetworkName As String
    Public VirtualNetworkName As String
    Public NetworkName As String
    Public NetworkId As String
    Public NetworkType As VEStructureTypes
    Public VMSubnetName As String
    Public VLanEnabled As Boolean
    Public VLanID As Integer
    Public IPv4AddressType As String
    Public IPv6AddressType As String
    Public IP_v6 As String
    ''' <summary>The adapter the machine boots from over the network.</summary>
    Public PXE As Boolean
End Class

''' <summary>A subnet with its VLAN, as written by the server: "subnet-vlan[ secondary vlan]".</summary>
Public Class VESubnetVLan
    Public Subnet As String
    Public VLanID As Integer
    Public SecondaryVLanID As Integer
    Public IsVLanEnabled As Boolean
    Public IsSecondaryVLanEnabled As Boolean
    Public SupportsDHCP As Boolean
    Public IsAssignedToVMSubnet As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal subnet As String, ByVal vLanID As Integer)
        Me.Subnet = subnet
        Me.VLanID = vLanID
    End Sub

    Public Overrides Function ToString() As String
        Return Subnet & "-" & VLanID.ToString() & If(IsSecondaryVLanEnabled, " " & SecondaryVLanID.ToString(), "")
    End Function
End Class

Namespace Global.prileno.vVELogic.Networking

    ''' <summary>A network adapter with its MAC and first IPv4 address.</summary>
    Public Class NetworkAdapter
        Public MACAddress As String
        Public IP_v4 As String
    End Class

    Public Enum NetworkControllerTypes
        Unknown = 0
        VmxNet3
        E1000
        Synthetic
    End Enum

End Namespace
