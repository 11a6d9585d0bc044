''' <summary>
''' A hardware profile of SCVMM: processor, memory, boot and device settings of a machine or
''' template. Nothing in a nullable member means the server did not report it.
''' </summary>
Public Class MSHHardwareProfile
    Public Property Name As String
    Public Property ID As String
    Public Property Description As String
    Public Property BootOrder As String()
    Public Property CapabilityProfile As String
    ''' <summary>
    ''' Byte? limits the count to 0 through 255, and VB's conversion of a larger number to Byte
    ''' throws OverflowException rather than wrapping.
    ''' </summary>
    Public Property CPUCount As Byte?
    Public Property CPUMax As Integer?
    Public Property CPUPerVirtualNumaNodeMaximum As Byte?
    Public Property CPUReserve As Integer?
    Public Property CPUType As String
    Public Property DiskIO As Integer?
    Public Property DynamicMemoryBufferPercentage As Integer?
    ''' <summary>
    ''' DynamicMemoryEnabled and the minimum, maximum and buffer values are stored as given, with no
    ''' check between them. A caller that needs minimum ≤ maximum, or ignores them while dynamic
    ''' memory is off, must test that itself.
    ''' </summary>
    Public Property DynamicMemoryEnabled As Boolean?
    Public Property DynamicMemoryMaximumMB As Integer?
    Public Property DynamicMemoryMinimumMB As Integer?
    Public Property ExpectedCPUUtilization As Integer?
    ''' <summary>
    ''' FirstBootDevice and BootOrder are set independently, and nothing here keeps the first
    ''' BootOrder entry equal to it.
    ''' </summary>
    Public Property FirstBootDevice As String
    Public Property Generation As Integer?
    ''' <summary>
    ''' UInteger? keeps the priority non-negative, so a negative number cannot be assigned.
    ''' </summary>
    Public Property HAVMPriority As UInteger?
    Public Property IsDRProtectionRequired As Boolean?
    Public Property IsHighlyAvailable As Boolean?
    Public Property LimitCPUForMigration As Boolean?
    Public Property LimitCPUFunctionality As Boolean?
    Public Property Memory As Integer?
    Public Property MemoryPerVirtualNumaNodeMaximumMB As Integer?
    Public Property MemoryWeight As Integer?
    Public Property MonitorMaximumCount As Integer?
    Public Property MonitorResolutionMaximum As String
    Public Property NetworkUtilization As Integer?
    Public Property NumaIsolationRequired As Boolean?
    Public Property NumLockEnabled As Boolean?
    Public Property Owner As String
    Public Property RecoveryPointObjective As Integer?
    Public Property RelativeWeight As Integer?
    Public Property SecureBootEnabled As Boolean?
    ''' <summary>
    ''' ServerConnection holds the server as an object, while VMMServer below holds text. Both are
    ''' plain properties and neither fills the other.
    ''' </summary>
    Public Property ServerConnection As MSHVMMServer
    Public Property UserRole As String
    Public Property UserRoleID As String
    Public Property VirtualNumaNodesPerSocketMaximum As Byte?
    Public Property VirtualVideoAdapterEnabled As Boolean?
    Public Property VMMServer As String
    ''' <summary>
    ''' These four lists are created with each instance and have no setter, so they are never
    ''' Nothing. Callers fill them with Add instead of assigning a new list.
    ''' </summary>
    Public ReadOnly Property VirtualCOMPorts As New List(Of MSHVirtualCOMPort)
    Public ReadOnly Property VirtualSCSIAdapters As New List(Of MSHVirtualScsiAdapter)
    Public ReadOnly Property VirtualDVDDrives As New List(Of MSHVirtualDVDDrive)
    Public ReadOnly Property VirtualNetworkAdapters As New List(Of VENetworkAdapter)
    ''' <summary>
    ''' Unlike the device lists above, this is a single reference that stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Public Property VirtualFloppyDrive As MSHVirtualFloppyDrive

    ''' <summary>
    ''' Leaves Name and ID Nothing. Every nullable member starts as Nothing and the device lists
    ''' start empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets only the two identifying values; everything else starts as with the parameterless
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As String)
        Me.Name = name
        Me.ID = id
    End Sub
End Class

''' <summary>A guest OS profile of SCVMM: the customization a template applies to a new machine.</summary>
Public Class MSHGuestOSProfile
    Public Property Name As String
    Public Property ID As String
    Public Property Description As String
    Public Property Admin As String
    ''' <summary>
    ''' Only whether a password is set is kept here; no member of the profile holds the password
    ''' text.
    ''' </summary>
    Public Property AdminPasswordHasValue As Boolean?
    ''' <summary>
    ''' Credentials are referenced as MSHRunAsAccount objects, which carry user name and domain but
    ''' no password.
    ''' </summary>
    Public Property AdminPasswordRunAsAccount As MSHRunAsAccount
    Public Property AutoLogonCount As UInteger?
    Public Property AutoLogonCredential As MSHRunAsAccount
    Public Property ComputerName As String
    Public Property DNSDomainName As String
    Public Property DomainAdmin As String
    Public Property DomainAdminPasswordHasValue As Boolean?
    Public Property DomainJoinOrganizationalUnit As String
    Public Property FullName As String
    ''' <summary>
    ''' An array that stays Nothing until assigned, unlike ServerFeatures, which is always an
    ''' allocated list.
    ''' </summary>
    Public Property GuiRunOnceCommands As String()
    Public Property JoinDomain As String
    Public Property JoinDomainRunAsAccount As MSHRunAsAccount
    Public Property JoinWorkgroup As String
    Public Property KeyFile As String
    Public Property KeyString As String
    Public Property MergeAnswerFile As Boolean?
    Public Property OperatingSystem As MSHOperatingSystem
    Public Property OrgName As String
    Public Property ProductKey As String
    Public Property ProductKeyHasValue As Boolean?
    Public Property ServerConnection As MSHVMMServer
    ''' <summary>
    ''' Created with the instance and without a setter, so it is never Nothing; add features to it.
    ''' </summary>
    Public ReadOnly Property ServerFeatures As New List(Of MSHServerFeature)
    Public Property SysprepScript As MSHScript
    Public Property TimeZone As Integer?
    ''' <summary>
    ''' Starts as Nothing, not empty, so a dictionary must be assigned before adding. A Dictionary
    ''' built without a comparer matches keys case-sensitively, so "ComputerName" and "computername"
    ''' become two entries.
    ''' </summary>
    Public Property UnattendSettings As Dictionary(Of String, String)
    Public Property UserRole As String
    Public Property UserRoleID As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As String)
        Me.Name = name
        Me.ID = id
    End Sub
End Class

''' <summary>A Run As account (stored credential) of SCVMM.</summary>
Public Class MSHRunAsAccount
    Public Property Name As String
    Public Property ID As String
    Public Property Description As String
    Public Property Domain As String
    Public Property IsBuiltIn As Boolean?
    Public Property UserName As String
    Public Property UserRole As String
    Public Property UserRoleId As String

    ''' <summary>
    ''' This is the only constructor, so an account cannot be created with New() and always gets a
    ''' name and ID at creation.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As String)
        Me.Name = name
        Me.ID = id
    End Sub
End Class

''' <summary>The VMM management server an object belongs to.</summary>
Public Class MSHVMMServer
    Public Property Name As String
    Public Property FullyQualifiedDomainName As String
    Public Property Port As Integer?
    Public Property ProductVersion As String
End Class

''' <summary>A Windows server role or feature a guest OS profile installs.</summary>
Public Class MSHServerFeature
    Public Property Name As String
    Public Property DisplayName As String
End Class

''' <summary>A script of the library (for example the sysprep answer file).</summary>
Public Class MSHScript
    Public Property Name As String
    Public Property SharePath As String
End Class

''' <summary>A job of SCVMM with its steps and errors.</summary>
Public Class MSHJob
    Public Property ID As String
    Public Property Name As String
    Public Property Description As String
    Public Property CmdletName As String
    Public Property Status As String
    Public Property StatusString As String
    ''' <summary>
    ''' Progress is the reported text and ProgressValue the number; neither is derived from the
    ''' other.
    ''' </summary>
    Public Property Progress As String
    Public Property ProgressValue As Integer?
    ''' <summary>
    ''' Both times are nullable, so EndTime can be Nothing while StartTime has a value. A duration
    ''' needs both tested with HasValue first.
    ''' </summary>
    Public Property StartTime As Date?
    Public Property EndTime As Date?
    Public Property Owner As String
    Public Property OwnerIdentifier As String
    Public Property SessionOwner As String
    Public Property Source As String
    Public Property Target As String
    Public Property TargetObjectID As String
    Public Property TargetObjectType As String
    Public Property ResultName As String
    Public Property ResultObjectID As String
    Public Property ResultObjectType As String
    Public Property ResultObjectTypeName As String
    Public Property ErrorInfo As MSHErrorInfo
    ''' <summary>
    ''' Unlike the read-only lists of the other classes, AdditionalMessages and Steps have setters
    ''' and no initializer. They are Nothing until assigned, so check them before Add or For Each.
    ''' </summary>
    Public Property AdditionalMessages As List(Of MSHErrorInfo)
    ''' <summary>
    ''' CurrentStep and RootStep are separate references, and nothing here requires them to be
    ''' elements of Steps.
    ''' </summary>
    Public Property CurrentStep As MSHJobStep
    Public Property RootStep As MSHJobStep
    Public Property Steps As List(Of MSHJobStep)
    ''' <summary>
    ''' Three states: True, False, or Nothing. In VB, "If job.IsCompleted Then" treats Nothing as
    ''' False.
    ''' </summary>
    Public Property IsCompleted As Boolean?
    Public Property IsFullyCached As Boolean?
    Public Property IsRestartable As Boolean?
    Public Property IsStoppable As Boolean?
    Public Property IsViewOnly As Boolean?
    Public Property IsVisible As Boolean?
    Public Property MarkedForDeletion As Boolean?
    Public Property StepsLoaded As Boolean?
    Public Property WasNotifiedOfCancel As Boolean?
    Public Property ServerConnection As MSHVMMServer
End Class

''' <summary>An error of a job: its code, the problem and what to do.</summary>
Public Class MSHErrorInfo
    Public Property ErrorCodeString As String
    Public Property Problem As String
    Public Property RecommendedAction As String
End Class

''' <summary>A step of a job.</summary>
Public Class MSHJobStep
    Public Property Name As String
    Public Property Description As String
    Public Property Status As String
    Public Property ProgressValue As Integer?
    Public Property ErrorInfo As MSHErrorInfo
End Class

''' <summary>A host group of SCVMM, known by its path ("All Hosts\Group").</summary>
Public Class MSHVMHostGroup
    ''' <summary>
    ''' Path is the identity both constructors require; Name and ID may stay Nothing.
    ''' </summary>
    Public Property Path As String
    Public Property Name As String
    Public Property ID As String
    Public Property Description As String
    ''' <summary>
    ''' The parent link and the child lists are independent. Adding a group to ChildGroups does not
    ''' set its ParentHostGroup, so a caller must set both sides.
    ''' </summary>
    Public Property ParentHostGroup As MSHVMHostGroup
    ''' <summary>
    ''' These four lists are allocated per instance and are read-only, so they are never Nothing.
    ''' Hosts are held as strings, not as host objects.
    ''' </summary>
    Public ReadOnly Property AllChildGroups As New List(Of MSHVMHostGroup)
    Public ReadOnly Property ChildGroups As New List(Of MSHVMHostGroup)
    Public ReadOnly Property AllChildHosts As New List(Of String)
    Public ReadOnly Property Hosts As New List(Of String)
    Public Property AllowUnencryptedTransfers As Boolean?
    Public Property InheritNetworkSettings As Boolean?
    Public Property IsFullyCached As Boolean?
    ''' <summary>
    ''' Stored as reported; it is not derived from ParentHostGroup being Nothing.
    ''' </summary>
    Public Property IsRoot As Boolean?
    Public Property MarkedForDeletion As Boolean?
    Public Property CreationDate As Date?
    Public Property ModificationDate As Date?
    Public Property Creator As String
    Public Property ModifiedBy As String

    Public Sub New(ByVal path As String)
        Me.Path = path
    End Sub

    Public Sub New(ByVal path As String, ByVal name As String, ByVal id As String)
        ' Chains to the path constructor, so the path is stored in one place before Name and ID
        ' are set.
        Me.New(path)
        Me.Name = name
        Me.ID = id
    End Sub
End Class

''' <summary>How well a host suits a machine (SCVMM placement rating, 0 to 5 stars).</summary>
Public Class MSHVMHostRating
    ''' <summary>
    ''' Nullable, but the only constructor takes a non-nullable Single. A rating made through New
    ''' therefore has a value until Nothing is assigned.
    ''' </summary>
    Public Property Rating As Single?
    Public Property Name As String
    Public Property ID As String
    Public Property Description As String
    Public Property CapabilityProfile As String
    Public Property Cloud As String
    Public Property DeploymentPreference As String
    Public Property TransferType As String
    ''' <summary>
    ''' Long? holds amounts beyond Integer's limit of 2,147,483,647.
    ''' </summary>
    Public Property EstimatedHostDiskSpaceRemaining As Long?
    Public Property EstimatedHostMemoryRemaining As Long?
    Public Property EstimatedHostPerf As MSHHostPerf
    Public Property HasQueriedFabricInformation As Boolean?
    Public Property IsFullyCached As Boolean?
    Public Property IsNicOptimizationAvailable As Boolean?
    Public Property IsViewOnly As Boolean?
    Public Property PreferredStorage As MSHIHostStorage
    Public Property PreferredVolume As MSHIHostStorage
    Public Property ServerConnection As MSHVMMServer
    ''' <summary>Name of the host the rating is for.</summary>
    Public Property VMHostName As String
    ''' <summary>
    ''' VMHost and VMHostName are separate. The constructor sets only the name, so VMHost stays
    ''' Nothing until assigned and the two are not kept matching.
    ''' </summary>
    Public Property VMHost As MSHVMHostRatingHostDetails
    ''' <summary>
    ''' All five reason lists are read-only and allocated per instance, so they are never Nothing;
    ''' an empty list means no reasons were added.
    ''' </summary>
    Public ReadOnly Property DeploymentErrorList As New List(Of MSHZeroRatingDescription)
    Public ReadOnly Property InfoReasonList As New List(Of MSHZeroRatingDescription)
    Public ReadOnly Property WarningReasonList As New List(Of MSHZeroRatingDescription)
    Public ReadOnly Property ZeroRatingReasonList As New List(Of MSHZeroRatingDescription)
    Public ReadOnly Property SANErrorDescriptionList As New List(Of MSHSANErrorDescription)

    ''' <summary>
    ''' New MSHVMHostRating(4.5F, "host01") gives Rating 4.5 and VMHostName "host01", with every
    ''' other member unset.
    ''' </summary>
    Public Sub New(ByVal rating As Single, ByVal vmHost As String)
        Me.Rating = rating
        Me.VMHostName = vmHost
    End Sub
End Class

''' <summary>Why a host got a lower or zero rating.</summary>
Public Class MSHZeroRatingDescription
    Public Property Description As String
    Public Property ErrorInfo As String
End Class

''' <summary>Why a SAN transfer to a host is not possible.</summary>
Public Class MSHSANErrorDescription
    Public Property Description As String
    Public Property ErrorInfo As String
End Class

''' <summary>The host of a rating with the details shown beside it.</summary>
Public Class MSHVMHostRatingHostDetails
    Inherits VEStructureItem
    Public Property ID As String
    Public Property OperatingSystem As String
    Public Property OverallStateString As String
    Public Property VirtualizationPlatformDetail As String
    Public Property VirtualServerVersionState As String
    ''' <summary>
    ''' These arrays are Nothing until assigned, so test for Nothing before reading Length or
    ''' looping.
    ''' </summary>
    Public Property VMs As String()
    Public Property DiskVolumes As String()
    Public Property VMPaths As String()
End Class

''' <summary>Expected load of a host (rating).</summary>
Public Class MSHHostPerf
    Public Property ID As String
    Public Property CPU As Long?
    Public Property DiskUsage As Long?
    Public Property InstanceNumber As Long?
    Public Property Memory As Long?
    Public Property NetworkUsage As Long?
    Public Property IsViewOnly As Boolean?
    ''' <summary>
    ''' A nullable Date, so reading .Value without HasValue throws InvalidOperationException when no
    ''' time was set.
    ''' </summary>
    Public Property LastUpdatedTimestamp As Date?
End Class

''' <summary>Storage of a host a rating prefers.</summary>
Public Class MSHIHostStorage
    Public Property ID As String
    Public Property Name As String
    ''' <summary>
    ''' ULong? cannot hold negatives. Under VB's default checked arithmetic, Capacity - FreeSpace
    ''' throws OverflowException when FreeSpace is larger, for example 100 - 150.
    ''' </summary>
    Public Property Capacity As ULong?
    Public Property FreeSpace As ULong?
    Public Property IsAvailableForPlacement As Boolean?
    Public Property MountPoints As String()
    Public Property StorageVolumeID As String
End Class

''' <summary>A virtual switch of a host.</summary>
Public Class MSHVirtualNetwork
    Public Property Name As String
    Public Property ID As String
    Public Property Description As String
    Public Property BoundToVMHost As Boolean?
    Public Property HighlyAvailable As Boolean?
    ''' <summary>
    ''' UShort? bounds the VLAN ID to 0 through 65535.
    ''' </summary>
    Public Property HostBoundVlanId As UShort?
    Public Property IsFullyCached As Boolean?
    Public Property IsViewOnly As Boolean?
    Public Property MarkedForDeletion As Boolean?
    Public Property NetworkOptimizationAvailable As Boolean?
    Public Property NetworkOptimizationCapable As Boolean?
    Public Property LogicalNetworks As String()
    Public Property LogicalSwitch As String
    Public Property LogicalSwitchComplianceErrors As String()
    Public Property LogicalSwitchComplianceStatus As String
    ''' <summary>
    ''' Here ServerConnection, VMHost and VMHostID are plain strings, unlike the MSHVMMServer
    ''' references used by the other classes.
    ''' </summary>
    Public Property ServerConnection As String
    Public Property VMHost As String
    Public Property VMHostID As String
    Public Property VMHostNetworkAdapters As String()
    Public Property VMwarePortGroups As String()

    Public Sub New(ByVal name As String, ByVal id As String)
        Me.Name = name
        Me.ID = id
    End Sub
End Class

''' <summary>A VM network of SCVMM with its subnets.</summary>
Public Class MSHVMNetwork
    Public Property Name As String
    Public Property ID As String
    ''' <summary>
    ''' Not nullable, so a new network holds the enum member with value 0 until IsolationType is
    ''' assigned, for example from GetVmNetworkIsolationType.
    ''' </summary>
    Public Property IsolationType As NetworkIsolationTypes
    ''' <summary>
    ''' A plain Boolean, False by default. It is not derived from IsolationType, so it can disagree
    ''' with PVLanNetwork unless the caller sets both.
    ''' </summary>
    Public Property IsPrivateVLan As Boolean
    Public Property LogicalNetwork As MSHLogicalNetwork
    ''' <summary>
    ''' Adding a subnet here does not set that subnet's VMNetwork back-reference; the caller sets
    ''' both sides.
    ''' </summary>
    Public ReadOnly Property VMSubnets As New List(Of MSHVMSubnet)

    Public Sub New(ByVal name As String, ByVal id As String)
        Me.Name = name
        Me.ID = id
    End Sub

    ''' <summary>The isolation of SCVMM's IsolationType text; no isolation means the external switch.</summary>
    Public Shared Function GetVmNetworkIsolationType(ByVal isolationType As String) As NetworkIsolationTypes
        ' Lower-casing with the invariant culture makes the match case-insensitive and independent
        ' of the current culture. For example, "VLANNetwork" becomes "vlannetwork" and maps to
        ' VLanNetwork. A Nothing argument throws NullReferenceException here.
        Select Case isolationType.ToLowerInvariant()
            Case "vlannetwork"
                Return NetworkIsolationTypes.VLanNetwork
            Case "pvlannetwork"
                Return NetworkIsolationTypes.PVLanNetwork
            Case Else
                ' Any other text ends here rather than raising an error, including an empty string
                ' or a misspelling such as "vlan network".
                Return NetworkIsolationTypes.ExternallySwitchOnPremisesNetwork
        End Select
    End Function
End Class

''' <summary>A subnet of a VM network.</summary>
Public Class MSHVMSubnet
    Public Property Name As String
    Public Property ID As String
    ''' <summary>
    ''' A non-nullable UInteger, so it reads 0 until assigned.
    ''' </summary>
    Public Property VMSubnetID As UInteger
    ''' <summary>
    ''' Back-reference to the owning network; the LogicalNetwork property reads through it.
    ''' </summary>
    Public Property VMNetwork As MSHVMNetwork
    Public Property LogicalNetworkDefinition As MSHLogicalNetworkDefinition
    ''' <summary>
    ''' Allocated with each subnet and read-only, so it is never Nothing.
    ''' </summary>
    Public ReadOnly Property SubnetVLans As New List(Of VESubnetVLan)

    ''' <summary>The logical network of the VM network the subnet belongs to.</summary>
    Public ReadOnly Property LogicalNetwork As MSHLogicalNetwork
        Get
            ' Reads through VMNetwork on each call, so it follows later changes to that network.
            ' It gives Nothing both when VMNetwork is unset and when VMNetwork.LogicalNetwork is
            ' Nothing.
            Return If(VMNetwork Is Nothing, Nothing, VMNetwork.LogicalNetwork)
        End Get
    End Property
End Class

Public Class MSHVirtualScsiAdapter
    Public Property ID As String
    Public Property Name As String
    Public Property SCSIControllerType As String
    ''' <summary>
    ''' The brackets let the keyword Shared serve as a property name; callers write adapter.Shared.
    ''' </summary>
    Public Property [Shared] As Boolean?
End Class

Public Class MSHVirtualDVDDrive
    Public Property ID As String
    Public Property Name As String
    ''' <summary>
    ''' Bus and Lun are nullable, so comparing drive positions needs HasValue checks or
    ''' nullable-aware comparison.
    ''' </summary>
    Public Property Bus As Integer?
    Public Property Lun As Integer?
    Public Property Connection As String
    Public Property HostDrive As String
    ''' <summary>
    ''' The image is referenced only by the ISO and ISOId strings, not held as an object.
    ''' </summary>
    Public Property ISO As String
    Public Property ISOId As String
End Class

Public Class MSHVirtualFloppyDrive
    Public Property ID As String
    Public Property Name As String
    Public Property Connection As String
    ''' <summary>
    ''' Nothing until assigned.
    ''' </summary>
    Public Property VirtualFloppyDisk As MSHVirtualFloppyDisk
End Class

Public Class MSHVirtualFloppyDisk
    Public Property ID As String
    Public Property Name As String
End Class

''' <summary>A virtual hard disk and where it lies (host volume or library share); sizes in bytes.</summary>
Public Class MSHVirtualHardDisk
    Public Property ID As String
    Public Property Name As String
    Public Property HostType As String
    Public Property HostVolume As String
    Public Property HostVolumeId As String
    Public Property LibraryShareName As String
    Public Property LibraryShareId As String
    ''' <summary>
    ''' Decimal and not nullable, so both sizes read 0 until assigned, and an unset size cannot be
    ''' told from a zero one. Decimal holds counts beyond Long's range without loss.
    ''' </summary>
    Public Property MaximumSize As Decimal
    Public Property Size As Decimal
End Class
