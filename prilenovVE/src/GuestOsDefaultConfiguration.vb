' Holds the default and supported hardware settings for one guest operating system. These cover
' identifiers and a display name, memory limits and a recommendation, CPU, core and socket maxima,
' disk, controller and network card choices, and a set of capability flags. Every property is a
' plain read/write wrapper over its own private field with no validation or cross-checks, so the
' object carries exactly what callers assign. Several values have a companion Boolean ending in
' Specified, stored independently of the value. The constructor creates empty lists for the
' supported disk controllers and Ethernet cards, so those two properties start non-Nothing.
Imports System.Collections.Generic

''' <summary>
''' New instances hold 0, False or Nothing in every member except the two lists. For the two Integer
''' settings that have a Specified companion, that flag is the only way to tell an explicit 0 from a
''' value never supplied.
''' </summary>
Public Class GuestOsDefaultConfiguration

#Region "Property"

    ' Fields
    Private _OsVersionId As String
    Private _OsFamilyId As String
    Private _OsDisplayName As String
    ''' <summary>
    ''' Memory values carry no unit in this class. Nothing enforces MemorySupportedMinimum &lt;=
    ''' MemoryRecommended &lt;= MemorySupportedMaximum, so any such ordering has to be checked by
    ''' the code that fills or reads these values.
    ''' </summary>
    Private _MemoryRecommended As Integer
    Private _MemorySupportedMinimum As Integer
    Private _MemorySupportedMaximum As Integer
    Private _CPUsSupportedMaximumNumber As Integer
    Private _CoresPerSocketSupportedMaximumNumber As Integer
    ''' <summary>
    ''' The value's setter does not touch this flag. A caller that assigns
    ''' CoresPerSocketSupportedMaximumNumber must also set this to True for consumers that check the
    ''' flag to treat the value as present. The same holds for the socket pair below.
    ''' </summary>
    Private _CoresPerSocketSupportedMaximumNumberSpecified As Boolean
    Private _PhysicalSocketsSupportedMaximumNumber As Integer
    Private _PhysicalSocketsSupportedMaximumNumberSpecified As Boolean
    Private _ColorDepthRecommended As Integer
    Private _DiskSizeRecommended As Integer
    ''' <summary>
    ''' Both recommended-controller strings are free text, kept side by side and never checked
    ''' against DiskControllersSupported.
    ''' </summary>
    Private _SCSIControllerRecommended As String
    Private _DiskControllerRecommended As String
    ''' <summary>
    ''' Created empty by the constructor; the property setter replaces the list reference, so
    ''' assigning Nothing later brings back a null list.
    ''' </summary>
    Private _DiskControllersSupported As List(Of String)
    Private _DiskMaximumNumberSupported As Integer
    Private _EthernetCardRecommended As String
    Private _EthernetCardsSupported As List(Of String)
    ''' <summary>
    ''' Each capability flag from here on, except SupportsWakeOnLan, is paired with a Specified
    ''' flag. Read together, each pair gives three states: not specified, specified False and
    ''' specified True.
    ''' </summary>
    Private _SupportsCpuHotAdd As Boolean
    Private _SupportsCpuHotAddSpecified As Boolean
    Private _SupportsCpuHotRemove As Boolean
    Private _SupportsCpuHotRemoveSpecified As Boolean
    Private _SupportsMemoryHotAdd As Boolean
    Private _SupportsMemoryHotAddSpecified As Boolean
    Private _SupportsSlaveDisk As Boolean
    Private _SupportsSlaveDiskSpecified As Boolean
    Private _SupportsVMI As Boolean
    Private _SupportsVMISpecified As Boolean
    ''' <summary>
    ''' Unlike the other capability flags this one has no Specified companion, so False cannot be
    ''' told apart from not supplied.
    ''' </summary>
    Private _SupportsWakeOnLan As Boolean

    ' Properties
    Public Property OsVersionId() As String
        Get
            Return Me._OsVersionId
        End Get
        Set(ByVal value As String)
            Me._OsVersionId = value
        End Set
    End Property

    Public Property OsFamilyId() As String
        Get
            Return Me._OsFamilyId
        End Get
        Set(ByVal value As String)
            Me._OsFamilyId = value
        End Set
    End Property

    Public Property OsDisplayName() As String
        Get
            Return Me._OsDisplayName
        End Get
        Set(ByVal value As String)
            Me._OsDisplayName = value
        End Set
    End Property

    Public Property MemoryRecommended() As Integer
        Get
            Return Me._MemoryRecommended
        End Get
        Set(ByVal value As Integer)
            Me._MemoryRecommended = value
        End Set
    End Property

    Public Property MemorySupportedMinimum() As Integer
        Get
            Return Me._MemorySupportedMinimum
        End Get
        Set(ByVal value As Integer)
            Me._MemorySupportedMinimum = value
        End Set
    End Property

    Public Property MemorySupportedMaximum() As Integer
        Get
            Return Me._MemorySupportedMaximum
        End Get
        Set(ByVal value As Integer)
            Me._MemorySupportedMaximum = value
        End Set
    End Property

    Public Property CPUsSupportedMaximumNumber() As Integer
        Get
            Return Me._CPUsSupportedMaximumNumber
        End Get
        Set(ByVal value As Integer)
            Me._CPUsSupportedMaximumNumber = value
        End Set
    End Property

    Public Property CoresPerSocketSupportedMaximumNumber() As Integer
        Get
            Return Me._CoresPerSocketSupportedMaximumNumber
        End Get
        Set(ByVal value As Integer)
            Me._CoresPerSocketSupportedMaximumNumber = value
        End Set
    End Property

    Public Property CoresPerSocketSupportedMaximumNumberSpecified() As Boolean
        Get
            Return Me._CoresPerSocketSupportedMaximumNumberSpecified
        End Get
        Set(ByVal value As Boolean)
            Me._CoresPerSocketSupportedMaximumNumberSpecified = value
        End Set
    End Property

    Public Property PhysicalSocketsSupportedMaximumNumber() As Integer
        Get
            Return Me._PhysicalSocketsSupportedMaximumNumber
        End Get
        Set(ByVal value As Integer)
            Me._PhysicalSocketsSupportedMaximumNumber = value
        End Set
    End Property

    Public Property PhysicalSocketsSupportedMaximumNumberSpecified() As Boolean
        Get
            Return Me._PhysicalSocketsSupportedMaximumNumberSpecified
        End Get
        Set(ByVal value As Boolean)
            Me._PhysicalSocketsSupportedMaximumNumberSpecified = value
        End Set
    End Property

    Public Property ColorDepthRecommended() As Integer
        Get
            Return Me._ColorDepthRecommended
        End Get
        Set(ByVal value As Integer)
            Me._ColorDepthRecommended = value
        End Set
    End Property

    Public Property DiskSizeRecommended() As Integer
        Get
            Return Me._DiskSizeRecommended
        End Get
        Set(ByVal value As Integer)
            Me._DiskSizeRecommended = value
        End Set
    End Property

    Public Property SCSIControllerRecommended() As String
        Get
            Return Me._SCSIControllerRecommended
        End Get
        Set(ByVal value As String)
            Me._SCSIControllerRecommended = value
        End Set
    End Property

    Public Property DiskControllerRecommended() As String
        Get
            Return Me._DiskControllerRecommended
        End Get
        Set(ByVal value As String)
            Me._DiskControllerRecommended = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored list itself rather than a copy, so a caller that adds or removes items on
    ''' the result changes this object's state directly.
    ''' </summary>
    Public Property DiskControllersSupported() As List(Of String)
        Get
            Return Me._DiskControllersSupported
        End Get
        Set(ByVal value As List(Of String))
            Me._DiskControllersSupported = value
        End Set
    End Property

    Public Property DiskMaximumNumberSupported() As Integer
        Get
            Return Me._DiskMaximumNumberSupported
        End Get
        Set(ByVal value As Integer)
            Me._DiskMaximumNumberSupported = value
        End Set
    End Property

    Public Property EthernetCardRecommended() As String
        Get
            Return Me._EthernetCardRecommended
        End Get
        Set(ByVal value As String)
            Me._EthernetCardRecommended = value
        End Set
    End Property

    ''' <summary>
    ''' Same reference semantics as DiskControllersSupported: the returned list is the one this
    ''' object holds.
    ''' </summary>
    Public Property EthernetCardsSupported() As List(Of String)
        Get
            Return Me._EthernetCardsSupported
        End Get
        Set(ByVal value As List(Of String))
            Me._EthernetCardsSupported = value
        End Set
    End Property

    Public Property SupportsCpuHotAdd() As Boolean
        Get
            Return Me._SupportsCpuHotAdd
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsCpuHotAdd = value
        End Set
    End Property

    Public Property SupportsCpuHotAddSpecified() As Boolean
        Get
            Return Me._SupportsCpuHotAddSpecified
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsCpuHotAddSpecified = value
        End Set
    End Property

    Public Property SupportsCpuHotRemove() As Boolean
        Get
            Return Me._SupportsCpuHotRemove
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsCpuHotRemove = value
        End Set
    End Property

    Public Property SupportsCpuHotRemoveSpecified() As Boolean
        Get
            Return Me._SupportsCpuHotRemoveSpecified
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsCpuHotRemoveSpecified = value
        End Set
    End Property

    Public Property SupportsMemoryHotAdd() As Boolean
        Get
            Return Me._SupportsMemoryHotAdd
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsMemoryHotAdd = value
        End Set
    End Property

    Public Property SupportsMemoryHotAddSpecified() As Boolean
        Get
            Return Me._SupportsMemoryHotAddSpecified
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsMemoryHotAddSpecified = value
        End Set
    End Property

    Public Property SupportsSlaveDisk() As Boolean
        Get
            Return Me._SupportsSlaveDisk
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsSlaveDisk = value
        End Set
    End Property

    Public Property SupportsSlaveDiskSpecified() As Boolean
        Get
            Return Me._SupportsSlaveDiskSpecified
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsSlaveDiskSpecified = value
        End Set
    End Property

    Public Property SupportsVMI() As Boolean
        Get
            Return Me._SupportsVMI
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsVMI = value
        End Set
    End Property

    Public Property SupportsVMISpecified() As Boolean
        Get
            Return Me._SupportsVMISpecified
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsVMISpecified = value
        End Set
    End Property

    Public Property SupportsWakeOnLan() As Boolean
        Get
            Return Me._SupportsWakeOnLan
        End Get
        Set(ByVal value As Boolean)
            Me._SupportsWakeOnLan = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Only the two list properties are initialised. Going through the setters has the same effect
    ''' as assigning the fields, since they just store the value. Every other member keeps its
    ''' type's default.
    ''' </summary>
    Public Sub New()

        Me.DiskControllersSupported = New List(Of String)


        Me.EthernetCardsSupported = New List(Of String)

    End Sub

End Class
