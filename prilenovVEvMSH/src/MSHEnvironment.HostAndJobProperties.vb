' Converts PowerShell objects returned by virtual machine management cmdlets into the program's
' own model types: jobs, host groups, host ratings, and their nested performance, storage and
' description records. Each converter reads the object's Properties collection by name. It hands
' each value to a typed helper that fills a local or a member of the new model, so a property that
' is absent or of another shape leaves that member at its default. Nested values are converted
' only when they arrive as a PSObject, and lists only when that PSObject wraps an ArrayList. Host
' groups also share state: a caller-supplied SortedList keyed by group path lets separate calls
' link parents, children and placeholders to one object per path.
Imports System.Collections.Generic
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Security.AccessControl


Partial Public Class MSHEnvironment
    Inherits VEConnector


    ''' <summary>
    ''' Builds an MSHJob from one job PSObject. No property is required, so the new job is returned
    ''' in every case and is never Nothing. Members whose property is missing, or nested values that
    ''' are not a PSObject, are simply left unset.
    ''' </summary>
    Private Shared Function SetJobProperties(jobPSPbject As PSObject) As MSHJob
        ' The Properties indexer yields Nothing for a name the object does not have, which is why
        ' every nested lookup below checks for Nothing before reading Value.
        Dim jobPSMemberInfoCollection = jobPSPbject.Properties

        Dim job = New MSHJob

        ' SCVMM Vorgang (MSH-Cmdlet): Get-Job
        ' Get-Job liefert alle Jobs

        ' Result:
        ' ServerConnection: 'RemoteConnection, Name...' MSH-PSObject (mit BaseObject 'Microsoft.SystemCenter.VirtualMachineManager.RemoteConnection')
        ' CmdletName: z.B. 'New-HyperVVirtualMachine', 
        ' Description: ''
        ' EndTime: 23.11.2016 11:29:44
        ' ErrorInfo: MSH-PSObject 'Microsoft.SystemCenter.VirtualMachineManager.ErrorInfo, ...'
        ' ID: z.B. 'e8cc6360-b7f7-4279-9904-e8a6b9d9193d'
        ' IsCompleted: Wahr oder Falsch
        ' IsFullyCached: Wahr oder Falsch
        ' IsRestartable: Wahr oder Falsch
        ' IsStoppable: Wahr oder Falsch
        ' IsViewOnly: Wahr oder Falsch
        ' IsVisible: Wahr oder Falsch
        ' MarkedForDeletion: Wahr oder Falsch
        ' Name: z.B. 'New-HyperVVirtualMachine', 
        ' Owner: Domäne\Benutzer
        ' OwnerIdentifier: '15c5a550-ba31-4bfd-afec-07c81d6cc7d5'
        ' Progress: 'The job is queued: Progress value: 0' 
        ' ProgressValue: 0 bis 100
        ' ResultName: z.B. 'New-HyperVVirtualMachine', 
        ' ResultObjectID: z.B. '8cfcbb04-28a9-4494-8ede-b903b4cac430'
        ' ResultObjectType: z.B: 'None'
        ' ResultObjectTypeName: z.B. 'None', 'VirtualMachine'
        ' RootStep: MSH-PSObject 'JobStepViewModel, ...'
        ' SessionOwner: '' 
        ' Sources MSH-PSObject 'JobResource, ...' (BaseObject: List 1)
        ' Status: z.B. 'Running', Succeeded', 'Failed'
        ' StatusString: '' 
        ' Steps: MSH-PSObject 'JobStepViewModel, ...' (BaseObject: List 10; bei: Add-HyperVCluster)
        ' StepsLoaded: '' 
        ' Target: Name des Zielobjekts
        ' TargetObjectID: z.B. '8cab33c2-17bf-48b1-82ea-0001acce1363'
        ' TargetObjectType: z.B. 'Host', 'HostGroup'
        ' WasNotifiedOfCancel: Wahr oder Falsch

        Dim propertyPSObject As PSObject

        ' AdditionalMessages is used only when its value is a PSObject wrapping an ArrayList. Each
        ' PSObject element is converted to an MSHErrorInfo, while non-PSObject elements and
        ' Nothing results are dropped.
        If jobPSMemberInfoCollection("AdditionalMessages") IsNot Nothing AndAlso
            TypeOf (jobPSMemberInfoCollection("AdditionalMessages").Value) Is PSObject Then

            propertyPSObject = DirectCast(jobPSMemberInfoCollection("AdditionalMessages").Value, PSObject)
            If TypeOf (propertyPSObject.BaseObject) Is ArrayList Then
                Dim arraylist = DirectCast(propertyPSObject.BaseObject, ArrayList)

                For Each item In arraylist
                    If TypeOf (item) Is PSObject Then
                        Dim errorInfo As MSHErrorInfo
                        errorInfo = SetErrorInfoProperties(DirectCast(item, PSObject))
                        If errorInfo IsNot Nothing Then
                            ' The list is created on the first converted message only, so
                            ' job.AdditionalMessages stays Nothing, not empty, when nothing
                            ' converts; readers must test for Nothing.
                            If job.AdditionalMessages Is Nothing Then job.AdditionalMessages = New List(Of MSHErrorInfo)
                            job.AdditionalMessages.Add(errorInfo)
                        End If
                    End If
                Next
            End If
        End If

        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("CmdletName"), job.CmdletName)

        Dim jobStep As MSHJobStep
        ' CurrentStep goes through the same step converter as RootStep and each Steps element;
        ' when it is not a PSObject, job.CurrentStep keeps its default.
        If jobPSMemberInfoCollection("CurrentStep") IsNot Nothing AndAlso
            TypeOf (jobPSMemberInfoCollection("CurrentStep").Value) Is PSObject Then

            jobStep = SetJobStepProperties(DirectCast(jobPSMemberInfoCollection("CurrentStep").Value, PSObject))
            job.CurrentStep = jobStep
        End If

        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Description"), job.Description)
        SetNullableDateTimeFromPSPropertyInfo(jobPSMemberInfoCollection("EndTime"), job.EndTime)

        Dim errInfo As MSHErrorInfo
        If jobPSMemberInfoCollection("ErrorInfo") IsNot Nothing AndAlso
            TypeOf (jobPSMemberInfoCollection("ErrorInfo").Value) Is PSObject Then

            ' ErrorInfo uses the same converter as each AdditionalMessages element, so a single
            ' error and the message list share one shape.
            errInfo = SetErrorInfoProperties(DirectCast(jobPSMemberInfoCollection("ErrorInfo").Value, PSObject))
            job.ErrorInfo = errInfo
        End If

        ' The GUID helper fills String targets (compare the local id in SetHostGroupProperties),
        ' so every ID on the job is kept as text.
        SetGuidStringFromPSPropertyInfo(jobPSMemberInfoCollection("ID"), job.ID)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("IsCompleted"), job.IsCompleted)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("IsFullyCached"), job.IsFullyCached)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("IsRestartable"), job.IsRestartable)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("IsStoppable"), job.IsStoppable)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("IsViewOnly"), job.IsViewOnly)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("IsVisible"), job.IsVisible)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("MarkedForDeletion"), job.MarkedForDeletion)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Name"), job.Name)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Owner"), job.Owner)
        SetGuidStringFromPSPropertyInfo(jobPSMemberInfoCollection("OwnerIdentifier"), job.OwnerIdentifier)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Progress"), job.Progress)
        ' ProgressValue is read separately from the Progress text, into a nullable Integer, so the
        ' number can be used without parsing the message.
        SetNullableIntegerFromPSPropertyInfo(jobPSMemberInfoCollection("ProgressValue"), job.ProgressValue)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("ResultName"), job.ResultName)
        SetGuidStringFromPSPropertyInfo(jobPSMemberInfoCollection("ResultObjectID"), job.ResultObjectID)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("ResultObjectType"), job.ResultObjectType)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("ResultObjectTypeName"), job.ResultObjectTypeName)


        Dim jobStepResult As MSHJobStep
        If jobPSMemberInfoCollection("RootStep") IsNot Nothing AndAlso
            TypeOf (jobPSMemberInfoCollection("RootStep").Value) Is PSObject Then

            ' jobStepResult is reused later as the loop variable for Steps; RootStep has already
            ' been stored by then, so the reuse does not disturb it.
            jobStepResult = SetJobStepProperties(DirectCast(jobPSMemberInfoCollection("RootStep").Value, PSObject))
            job.RootStep = jobStepResult
        End If

        Dim serverConnectionPSObject As PSObject
        If jobPSMemberInfoCollection("ServerConnection") IsNot Nothing AndAlso
            TypeOf (jobPSMemberInfoCollection("ServerConnection").Value) Is PSObject Then

            serverConnectionPSObject = DirectCast(jobPSMemberInfoCollection("ServerConnection").Value, PSObject)
            ' The connection is converted by the same function used for ServerConnection on host
            ' ratings.
            job.ServerConnection = SetVMMServerProperties(serverConnectionPSObject)
        End If

        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("SessionOwner"), job.SessionOwner)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Source"), job.Source)
        SetNullableDateTimeFromPSPropertyInfo(jobPSMemberInfoCollection("StartTime"), job.StartTime)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Status"), job.Status)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("StatusString"), job.StatusString)

        ' Steps follows the AdditionalMessages pattern: only an ArrayList base object is walked,
        ' in its own order. Non-PSObject items and Nothing results are skipped, and job.Steps
        ' stays Nothing when no step converts.
        If jobPSMemberInfoCollection("Steps") IsNot Nothing AndAlso
            TypeOf (jobPSMemberInfoCollection("Steps").Value) Is PSObject Then

            propertyPSObject = DirectCast(jobPSMemberInfoCollection("Steps").Value, PSObject)
            If TypeOf (propertyPSObject.BaseObject) Is ArrayList Then
                Dim arraylist = DirectCast(propertyPSObject.BaseObject, ArrayList)

                For Each item In arraylist
                    If TypeOf (item) Is PSObject Then
                        jobStepResult = SetJobStepProperties(DirectCast(item, PSObject))
                        If jobStepResult IsNot Nothing Then
                            If job.Steps Is Nothing Then job.Steps = New List(Of MSHJobStep)
                            job.Steps.Add(jobStepResult)
                        End If
                    End If
                Next
            End If
        End If

        ' StepsLoaded is read into a nullable Boolean, even though the listing above shows it as
        ' an empty value.
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("StepsLoaded"), job.StepsLoaded)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("Target"), job.Target)
        SetGuidStringFromPSPropertyInfo(jobPSMemberInfoCollection("TargetObjectID"), job.TargetObjectID)
        SetStringFromPSPropertyInfo(jobPSMemberInfoCollection("TargetObjectType"), job.TargetObjectType)
        SetNullableBooleanFromPSPropertyInfo(jobPSMemberInfoCollection("WasNotifiedOfCancel"), job.WasNotifiedOfCancel)

        Return job

    End Function

    ''' <summary>
    ''' Converts a host-group PSObject into an MSHVMHostGroup and links it into hostGroupItems,
    ''' keyed by group path. It returns Nothing when the object is not a host group or lacks an ID,
    ''' name or path. Otherwise it returns the instance already stored under that path, if there is
    ''' one, so repeated calls and forward references converge on one object per path.
    ''' </summary>
    Private Shared Function SetHostGroupProperties(hostGroupPSPbject As PSObject, hostGroupItems As SortedList(Of String, MSHVMHostGroup)) As MSHVMHostGroup
        Dim hostGroupPSMemberInfoCollection = hostGroupPSPbject.Properties

        Dim hostGroup As MSHVMHostGroup

        ' SCVMM Vorgang (MSH-Cmdlet): Get-SCVMHostGroup
        '
        ' Get-SCVMHostGroup alle Hostgruppen
        ' oder
        ' Get-SCVMHostGroup -ID <string>
        '  z.B. ID=bf633552-d48c-4383-8f32-3f64a08f7feb
        '
        ' Result:
        ' ObjectType: z.B. 'VMHostGroup'
        ' AddedOn: z.B. 02.01.0001 00:00:00
        ' AllChildGroups: 'Einfacher Typ: String[], 
        '                  BaseObject: Object[] (z.B. { 'All Hosts\dev-Gruppe', ... })
        '                  VMM-Display: System.Object[] '
        ' AllChildHosts: Einfacher Typ: String[],
        '                  BaseObject: Object[] (Hostnamen)
        '                  VMM-Display: System.Object[]
        ' AllowUnencryptedTransfers: True
        ' CreationDate: 22.12.2017 23:03:52
        ' Creator: Domäne\Benutzer
        ' CustomProperty: 
        ' Description: '' 
        ' FaultDomain:
        ' ID: e.g. bf633552-d48c-4383-8f32-3f64a08f7feb
        ' InheritNetworkSettings: True,
        ' IsFullyCached: True
        ' IsRoot: True,
        ' IsViewOnly: False,
        ' MarkedForDeletion: False,
        ' ModificationDate: 22.12.2017 23:03:52,
        ' ModifiedBy: Domäne\Benutzer
        ' Name: z.B. 'All Hosts',
        ' Owner: Domäne\Benutzer
        ' Path: 'All Hosts\dev-Gruppe',
        ' ServerConnection: 'RemoteConnection, Name...', 
        ' Tag: z.B. '7e1f2f29-9ab7-44d9-accb-bf2d33e1c149'
        ' TotalHostCount: 33

        ' Following: get-SCVMHostGroup (oder get-SCVMHostGroup -id <string>)
        ' - ParentHostGroup: MSH-PSObject 'HostGroup, Name=All Hosts (deleted)
        ' - ChildGroups: MSH-PSObject 'HostGroup, Name=Datacenter (deleted)
        ' - Hosts: MSH-PSObject 'List, ...'

        Dim objectType As String = Nothing
        ' These values are read first because they decide whether the object is accepted and which
        ' instance receives the remaining properties.
        Dim name As String = Nothing
        Dim path As String = Nothing
        Dim id As String = Nothing

        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("ObjectType"), objectType)
        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("Name"), name)
        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("Path"), path)
        SetGuidStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("ID"), id)

        ' The type test ignores case, so 'vmhostgroup' also passes. A missing ObjectType leaves
        ' objectType Nothing, which never equals the literal, so the call returns Nothing before
        ' touching hostGroupItems.
        If Not String.Equals(objectType, "VMHostGroup", StringComparison.InvariantCultureIgnoreCase) Then
            hostGroup = Nothing
            Return hostGroup

        ElseIf String.IsNullOrEmpty(id) OrElse String.IsNullOrEmpty(name) OrElse String.IsNullOrEmpty(path) Then
            ' All of ID, name and path must be non-empty, because path is the lookup key and the
            ' other two are copied onto the instance.
            hostGroup = Nothing
            Return hostGroup
        End If

        Dim hostGroupItem As MSHVMHostGroup = Nothing
        ' Reusing the entry stored under path keeps earlier references valid. A placeholder, made
        ' when another group named this path as child or parent, is completed here by setting its
        ' Name and ID instead of being replaced by a second object.
        If hostGroupItems IsNot Nothing AndAlso hostGroupItems.ContainsKey(path) Then
            hostGroupItem = hostGroupItems(path)
            hostGroupItem.Name = name
            hostGroupItem.ID = id
        Else
            hostGroupItem = New MSHVMHostGroup(path, name, id)
        End If


        Dim allChildGroups() As String = Nothing
        Dim allChildHosts() As String = Nothing
        Dim childGroups() As String = Nothing
        Dim hosts() As String = Nothing
        Dim parentHostGroup As String = Nothing

        ' Entries of AllChildGroups are used directly as keys, so a placeholder meets its real
        ' group only when the child string equals that group's Path value. Example: parsing 'All
        ' Hosts' with AllChildGroups {'All Hosts\dev-Gruppe'} stores a placeholder under that
        ' string. When the group with Path 'All Hosts\dev-Gruppe' is parsed later,
        ' ContainsKey(path) finds it and fills in Name and ID, and the parent's list already
        ' points at the finished object.
        SetStringArrayFromPSPropertyInfo(hostGroupPSMemberInfoCollection("AllChildGroups"), allChildGroups)
        If allChildGroups IsNot Nothing Then
            For Each item In allChildGroups

                Dim groupItem As MSHVMHostGroup = Nothing
                If hostGroupItems.ContainsKey(item) Then
                    ' If found, then add existing item to parent group
                    groupItem = hostGroupItems(item)
                Else
                    ' If not found, then create new one and store it in items list
                    groupItem = New MSHVMHostGroup(item)
                    ' Registering the placeholder is what lets a later call for that path, or
                    ' another group listing it, reuse this same instance.
                    hostGroupItems(item) = groupItem
                End If
                ' The group's lists are appended to and never cleared here, so each call adds
                ' every item it reads.
                hostGroupItem.AllChildGroups.Add(groupItem)
            Next
        End If

        ' Hosts are kept as plain strings from the property; no host objects are looked up or
        ' created.
        SetStringArrayFromPSPropertyInfo(hostGroupPSMemberInfoCollection("AllChildHosts"), allChildHosts)
        If allChildHosts IsNot Nothing Then
            For Each item In allChildHosts
                hostGroupItem.AllChildHosts.Add(item)
            Next
        End If

        ' ChildGroups gets the same placeholder handling as AllChildGroups, so a group reached
        ' through both lists is one shared instance in both.
        SetStringArrayFromPSPropertyInfo(hostGroupPSMemberInfoCollection("ChildGroups"), childGroups)
        If childGroups IsNot Nothing Then
            For Each item In childGroups

                Dim groupItem As MSHVMHostGroup = Nothing
                If hostGroupItems.ContainsKey(item) Then
                    ' If found, then add existing item to parent group
                    groupItem = hostGroupItems(item)
                Else
                    ' If not found, then create new one and store it in items list
                    groupItem = New MSHVMHostGroup(item)
                    hostGroupItems(item) = groupItem
                End If
                hostGroupItem.ChildGroups.Add(groupItem)
            Next
        End If

        SetStringArrayFromPSPropertyInfo(hostGroupPSMemberInfoCollection("Hosts"), hosts)
        If hosts IsNot Nothing Then
            For Each item In hosts
                hostGroupItem.Hosts.Add(item)
            Next
        End If

        ' The parent is read through the string helper, and that string is the lookup key. When
        ' the result is empty or missing, ParentHostGroup is left unset.
        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("ParentHostGroup"), parentHostGroup)
        If Not String.IsNullOrEmpty(parentHostGroup) Then

            Dim groupItem As MSHVMHostGroup = Nothing
            If hostGroupItems.ContainsKey(parentHostGroup) Then
                ' If found, then add existing item to parent group
                groupItem = hostGroupItems(parentHostGroup)
            Else
                ' If not found, then create new one and store it in items list
                groupItem = New MSHVMHostGroup(parentHostGroup)
                hostGroupItems(parentHostGroup) = groupItem
            End If
            hostGroupItem.ParentHostGroup = groupItem
        End If


        ' The scalar properties are copied last, onto the instance chosen above, so a reused
        ' placeholder also receives them.
        SetNullableBooleanFromPSPropertyInfo(hostGroupPSMemberInfoCollection("AllowUnencryptedTransfers"), hostGroupItem.AllowUnencryptedTransfers)
        SetNullableDateTimeFromPSPropertyInfo(hostGroupPSMemberInfoCollection("CreationDate"), hostGroupItem.CreationDate)
        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("Creator"), hostGroupItem.Creator)
        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("Description"), hostGroupItem.Description)
        SetNullableBooleanFromPSPropertyInfo(hostGroupPSMemberInfoCollection("InheritNetworkSettings"), hostGroupItem.InheritNetworkSettings)
        SetNullableBooleanFromPSPropertyInfo(hostGroupPSMemberInfoCollection("IsFullyCached"), hostGroupItem.IsFullyCached)
        SetNullableBooleanFromPSPropertyInfo(hostGroupPSMemberInfoCollection("IsRoot"), hostGroupItem.IsRoot)
        SetNullableBooleanFromPSPropertyInfo(hostGroupPSMemberInfoCollection("MarkedForDeletion"), hostGroupItem.MarkedForDeletion)
        SetNullableDateTimeFromPSPropertyInfo(hostGroupPSMemberInfoCollection("ModificationDate"), hostGroupItem.ModificationDate)
        SetStringFromPSPropertyInfo(hostGroupPSMemberInfoCollection("ModifiedBy"), hostGroupItem.ModifiedBy)

        hostGroup = hostGroupItem
        Return hostGroup

    End Function

    ''' <summary>
    ''' Converts one host-rating PSObject into an MSHVMHostRating. It returns Nothing unless
    ''' ObjectType equals 'VMHostRating' ignoring case, VMHost yields a non-empty string and Rating
    ''' yields a value. Those two values feed the constructor, and every other property is optional.
    ''' </summary>
    Private Shared Function SetHostRatingProperties(hostRatingPSPbject As PSObject) As MSHVMHostRating
        Dim hostRatingPSMemberInfoCollection = hostRatingPSPbject.Properties

        Dim hostRating As MSHVMHostRating

        ' SCVMM Vorgang (MSH-Cmdlet): Get-SCVMHostRating
        '
        ' Get-SCVMHostRating -VMHost <VMHost> -VM <VirtualMachine>
        ' oder
        ' Get-SCVMHostRating -VMHost <VMHost>

        ' Result:
        '
        ' ObjectType: z.B. 'VMHostRating'
        ' CapabilityProfile: MSH-PSObject 'CapabilityProfile'
        ' Cloud: MSH-PSObject 'Cloud'
        ' DeploymentErrorList: MSH-PSObject List of ZeroRatingDescription
        ' DeploymentPreference: Guid.Empty.ToString 
        ' Description: ''
        ' EstimatedHostDiskSpaceRemaining: long?... sonst NULL
        ' EstimatedHostMemoryRemaining: long?... sonst NULL
        ' EstimatedHostPerf: MSH-PSObject 'HostPerf', ...
        ' HasQueriedFabricInformation: Wahr oder Falsch
        ' ID: z.B. 'bf633552-d48c-4383-8f32-3f64a08f7feb'
        ' InfoReasonList: MSH-PSObject List of ZeroRatingDescription
        ' IsFullyCached: Wahr oder Falsch
        ' IsNicOptimizationAvailable: Wahr oder Falsch
        ' IsViewOnly: Wahr oder Falsch
        ' Name: Hostname
        ' PreferredStorage: MSH-PSObject 'IHostStorage, ...'
        ' PreferredVolume: Einfacher Typ String: z.B. 'CSV:vd-lun1'
        ' SANErrorDescriptionList: MSH-PSObject SANErrorDescription, ...
        ' ServerConnection: MSH-PSObject 'RemoteConnection, Name...'
        ' TransferType: '' 
        ' VMHost: MSH-PSObject VMHost,...
        ' WarningReasonList: MSH-PSObject List of ZeroRatingDescription
        ' ZeroRatingReasonList: MSH-PSObject List of ZeroRatingDescription
        ' IsAvailable: Wahr oder Falsch
        ' RatingBreakdown: MSH-PSObject 'RatingComponent[]' mit 3 object in der ListBase

        Dim propertyPSObject As PSObject

        Dim objectType As String = Nothing
        Dim vmHost As String = Nothing                    ' z.B. HostDetails::Name
        Dim rating As Single? = Nothing

        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("ObjectType"), objectType)
        ' VMHost is read through the string helper here only to validate it and pass it to the
        ' constructor. hostRating.VMHost is assigned further down from the structured details.
        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("VMHost"), vmHost)
        ' Rating goes into a nullable Single, so a rating of 0 is accepted and only an absent or
        ' unreadable rating rejects the object.
        SetNullableSingleFromPSPropertyInfo(hostRatingPSMemberInfoCollection("Rating"), rating)

        If Not String.Equals(objectType, "VMHostRating", StringComparison.InvariantCultureIgnoreCase) Then
            hostRating = Nothing
            Return hostRating

        ElseIf String.IsNullOrEmpty(vmHost) OrElse Not rating.HasValue Then
            hostRating = Nothing
            Return hostRating
        End If

        hostRating = New MSHVMHostRating(rating.Value, vmHost)

        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("CapabilityProfile"), hostRating.CapabilityProfile)
        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("Cloud"), hostRating.Cloud)
        ' The four reason lists and the SAN list are filled by appending to lists the new
        ' hostRating already holds, so those lists must exist once the constructor has run.
        FillZeroRatingDescriptionList(hostRatingPSMemberInfoCollection("DeploymentErrorList"), hostRating.DeploymentErrorList)
        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("DeploymentPreference"), hostRating.DeploymentPreference)
        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("Description"), hostRating.Description)
        SetNullableLongFromPSPropertyInfo(hostRatingPSMemberInfoCollection("EstimatedHostDiskSpaceRemaining"), hostRating.EstimatedHostDiskSpaceRemaining)
        SetNullableLongFromPSPropertyInfo(hostRatingPSMemberInfoCollection("EstimatedHostMemoryRemaining"), hostRating.EstimatedHostMemoryRemaining)

        If hostRatingPSMemberInfoCollection("EstimatedHostPerf") IsNot Nothing AndAlso
            TypeOf (hostRatingPSMemberInfoCollection("EstimatedHostPerf").Value) Is PSObject Then

            ' EstimatedHostPerf is converted only when it arrives as a PSObject; otherwise the
            ' member keeps its default.
            propertyPSObject = DirectCast(hostRatingPSMemberInfoCollection("EstimatedHostPerf").Value, PSObject)
            hostRating.EstimatedHostPerf = SetHostPerfProperties(propertyPSObject)
        End If

        SetNullableBooleanFromPSPropertyInfo(hostRatingPSMemberInfoCollection("HasQueriedFabricInformation"), hostRating.HasQueriedFabricInformation)
        SetGuidStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("ID"), hostRating.ID)
        FillZeroRatingDescriptionList(hostRatingPSMemberInfoCollection("InfoReasonList"), hostRating.InfoReasonList)
        SetNullableBooleanFromPSPropertyInfo(hostRatingPSMemberInfoCollection("IsFullyCached"), hostRating.IsFullyCached)
        SetNullableBooleanFromPSPropertyInfo(hostRatingPSMemberInfoCollection("IsNicOptimizationAvailable"), hostRating.IsNicOptimizationAvailable)
        SetNullableBooleanFromPSPropertyInfo(hostRatingPSMemberInfoCollection("IsViewOnly"), hostRating.IsViewOnly)
        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("Name"), hostRating.Name)

        ' OBJECT!
        If hostRatingPSMemberInfoCollection("PreferredStorage") IsNot Nothing AndAlso
            TypeOf (hostRatingPSMemberInfoCollection("PreferredStorage").Value) Is PSObject Then

            Dim hostStorageProperty As PSObject
            hostStorageProperty = DirectCast(hostRatingPSMemberInfoCollection("PreferredStorage").Value, PSObject)
            ' PreferredVolume receives the converted PreferredStorage as well, so both members
            ' carry the same storage data. Both remain unset when PreferredStorage is not a
            ' PSObject.
            hostRating.PreferredStorage = SetIHostStorage(hostStorageProperty)
            hostRating.PreferredVolume = hostRating.PreferredStorage
        End If


        FillSanErrorDescriptionList(hostRatingPSMemberInfoCollection("SANErrorDescriptionList"), hostRating.SANErrorDescriptionList)

        If hostRatingPSMemberInfoCollection("ServerConnection") IsNot Nothing AndAlso
            TypeOf (hostRatingPSMemberInfoCollection("ServerConnection").Value) Is PSObject Then

            propertyPSObject = DirectCast(hostRatingPSMemberInfoCollection("ServerConnection").Value, PSObject)
            hostRating.ServerConnection = SetVMMServerProperties(propertyPSObject)
        End If

        SetStringFromPSPropertyInfo(hostRatingPSMemberInfoCollection("TransferType"), hostRating.TransferType)

        If hostRatingPSMemberInfoCollection("VMHost") IsNot Nothing AndAlso
            TypeOf (hostRatingPSMemberInfoCollection("VMHost").Value) Is PSObject Then

            propertyPSObject = DirectCast(hostRatingPSMemberInfoCollection("VMHost").Value, PSObject)
            ' hostRating.VMHost is assigned here from the converted host details, and only when
            ' the property value is a PSObject.
            hostRating.VMHost = SetHostRatingHostDetails(propertyPSObject)
        End If

        FillZeroRatingDescriptionList(hostRatingPSMemberInfoCollection("WarningReasonList"), hostRating.WarningReasonList)
        FillZeroRatingDescriptionList(hostRatingPSMemberInfoCollection("ZeroRatingReasonList"), hostRating.ZeroRatingReasonList)

        Return hostRating
    End Function

    ''' <summary>
    ''' Appends one MSHSANErrorDescription per non-Nothing element of the property's ArrayList base
    ''' object, keeping the list order. A missing property, a non-PSObject value or a non-ArrayList
    ''' base object leaves descriptionList unchanged.
    ''' </summary>
    Private Shared Sub FillSanErrorDescriptionList(descriptionsPropertyInfo As PSPropertyInfo, descriptionList As List(Of MSHSANErrorDescription))
        ' All Descriptions from property object add to SAN error list
        If descriptionsPropertyInfo IsNot Nothing AndAlso
            TypeOf (descriptionsPropertyInfo.Value) Is PSObject Then

            Dim propertyBaseObject = DirectCast(descriptionsPropertyInfo.Value, PSObject).BaseObject
            If TypeOf (propertyBaseObject) Is ArrayList Then
                Dim descriptionArrayList = CType(propertyBaseObject, ArrayList)

                ' Check descriptions and add to list
                If descriptionArrayList.Count > 0 Then
                    For i As Integer = 0 To descriptionArrayList.Count - 1
                        Dim zeroRatingItem = descriptionArrayList.Item(i)
                        ' Nothing elements are skipped, so the converter's ToString fallback never
                        ' runs on Nothing.
                        If zeroRatingItem Is Nothing Then Continue For

                        Dim sanErrorDescription = SetSanErrorDescription(zeroRatingItem)
                        descriptionList.Add(sanErrorDescription)

                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts any element type. A PSObject supplies Description and ErrorInfo through the string
    ''' helper, while anything else is stored as its ToString text in Description with ErrorInfo
    ''' left unset. Example: a plain string element 'Volume offline' becomes Description 'Volume
    ''' offline'. The argument must not be Nothing; the fill loop ensures this.
    ''' </summary>
    Private Shared Function SetSanErrorDescription(sanErrorObject As Object) As MSHSANErrorDescription
        Dim sanErrorDescription = New MSHSANErrorDescription

        If TypeOf (sanErrorObject) Is PSObject Then
            Dim sanErrorPsObject As PSObject = DirectCast(sanErrorObject, PSObject)
            Dim objectInfo = sanErrorPsObject.Properties
            SetStringFromPSPropertyInfo(objectInfo("Description"), sanErrorDescription.Description)
            SetStringFromPSPropertyInfo(objectInfo("ErrorInfo"), sanErrorDescription.ErrorInfo)
        Else
            sanErrorDescription.Description = sanErrorObject.ToString
        End If

        Return sanErrorDescription
    End Function

    ''' <summary>
    ''' Mirrors FillSanErrorDescriptionList for MSHZeroRatingDescription: same property shape
    ''' checks, same skipping of Nothing elements, and the same appending in list order.
    ''' </summary>
    Private Shared Sub FillZeroRatingDescriptionList(descriptionsPropertyInfo As PSPropertyInfo, descriptionList As List(Of MSHZeroRatingDescription))
        ' All Descriptions from property object add to zero rating list
        If descriptionsPropertyInfo IsNot Nothing AndAlso
            TypeOf (descriptionsPropertyInfo.Value) Is PSObject Then

            Dim propertyBaseObject = DirectCast(descriptionsPropertyInfo.Value, PSObject).BaseObject
            If TypeOf (propertyBaseObject) Is ArrayList Then
                Dim descriptionArrayList = CType(propertyBaseObject, ArrayList)

                ' Check descriptions and add to list
                If descriptionArrayList.Count > 0 Then
                    For i As Integer = 0 To descriptionArrayList.Count - 1
                        Dim zeroRatingItem = descriptionArrayList.Item(i)
                        If zeroRatingItem Is Nothing Then Continue For

                        Dim zeroRating = SetZeroRatingDescription(zeroRatingItem)
                        descriptionList.Add(zeroRating)

                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same two cases as SetSanErrorDescription: a PSObject gives Description and ErrorInfo, and
    ''' any other element becomes its ToString text in Description. The argument must not be
    ''' Nothing.
    ''' </summary>
    Private Shared Function SetZeroRatingDescription(zeroRatingObject As Object) As MSHZeroRatingDescription
        Dim zeroRatingDescription = New MSHZeroRatingDescription

        If TypeOf (zeroRatingObject) Is PSObject Then
            Dim zeroRatingPsObject As PSObject = DirectCast(zeroRatingObject, PSObject)
            Dim objectInfo = zeroRatingPsObject.Properties
            SetStringFromPSPropertyInfo(objectInfo("Description"), zeroRatingDescription.Description)
            SetStringFromPSPropertyInfo(objectInfo("ErrorInfo"), zeroRatingDescription.ErrorInfo)

            ' 'Description': 'The VM has disconnected hard drives.',
            ' 'ErrorInfo': Nothing
        Else
            zeroRatingDescription.Description = zeroRatingObject.ToString
        End If

        Return zeroRatingDescription
    End Function

    ''' <summary>
    ''' Copies a performance record into a new MSHHostPerf, which is returned even when no property
    ''' is present. The readings go into nullable Long members, while ID is kept as a GUID string.
    ''' </summary>
    Private Shared Function SetHostPerfProperties(hostPerfPSObject As PSObject) As MSHHostPerf
        Dim hostPerfPSMemberInfoCollection = hostPerfPSObject.Properties

        Dim hostPerf As New MSHHostPerf

        ' Result:
        ' CPU: 
        ' DiskUsage: 
        ' ID: 
        ' InstanceNumber:
        ' IsViewOnly:  Wahr oder Falsch
        ' LastUpdatedTimestamp: 
        ' Memory: 
        ' NetworkUsage: 

        SetNullableLongFromPSPropertyInfo(hostPerfPSMemberInfoCollection("CPU"), hostPerf.CPU)
        SetNullableLongFromPSPropertyInfo(hostPerfPSMemberInfoCollection("DiskUsage"), hostPerf.DiskUsage)
        SetGuidStringFromPSPropertyInfo(hostPerfPSMemberInfoCollection("ID"), hostPerf.ID)
        SetNullableLongFromPSPropertyInfo(hostPerfPSMemberInfoCollection("InstanceNumber"), hostPerf.InstanceNumber)
        SetNullableBooleanFromPSPropertyInfo(hostPerfPSMemberInfoCollection("IsViewOnly"), hostPerf.IsViewOnly)
        SetNullableDateTimeFromPSPropertyInfo(hostPerfPSMemberInfoCollection("LastUpdatedTimestamp"), hostPerf.LastUpdatedTimestamp)
        SetNullableLongFromPSPropertyInfo(hostPerfPSMemberInfoCollection("Memory"), hostPerf.Memory)
        SetNullableLongFromPSPropertyInfo(hostPerfPSMemberInfoCollection("NetworkUsage"), hostPerf.NetworkUsage)

        Return hostPerf

    End Function

    ''' <summary>
    ''' Copies a storage record into a new MSHIHostStorage, which is returned even when no property
    ''' is present. Capacity and FreeSpace use the unsigned Long helper, MountPoints the string
    ''' array helper, and both IDs the GUID string helper.
    ''' </summary>
    Private Shared Function SetIHostStorage(iHostStoragePSObject As PSObject) As MSHIHostStorage
        Dim iHostStoragePSMemberInfoCollection = iHostStoragePSObject.Properties

        Dim hostStorage As New MSHIHostStorage

        ' Result for 'HostRating.PreferredStorage' (and HostRating.PreferredVolume):
        ' Capacity: 
        ' FreeSpace: 
        ' ID: 
        ' IsAvailableForPlacement: Wahr oder Falsch
        ' MountPoints: 
        ' Name: 
        ' StorageVolumeID: 

        SetNullableULongFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("Capacity"), hostStorage.Capacity)
        SetNullableULongFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("FreeSpace"), hostStorage.FreeSpace)
        SetGuidStringFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("ID"), hostStorage.ID)
        SetNullableBooleanFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("IsAvailableForPlacement"), hostStorage.IsAvailableForPlacement)
        SetStringArrayFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("MountPoints"), hostStorage.MountPoints)
        SetStringFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("Name"), hostStorage.Name)
        SetGuidStringFromPSPropertyInfo(iHostStoragePSMemberInfoCollection("StorageVolumeID"), hostStorage.StorageVolumeID)

        Return hostStorage

    End Function


End Class
