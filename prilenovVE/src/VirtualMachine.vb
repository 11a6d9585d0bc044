Imports prileno.vVE.GuestCustomization

''' <summary>
''' A virtual machine or template as a connector read it from its server.
''' </summary>
Public Class VirtualMachine
    Public Identifier As String
    Public UUID As String
    ''' <summary>Identifier the console of the platform uses (Hyper-V: the VMId).</summary>
    Public ConsoleIdentifier As String
    Public Name As String
    Public Description As String
    Public FolderPath As String
    ''' <summary>-1 marks a machine without a database index.</summary>
    Public DBIndex As Integer = -1
    Public IsTemplate As Boolean
    Public IsCustomizable As Boolean
    ''' <summary>True when the connector read the extended property set.</summary>
    Public AllProperties As Boolean
    Public RoleAssigned As Boolean
    Public PowerStatus As PowerState = PowerState.powerState_Unknown
    Public StatusString As String
    Public HardwareVersion As VirtualHardwareVersion = VirtualHardwareVersion.VirtualHardwareVersionUnknown
    Public vCPU As Integer
    ''' <summary>Configured memory in MB.</summary>
    Public Memory As Long
    Public GuestMemory As Long
    Public UsedCPUMhz As Integer
    ''' <summary>Storage figures in GB.</summary>
    Public UsedStorage As Decimal
    Public ProvisionedStorage As Decimal
    Public NotSharedStorage As Decimal
    ''' <summary>Name of the guest operating system.</summary>
    Public OSSystemname As String
    ''' <summary>Host name the guest reports, where the platform tells it.</summary>
    Public OSHostName As String
    Public ToolsStatus As VMToolsStatus = VMToolsStatus.VMToolsUnknown
    Public ToolsVersion As String
    Public VMHost As VEHost
    Public VMVirtualEnvironment As VirtualEnvironment
    ''' <summary>Network adapters by their order; the first is the primary adapter.</summary>
    Public NetworkAdapter As New SortedList(Of Integer, VENetworkAdapter)
    ''' <summary>Created by the connector when the machine has disks.</summary>
    Public VirtualDisks As SortedList(Of String, VEVirtualDisk)
    Public CustomFields As New Dictionary(Of String, String)
    Public GuestCustomizationProperties As GuestCustomizationProperties
    ''' <summary>The platform's own objects behind this machine (server object, hardware and guest profiles).</summary>
    Public VEObject As Object
    Public HardwareProfile As Object
    Public GuestOSProfile As Object

    Public Sub New()
    End Sub

    ''' <summary>A machine known by name only; readFromServer is False where the machine is not looked up.</summary>
    Public Sub New(ByVal name As String, ByVal readFromServer As Boolean)
        Me.Name = name
    End Sub

    ''' <summary>A shallow copy: lists and objects are shared with this machine.</summary>
    Public Function Copy() As VirtualMachine
        Return DirectCast(MemberwiseClone(), VirtualMachine)
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class

''' <summary>The host a machine runs on.</summary>
Public Class VEHost
    Public HostIdentifier As String
    Public Name As String
    Public HostType As VEStructureTypes
End Class

''' <summary>A virtual disk of a machine; Tag carries the platform's disk object.</summary>
Public Class VEVirtualDisk
    Public ID As String
    Public Name As String
    Public Tag As Object
    Public Datastore As VEStructureItem

    Public Sub New(ByVal id As String)
        Me.ID = id
    End Sub
End Class
