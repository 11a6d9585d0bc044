' Stand-in for System.Management.Automation: the PSObject model of PowerShell results (only the members the SCVMM code uses).
Namespace System.Management.Automation

    ''' <summary>A member of a PSObject.</summary>
    Public MustInherit Class PSMemberInfo
        Public Property Name As String
    End Class

    ''' <summary>A property of a PSObject.</summary>
    Public MustInherit Class PSPropertyInfo
        Inherits PSMemberInfo
        Public MustOverride Property Value As Object
    End Class

    ''' <summary>A property that carries its value itself, as deserialized remote objects do.</summary>
    Public Class PSNoteProperty
        Inherits PSPropertyInfo
        Private m_Value As Object

        Public Sub New(name As String, value As Object)
            Me.Name = name
            m_Value = value
        End Sub

        Public Overrides Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                m_Value = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Name & "=" & If(m_Value Is Nothing, "", m_Value.ToString())
        End Function
    End Class

    ''' <summary>Members looked up by name, ignoring case; an unknown name gives Nothing.</summary>
    Public Class PSMemberInfoCollection(Of T As PSMemberInfo)
        Implements IEnumerable(Of T)
        Private ReadOnly m_Members As New List(Of T)

        Default Public ReadOnly Property Item(name As String) As T
            Get
                Return m_Members.FirstOrDefault(Function(m) String.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Sub Add(member As T)
            If Item(member.Name) IsNot Nothing Then Throw New ArgumentException("The member " & member.Name & " already exists.")
            m_Members.Add(member)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return m_Members.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>An object of the PowerShell pipeline: a base object plus its properties.</summary>
    Public Class PSObject
        Private ReadOnly m_Base As Object
        Private ReadOnly m_Properties As New PSMemberInfoCollection(Of PSPropertyInfo)

        Public Sub New()
            m_Base = New PSCustomObject()
        End Sub

        Public Sub New(obj As Object)
            If obj Is Nothing Then Throw New ArgumentNullException(NameOf(obj))
            m_Base = obj
        End Sub

        Public ReadOnly Property BaseObject As Object
            Get
                Return m_Base
            End Get
        End Property

        Public ReadOnly Property Properties As PSMemberInfoCollection(Of PSPropertyInfo)
            Get
                Return m_Properties
            End Get
        End Property

        Public Overrides Function ToString() As String
            If TypeOf m_Base IsNot PSCustomObject Then Return m_Base.ToString()
            Return "@{" & String.Join("; ", m_Properties.Select(Function(p) p.ToString())) & "}"
        End Function
    End Class

    ''' <summary>The base object of a PSObject made of properties only.</summary>
    Public Class PSCustomObject
    End Class

End Namespace
