''' <summary>
''' Holds one logical network definition: a name, an ID and a back-reference to an MSHLogicalNetwork
''' that starts as Nothing. The host group path and subnet/VLAN lists are created empty and can be
''' changed in place but not replaced.
''' </summary>
Public Class MSHLogicalNetworkDefinition
    Private m_HostGroupPaths As List(Of String)
    Private m_SubnetVLans As List(Of VESubnetVLan)

    Public Property Name As String
    Public Property ID As String
    Public Property LogicalNetwork As MSHLogicalNetwork

    Public ReadOnly Property HostGroupPaths As List(Of String)
        Get
            Return m_HostGroupPaths
        End Get
    End Property

    Public ReadOnly Property SubnetVLans As List(Of VESubnetVLan)
        Get
            Return m_SubnetVLans
        End Get
    End Property

    Public Sub New()
        Me.New(String.Empty, String.Empty)
    End Sub
    Public Sub New(ByVal Name As String, ByVal ID As String)
        Me.Name = Name
        Me.ID = ID
        Me.LogicalNetwork = Nothing
        m_HostGroupPaths = New List(Of String)
        m_SubnetVLans = New List(Of VESubnetVLan)
    End Sub

End Class
