''' <summary>
''' An item of the environment's structure: a folder, datacenter, host, datastore or network, or
''' a machine inside a view (its VirtualMachine is kept in Properties("VirtualMachine")).
''' </summary>
Public Class VEStructureItem
    Public Identifier As String
    Public Name As String
    Public DisplayName As String
    Public MyType As VEStructureTypes
    Public VEType As VirtualEnvironmentType
    ''' <summary>Further values by name (a view's machine item holds its VirtualMachine); created by the connector when needed.</summary>
    Public Properties As Dictionary(Of String, Object)
    Public Childs As SortedList(Of String, VEStructureItem)
    Public VMsAndTemplates As SortedList(Of String, VEStructureItem)
    Public Networks As SortedList(Of String, VEStructureItem)
    Public Datastores As SortedList(Of String, VEStructureItem)
    ''' <summary>Datastore capacities in GB (free also in KB).</summary>
    Public CapacityTotal As Decimal
    Public CapacityFree As Decimal
    Public CapacityFreeInKB As Long
    Public IsAvailableForPlacement As Boolean
    ''' <summary>Network items: the logical network, subnets and VLANs behind a VM network.</summary>
    Public LogicalNetwork As VEStructureItem
    Public Subnets As SortedList(Of String, VEStructureItem)
    Public SubnetVLans As List(Of VESubnetVLan)
    Public VirtualNetworkName As String
    Public NetworkIsolationType As NetworkIsolationTypes
    Public NetworkIsPrivateVLan As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal identifier As String, ByVal type As VEStructureTypes)
        Me.Name = name
        Me.Identifier = identifier
        Me.MyType = type
    End Sub

    Public Overrides Function ToString() As String
        Return If(DisplayName, Name)
    End Function
End Class
