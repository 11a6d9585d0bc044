''' <summary>Path of a folder on a datastore, one part per level, with the folders beside each part.</summary>
Public Class VEFilePathPart
    Public Name As String
    Public PathPartType As VEFilePathPartType
    Public ParentPart As VEFilePathPart
    ''' <summary>The child that continues the path.</summary>
    Public ChildPart As VEFilePathPart
    Public Childs As New List(Of VEFilePathPart)
    ''' <summary>False once a listing showed the folder empty.</summary>
    Public HasChildsMaybe As Boolean = True
End Class

''' <summary>Expected load of a machine, for rating the hosts it may be placed on.</summary>
Public Class VmPlacementSpecification
    Public CPUExpectedUtilizationPercent As Integer?
    Public DiskIOExpectedCountPerSecond As Integer?
    Public NetworkUtilizationExpectedMbps As Integer?
    Public HighlyAvailable As Boolean?
End Class

Public NotInheritable Class VELogicHelperClass
    Private Sub New()
    End Sub

    ''' <summary>Reads a list written by ListToString.</summary>
    Public Shared Function StringToList(Of T)(ByVal text As String) As List(Of T)
        Using reader As New IO.StringReader(text)
            Return DirectCast(New Xml.Serialization.XmlSerializer(GetType(List(Of T))).Deserialize(reader), List(Of T))
        End Using
    End Function

    ''' <summary>Writes a list as text (XML) that StringToList reads back.</summary>
    Public Shared Function ListToString(Of T)(ByVal list As List(Of T)) As String
        Using writer As New IO.StringWriter()
            Call New Xml.Serialization.XmlSerializer(GetType(List(Of T))).Serialize(writer, list)
            Return writer.ToString()
        End Using
    End Function
End Class
