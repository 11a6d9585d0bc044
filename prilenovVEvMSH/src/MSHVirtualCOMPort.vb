''' <summary>
''' Holds one virtual COM port. The constructors set only the name, ID and port number, and the
''' parameterless one uses empty strings and port 0. The connection, host port, named pipe, text
''' file, host COM port and modem-wait values all start as Nothing.
''' </summary>
Public Class MSHVirtualCOMPort
    Public Property Connection As String
    Public Property HostPort As Byte?
    Public Property ID As String
    Public Property Name As String
    Public Property NamedPipe As String
    Public Property PortNumber As Byte
    Public Property TextFile As String
    Public Property VMHostCOMPort As Byte?
    Public Property WaitForModem As Boolean?
    Public Sub New()
        Me.New(String.Empty, String.Empty, 0)
    End Sub
    Public Sub New(ByVal name As String, ByVal id As String, ByVal portNumber As Byte)
        Me.Name = name
        Me.ID = id
        Me.PortNumber = portNumber
        Me.Connection = Nothing
        Me.HostPort = Nothing
        Me.NamedPipe = Nothing
        Me.TextFile = Nothing
        Me.VMHostCOMPort = Nothing
        Me.WaitForModem = Nothing
    End Sub
End Class
