''' <summary>
''' Holds one logical network: a name, an ID, two flags and a link to an MSHVirtualNetwork that
''' starts as Nothing. The definitions list is created empty in the full constructor and exposed
''' only as a read-only reference. Callers can therefore add or remove definitions in place but
''' cannot replace the list. The shorter constructors delegate with empty strings and False flags.
''' </summary>
Public Class MSHLogicalNetwork
    Private m_LogicalNetworkDefinitions As List(Of MSHLogicalNetworkDefinition)

    Public Property Name As String
    Public Property ID As String
    Public Property NetworkVirtualizationEnabled As Boolean
    Public Property IsLogicalNetworkDefinitionIsolated As Boolean
    Public Property VirtualNetwork As MSHVirtualNetwork

    Public ReadOnly Property LogicalNetworkDefinitions As List(Of MSHLogicalNetworkDefinition)
        Get
            Return m_LogicalNetworkDefinitions
        End Get
    End Property

    Public Sub New()
        Me.New(String.Empty, String.Empty, False, False)
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As String)
        Me.New(Name, ID, False, False)
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As String, ByVal NetworkVirtualizationEnabled As Boolean, ByVal IsLogicalNetworkDefinitionIsolated As Boolean)
        Me.Name = Name
        Me.ID = ID
        Me.NetworkVirtualizationEnabled = NetworkVirtualizationEnabled
        Me.IsLogicalNetworkDefinitionIsolated = IsLogicalNetworkDefinitionIsolated
        m_LogicalNetworkDefinitions = New List(Of MSHLogicalNetworkDefinition)
        Me.VirtualNetwork = Nothing
    End Sub

End Class
