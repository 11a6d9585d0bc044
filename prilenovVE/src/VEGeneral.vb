' Defines small data types used across the virtual-environment code. They include a record of the
' power state expected for a virtual machine, an exception type derived from VEException, and two
' descriptor classes holding name, ID, description and tag values. The types mostly hold values;
' their only logic is the text formatting in PowerStateEntry.ToString and constructor chaining.
#Region "Power State"
Public Class PowerStateEntry
    Public VMIdentifier As String
    Public VMName As String
    ''' <summary>
    ''' -1 is the default; only the five-argument constructor overwrites it, so entries made by the
    ''' other constructors keep -1.
    ''' </summary>
    Public VMDBIndex As Integer = -1
    ''' <summary>
    ''' No constructor sets TimeStamp, so it stays 0 until a caller assigns it.
    ''' </summary>
    Public TimeStamp As Integer
    Public VirtualEnvironment As VirtualEnvironment

    Public ExpectedPowerState As PowerState

    Public Sub New()
    End Sub
    ''' <summary>
    ''' The constructors do not chain. Each one sets only the fields it takes, leaving VMName and
    ''' VirtualEnvironment Nothing, VMDBIndex -1 and TimeStamp 0 when they are not given.
    ''' </summary>
    Public Sub New(ByVal IdentifierVM As String, ByVal expectedPowerState As PowerState)
        Me.VMIdentifier = IdentifierVM
        Me.ExpectedPowerState = expectedPowerState
    End Sub

    Public Sub New(ByVal IdentifierVM As String, ByVal Name As String, ByVal expectedPowerState As PowerState)
        Me.ExpectedPowerState = expectedPowerState
        Me.VMIdentifier = IdentifierVM
        Me.VMName = Name
    End Sub

    Public Sub New(ByVal IdentifierVM As String, ByVal Name As String, ByVal DBIndex As Integer, ByVal virtualEnvironment As VirtualEnvironment, ByVal expectedPowerState As PowerState)
        Me.ExpectedPowerState = expectedPowerState
        Me.VMIdentifier = IdentifierVM
        Me.VMName = Name
        Me.VMDBIndex = DBIndex
        Me.VirtualEnvironment = virtualEnvironment
    End Sub

    ''' <summary>
    ''' Produces one comma-separated line of label:value pairs. A Nothing VMName or VMIdentifier
    ''' appends nothing after its label. For example, the two-argument constructor with identifier
    ''' "vm-1" gives
    ''' "VMName:,VMIdentifier:vm-1,ExpectedPowerState:&lt;state&gt;,VirtualEnvironment:Nothing,VMDBIndex:-1,TimeStamp:0".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New System.Text.StringBuilder
        sb.Append("VMName:")
        sb.Append(Me.VMName)
        sb.Append(",VMIdentifier:")
        sb.Append(Me.VMIdentifier)
        sb.Append(",ExpectedPowerState:")
        sb.Append(Me.ExpectedPowerState.ToString)
        sb.Append(",VirtualEnvironment:")
        ' Checked because calling ToString on a Nothing reference would throw instead of producing
        ' the text.
        If Me.VirtualEnvironment IsNot Nothing Then
            sb.Append(Me.VirtualEnvironment.ToString)
        Else
            sb.Append("Nothing")
        End If
        sb.Append(",VMDBIndex:")
        sb.Append(Me.VMDBIndex.ToString)
        sb.Append(",TimeStamp:")
        sb.Append(Me.TimeStamp)

        Return sb.ToString
    End Function
End Class
#End Region
''' <summary>
''' Marked Serializable and given the protected (SerializationInfo, StreamingContext) constructor so
''' the exception can be rebuilt during deserialization. Every constructor simply forwards to
''' VEException.
''' </summary>
<Serializable()> _
Public Class VEItemNotFoundException : Inherits VEException
    Protected Sub New()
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

#Region "Description"

Public Class VEOperatingSystem
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Private _Name As String

    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property
    Private _ID As String

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _Description As String

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property
    Private _Tag As Object

    ''' <summary>
    ''' Chains to the full constructor with all four values Nothing, so every field is set through
    ''' the properties in one place.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As String, ByVal description As String, ByVal tag As Object)
        Me.Name = name
        Me.ID = id
        Me.Description = description
        Me.Tag = tag
    End Sub
End Class

''' <summary>
''' Same shape as VEOperatingSystem plus a UserRole string; Tag holds any caller-supplied object and
''' is never inspected here.
''' </summary>
Public Class VERunAsAccount

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Private _Name As String

    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property
    Private _ID As String

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _Description As String

    Public Property UserRole() As String
        Get
            Return _UserRole
        End Get
        Set(ByVal value As String)
            _UserRole = value
        End Set
    End Property
    Private _UserRole As String

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal value As Object)
            _Tag = value
        End Set
    End Property
    Private _Tag As Object

    ''' <summary>
    ''' Same chaining as VEOperatingSystem, passing five Nothing values to the full constructor.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As String, ByVal description As String, ByVal userRole As String, ByVal tag As Object)
        Me.Name = name
        Me.ID = id
        Me.Description = description
        Me.UserRole = userRole
        Me.Tag = tag
    End Sub
End Class
#End Region
