''' <summary>
''' The connection data of one virtual environment (a vCenter/ESX server or an SCVMM server).
''' </summary>
Public Class VirtualEnvironment
    Public DisplayName As String
    ''' <summary>Host name or address; "host:port" is accepted where the connector talks HTTP.</summary>
    Public ServerAddress As String
    ''' <summary>0 means the protocol's default port.</summary>
    Public Port As Integer
    Public Username As String
    Public Password As String
    ''' <summary>-1 marks an environment without a database index.</summary>
    Public DBIndex As Integer = -1
End Class

''' <summary>Raised by the virtual-environment layer.</summary>
<Serializable()>
Public Class VEException
    Inherits Exception

    Public Sub New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
