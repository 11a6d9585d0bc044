' Builds PowerShell command text for the virtual machine manager cmdlets, runs it through
' m_PowerShellHelper, and turns the returned PSObjects into the connector's item types: operating
' systems, Run As accounts, host groups, host ratings, datastores, datastore folders and networks.
' Each loader first reconnects through the base class when the helper is missing or reports
' PowerShell unavailable. It then executes a resource script or a string assembled here, and maps
' each result object with a Set...Properties helper, dropping objects the helper rejects. Every
' variable value placed between double quotes goes through EscapePSString. The GeneratePSParams
' functions return only a parameter tail, so the caller must define the variables it references
' and run the lookups it emits first.
Imports System.Collections.ObjectModel
Imports System.Management
Imports System.Management.Automation
Imports System.Text
Imports System.Text.RegularExpressions
Imports prileno.vVE.ManagerCSharp
Imports prileno.vVE.VIMInfNative
Imports prileno.vVELogic
Imports prileno.vVELogic.Networking
Imports prileno.vVELogic.Progress

''' <summary>
''' MSHEnvironment (VEConnector): Implements loading and modification of items using the Hyper-V System Center Virtual Machine Manager API
''' </summary>
''' <remarks></remarks>
Partial Public Class MSHEnvironment
    Inherits VEConnector


#Region "Windows PowerShell Environment"


#End Region 'Windows PowerShell Environment

#Region "PowerShell Command Generation"

    ''' <summary>
    ''' Escapes a value for use inside a double-quoted PowerShell string.
    ''' </summary>
    Private Shared Function EscapePSString(value As String) As String
        ' Nothing and the empty string come back unchanged, so callers may pass either without
        ' checking first.
        If String.IsNullOrEmpty(value) Then
            Return value
        End If
        ' Prefixes each backtick, dollar sign, straight double quote and the typographic double
        ' quotes U+201C, U+201D and U+201E with a backtick ($0 is the whole match), because
        ' PowerShell expands or ends a double-quoted string on these; for example a"b$c becomes
        ' a`"b`$c.
        Return Regex.Replace(value, "[`$""\u201C\u201D\u201E]", "`$0")
    End Function

#Region "New-SCVirtualNetworkAdapter"

    ''' <summary>
    ''' Generates the paramters for a Set-SCVirtualNetworkAdapter command.
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <remarks>Returns Nothing, if no command could be generated.</remarks>
    Private Shared Function GeneratePSParams_SetSCVirtualNetworkAdapter(networkAdapterVariable As String, networkAdapter As VENetworkAdapter, jobGroup As String, runAsynchronously As Boolean?, vmmServer As String, ByRef getVMNetworkCmd As String, ByRef getVMSubnetCmd As String) As String
        ' Stays Nothing when either the adapter variable or the adapter is missing, and in that
        ' case the ByRef lookup commands are not touched either, so they keep whatever the caller
        ' passed in.
        Dim cmd As String = Nothing

        If Not String.IsNullOrEmpty(networkAdapterVariable) AndAlso networkAdapter IsNot Nothing Then

            ' From here on the result holds at least the -VirtualNetworkAdapter part; each
            ' parameter is appended with a leading space so the tail can follow the cmdlet name
            ' directly.
            cmd = String.Empty
            If Not String.IsNullOrEmpty(vmmServer) Then
                cmd &= String.Format(" -{0} ""{1}""", "VMMServer", EscapePSString(vmmServer))
            End If

            If Not String.IsNullOrEmpty(jobGroup) Then
                ' JobGroup is inserted without quotes or escaping, so the caller must pass text
                ' that is already valid PowerShell at this position.
                cmd &= String.Format(" -{0} {1}", "JobGroup", jobGroup)
            End If

            ' The adapter is referenced by variable name, so the caller must have assigned that
            ' variable earlier in the same script.
            cmd &= String.Format(" -{0} {1}", "VirtualNetworkAdapter", networkAdapterVariable)

            If networkAdapter.UseManualMacAddress Then
                ' DirectCast requires the runtime object to be a NetworkAdapter; any other
                ' VENetworkAdapter type raises InvalidCastException here.
                If String.IsNullOrEmpty(DirectCast(networkAdapter, NetworkAdapter).MACAddress) Then
                    ' A manual MAC with no stored value sends this literal address, still paired
                    ' with -MACAddressType Static below.
                    cmd &= String.Format(" -{0} ""00:00:00:00:00:00""", "MACAddress")
                Else
                    cmd &= String.Format(" -{0} ""{1}""", "MACAddress", EscapePSString(DirectCast(networkAdapter, NetworkAdapter).MACAddress))
                End If
                cmd &= String.Format(" -{0} Static", "MACAddressType")
            Else
                cmd &= String.Format(" -{0} Dynamic", "MACAddressType")
            End If

            ' VLanID is written only when VLAN is enabled; a disabled adapter sends just
            ' -VLanEnabled $False.
            If networkAdapter.VLanEnabled Then
                cmd &= String.Format(" -{0} $True", "VLanEnabled")
                cmd &= String.Format(" -{0} {1}", "VLanID", networkAdapter.VLanID)
            Else
                cmd &= String.Format(" -{0} $False", "VLanEnabled")
            End If

            ' The three nullable settings below are emitted only when set: Nothing leaves the
            ' parameter out, while True or False is sent explicitly as $True or $False.
            If networkAdapter.VMNetworkOptimizationEnabled.HasValue Then
                If networkAdapter.VMNetworkOptimizationEnabled.Value Then
                    cmd &= String.Format(" -{0} $True", "EnableVMNetworkOptimization")
                Else
                    cmd &= String.Format(" -{0} $False", "EnableVMNetworkOptimization")
                End If
            End If

            If networkAdapter.MACAddressSpoofingEnabled.HasValue Then
                If networkAdapter.MACAddressSpoofingEnabled.Value Then
                    cmd &= String.Format(" -{0} $True", "EnableMACAddressSpoofing")
                Else
                    cmd &= String.Format(" -{0} $False", "EnableMACAddressSpoofing")
                End If
            End If

            If networkAdapter.GuestIPNetworkVirtualizationUpdatesEnabled.HasValue Then
                If networkAdapter.GuestIPNetworkVirtualizationUpdatesEnabled.Value Then
                    cmd &= String.Format(" -{0} $True", "EnableGuestIPNetworkVirtualizationUpdates")
                Else
                    cmd &= String.Format(" -{0} $False", "EnableGuestIPNetworkVirtualizationUpdates")
                End If
            End If

            ' Address types are passed unquoted as stored; an empty value falls back to Dynamic,
            ' so the command always states both the IPv4 and the IPv6 type.
            If Not String.IsNullOrEmpty(networkAdapter.IPv4AddressType) Then
                cmd &= String.Format(" -{0} {1}", "IPv4AddressType", networkAdapter.IPv4AddressType)
            Else
                cmd &= String.Format(" -{0} Dynamic", "IPv4AddressType")
            End If

            If Not String.IsNullOrEmpty(networkAdapter.IPv6AddressType) Then
                cmd &= String.Format(" -{0} {1}", "IPv6AddressType", networkAdapter.IPv6AddressType)
            Else
                cmd &= String.Format(" -{0} Dynamic", "IPv6AddressType")
            End If


            ' RunAsynchronously is a switch: Nothing and False both omit it.
            If runAsynchronously.HasValue AndAlso runAsynchronously.Value Then
                cmd &= String.Format(" -{0}", "RunAsynchronously")
            End If


            If Not String.IsNullOrEmpty(networkAdapter.VirtualNetworkName) Then
                cmd &= String.Format(" -{0} ""{1}""", "VirtualNetwork", EscapePSString(networkAdapter.VirtualNetworkName))
            End If

            ' Both lookup commands are reset first, so the caller sees Nothing for any lookup this
            ' adapter does not need.
            getVMNetworkCmd = Nothing
            getVMSubnetCmd = Nothing
            If Not String.IsNullOrEmpty(networkAdapter.NetworkId) Then
                ' The network is fetched by ID into $vmNetwork and, when a name is known, also
                ' filtered by name; the caller must run this line before the Set command, because
                ' -VMNetwork refers to $vmNetwork.
                getVMNetworkCmd = String.Format("$vmNetwork = Get-SCVMNetwork -ID ""{0}""", EscapePSString(networkAdapter.NetworkId))
                If Not String.IsNullOrEmpty(networkAdapter.NetworkName) Then
                    getVMNetworkCmd &= String.Format(" | Where-Object {{$_.Name -eq ""{0}""}}", EscapePSString(networkAdapter.NetworkName))
                End If
                cmd &= String.Format(" -{0} $vmNetwork", "VMNetwork")

                If Not String.IsNullOrEmpty(networkAdapter.VMSubnetName) Then
                    ' A subnet is looked up only when a network ID is present: by name, narrowed
                    ' to subnets whose VMNetwork has that ID, e.g. name Sub1 on network X gives
                    ' $vmSubnet = Get-SCVMSubnet -Name "Sub1" | Where-Object {$_.VMNetwork.ID -eq
                    ' "X"}.
                    getVMSubnetCmd = String.Format("$vmSubnet = Get-SCVMSubnet -Name ""{0}"" | Where-Object {{$_.VMNetwork.ID -eq ""{1}""}}", EscapePSString(networkAdapter.VMSubnetName), EscapePSString(networkAdapter.NetworkId))
                    cmd &= String.Format(" -{0} $vmSubnet", "VMSubnet")
                End If
            End If
        End If

        Return cmd
    End Function

#End Region ' New VirtualNetworkAdapter

#Region "Move-SCVirtualMachine"

    ''' <summary>
    ''' Generates the paramters for a Move-SCVirtualMachine command.
    ''' </summary>
    ''' <returns>Command</returns>
    ''' <remarks>Returns Nothing, if no command could be generated.</remarks>
    Private Shared Function GeneratePSParams_MoveSCVirtualMachine(blockLiveMigrationIfHostBusy As Boolean?, discardSavedState As Boolean?, highlyAvailable As Boolean?, jobGroup As String, jobVariable As String, path As String, runAsynchronously As Boolean?, startVMOnTarget As Boolean?, useCluster As Boolean?, useDiffDiskOptimization As Boolean?, useLAN As Boolean?, vmVariable As String, vmHostVariable As String) As String
        ' Nothing unless a VM variable is given; every other argument is optional and skipped when
        ' empty or Nothing.
        Dim cmd As String = Nothing

        If Not String.IsNullOrEmpty(vmVariable) Then

            cmd = String.Empty

            If Not String.IsNullOrEmpty(jobGroup) Then
                ' JobGroup goes in unquoted, unlike JobVariable below, which is quoted and
                ' escaped.
                cmd &= String.Format(" -{0} {1}", "JobGroup", jobGroup)
            End If

            If Not String.IsNullOrEmpty(jobVariable) Then
                cmd &= String.Format(" -{0} ""{1}""", "JobVariable", EscapePSString(jobVariable))
            End If

            ' VM and VMHost are variable references that the caller's script must define
            ' beforehand.
            cmd &= String.Format(" -{0} {1}", "VM", vmVariable)

            If Not String.IsNullOrEmpty(vmHostVariable) Then
                cmd &= String.Format(" -{0} {1}", "VMHost", vmHostVariable)
            End If

            If Not String.IsNullOrEmpty(path) Then
                cmd &= String.Format(" -{0} ""{1}""", "Path", EscapePSString(path))
            End If

            ' Each switch below is added only when its nullable flag is True; Nothing and False
            ' give the same output.
            If blockLiveMigrationIfHostBusy.HasValue AndAlso blockLiveMigrationIfHostBusy.Value Then
                cmd &= String.Format(" -{0}", "BlockLiveMigrationIfHostBusy")
            End If

            If discardSavedState.HasValue AndAlso discardSavedState.Value Then
                cmd &= String.Format(" -{0}", "DiscardSavedState")
            End If


            ' HighlyAvailable is the one tri-state value here: False is sent explicitly as $False
            ' instead of being dropped.
            If highlyAvailable.HasValue Then
                If highlyAvailable.Value Then
                    cmd &= String.Format(" -{0} $True", "HighlyAvailable")
                Else
                    cmd &= String.Format(" -{0} $False", "HighlyAvailable")
                End If
            End If


            If runAsynchronously.HasValue AndAlso runAsynchronously.Value Then
                cmd &= String.Format(" -{0}", "RunAsynchronously")
            End If


            If startVMOnTarget.HasValue AndAlso startVMOnTarget.Value Then
                cmd &= String.Format(" -{0}", "StartVMOnTarget")
            End If


            If useCluster.HasValue AndAlso useCluster.Value Then
                cmd &= String.Format(" -{0}", "UseCluster")
            End If


            If useDiffDiskOptimization.HasValue AndAlso useDiffDiskOptimization.Value Then
                cmd &= String.Format(" -{0}", "UseDiffDiskOptimization")
            End If


            If useLAN.HasValue AndAlso useLAN.Value Then
                cmd &= String.Format(" -{0}", "UseLAN")
            End If
        End If

        ' Example: VM variable $vm, host variable $h, path D:\VMs and only StartVMOnTarget True
        ' return ' -VM $vm -VMHost $h -Path "D:\VMs" -StartVMOnTarget'.
        Return cmd
    End Function

#End Region ' Move-SCVirtualMachine


#End Region 'PowerShell Command Generation

#Region "Load and process PowerShell commands into items"

    ''' <summary>
    ''' Returns Nothing only when a connection cannot be established; otherwise a list, empty when
    ''' the command yields no objects, of every object SetOperatingSystemProperties accepts.
    ''' </summary>
    Public Function GetGuestOperatingSystems() As List(Of MSHOperatingSystem)
        Dim result As List(Of MSHOperatingSystem)

        ' connect environment
        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            ' Reconnects only when the helper is missing or reports PowerShell unavailable; a
            ' failed connect leaves the function with result still Nothing before any command
            ' runs.
            If Not MyBase.ConnectEnvironment() Then
                result = Nothing
                Exit Function
            End If
        End If

        ' get all operating systems
        Dim psoObjects As System.Collections.ObjectModel.Collection(Of PSObject)
        ' The query text comes from a resource string, so which objects and properties are
        ' returned is defined there.
        psoObjects = Me.m_PowerShellHelper.ExecuteCommand(My.Resources.PSSC_Get_AllOperatingSystems, False)

        ' set properties
        result = New List(Of MSHOperatingSystem)()
        If psoObjects IsNot Nothing AndAlso psoObjects.Count > 0 Then
            For Each oneObject As PSObject In psoObjects
                Dim host As MSHOperatingSystem
                ' Objects that are not operating systems, or that lack a name or ID, come back as
                ' Nothing and are skipped.
                host = SetOperatingSystemProperties(oneObject)
                If host IsNot Nothing Then
                    result.Add(host)
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same flow as GetGuestOperatingSystems: Nothing on a failed connect, otherwise a possibly
    ''' empty list of the accounts SetRunAsAccountProperties accepts.
    ''' </summary>
    Public Function GetRunAsAccounts() As List(Of MSHRunAsAccount)
        Dim result As List(Of MSHRunAsAccount)

        ' connect environment
        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                result = Nothing
                Exit Function
            End If
        End If

        ' get all Run As Accounts
        Dim psoObjects As System.Collections.ObjectModel.Collection(Of PSObject)
        psoObjects = Me.m_PowerShellHelper.ExecuteCommand(My.Resources.PSSC_Get_AllRunAsAccounts, False)

        ' set properties
        result = New List(Of MSHRunAsAccount)()
        If psoObjects IsNot Nothing AndAlso psoObjects.Count > 0 Then
            For Each oneObject As PSObject In psoObjects
                Dim host As MSHRunAsAccount = SetRunAsAccountProperties(oneObject)
                If host IsNot Nothing Then
                    result.Add(host)
                End If
            Next
        End If

        Return result
    End Function

#Region "Load VMHostGroups"

    Public Function GetVMHostGroups() As SortedList(Of String, MSHVMHostGroup)
        ' Passing Nothing adds no Select-Object, so the complete host group objects reach the
        ' mapper.
        Return GetVMHostGroups(Nothing)
    End Function

    Public Function GetVMHostGroupsDetailed() As SortedList(Of String, MSHVMHostGroup)
        ' Pipes the objects through Select-Object with the list in c_HostGroupPropertyNamesAll, so
        ' only those properties reach the mapper.
        Return GetVMHostGroups(c_HostGroupPropertyNamesAll)
    End Function

    ''' <summary>
    ''' Gets all VMHostGroup information of this environment.
    ''' </summary>
    Private Function GetVMHostGroups(propertyNames As String) As SortedList(Of String, MSHVMHostGroup)
        Dim result As SortedList(Of String, MSHVMHostGroup) = Nothing

        ' connect environment
        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                result = Nothing
                Exit Function
            End If
        End If

        ' get all host groups
        Dim psSB As New System.Text.StringBuilder()
        ' -ErrorAction Stop makes the cmdlet stop at its first error instead of continuing with
        ' the remaining groups.
        psSB.Append("Get-SCVMHostGroup -ErrorAction Stop")
        If Not String.IsNullOrEmpty(propertyNames) Then
            psSB.AppendFormat(" | Select-Object {0}", propertyNames)
        End If
        Dim psoObjects As System.Collections.ObjectModel.Collection(Of PSObject)
        psoObjects = Me.m_PowerShellHelper.ExecuteCommand(psSB.ToString(), False)

        ' set properties
        result = New SortedList(Of String, MSHVMHostGroup)()
        If psoObjects IsNot Nothing AndAlso psoObjects.Count > 0 Then
            For Each oneObject As PSObject In psoObjects
                ' The helper receives the list built so far along with the object; the result is
                ' keyed by Path, and when two objects share a path the first one stays.
                Dim hostGroup As MSHVMHostGroup = SetHostGroupProperties(oneObject, result)
                If hostGroup IsNot Nothing AndAlso Not result.ContainsKey(hostGroup.Path) Then
                    result(hostGroup.Path) = hostGroup
                End If
            Next
        End If

        Return result
    End Function

#End Region

#Region "VMHostRating"

    Public Function GetVMHostRating(VM As VirtualMachine, hostGroup As MSHVMHostGroup, placementSpecification As VmPlacementSpecification) As List(Of MSHVMHostRating)
        ' Passing Nothing adds no Select-Object, so the complete rating objects are mapped.
        Return GetVMHostRating(VM, hostGroup, placementSpecification, Nothing)
    End Function

    Public Function GetVMHostRatingDetailed(VM As VirtualMachine, hostGroup As MSHVMHostGroup, placementSpecification As VmPlacementSpecification) As List(Of MSHVMHostRating)
        Return GetVMHostRating(VM, hostGroup, placementSpecification, c_HostRatingPropertyNamesAll)
    End Function

    ''' <summary>
    ''' Gets all VMHostRating information of this environment.
    ''' </summary>
    Private Function GetVMHostRating(VM As VirtualMachine, hostGroup As MSHVMHostGroup, placementSpecification As VmPlacementSpecification, propertyNames As String) As List(Of MSHVMHostRating)
        ' Starts as an empty list, so callers always get a list: empty on a failed connect, on no
        ' output, or when no rating has a value.
        Dim result As New List(Of MSHVMHostRating)()

        ' connect environment
        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                Return result
            End If
        End If

        ' get all host ratings
        Dim vmVariableName As String = "$vmToPlace"
        ' The script has three lines: assign $vmToPlace, assign $hostGroup, then run
        ' Get-SCVMHostRating with both variables.
        Dim hostGroupVariableName As String = "$hostGroup"
        Dim psSB As New System.Text.StringBuilder()


        Dim getVMCmd As New System.Text.StringBuilder()
        ' The VM line is written only when the VM has an identifier; otherwise that line stays
        ' blank while the rating command still refers to $vmToPlace.
        If VM IsNot Nothing AndAlso Not String.IsNullOrEmpty(VM.Identifier) Then
            getVMCmd.AppendFormat("{0} = Get-SCVirtualMachine -ErrorAction {1} -ID ""{2}""", vmVariableName, "Stop", EscapePSString(VM.Identifier))
        End If

        Dim getHostGroupCmd As New System.Text.StringBuilder()
        If hostGroup IsNot Nothing Then
            ' Name plus Path is preferred, with the name lookup narrowed to the group whose Path
            ' matches; the ID is used only when name or path is missing, and with neither the line
            ' stays blank.
            If (Not String.IsNullOrEmpty(hostGroup.Name)) AndAlso (Not String.IsNullOrEmpty(hostGroup.Path)) Then
                getHostGroupCmd.AppendFormat("{0} = Get-SCVMHostGroup -ErrorAction {1} -{2} ""{3}""", hostGroupVariableName, "Stop", "Name", EscapePSString(hostGroup.Name))
                getHostGroupCmd.AppendFormat(" | Where-Object {{$_.{0} -eq ""{1}""}}", "Path", EscapePSString(hostGroup.Path))
            ElseIf Not String.IsNullOrEmpty(hostGroup.ID) Then
                getHostGroupCmd.AppendFormat("{0} = Get-SCVMHostGroup -ErrorAction {1} -{2} ""{3}""", hostGroupVariableName, "Stop", "ID", EscapePSString(hostGroup.ID))
            End If
        End If


        ' AppendLine after each lookup keeps them as separate statements ahead of the rating
        ' command.
        psSB.Append(getVMCmd.ToString())
        psSB.AppendLine()
        psSB.Append(getHostGroupCmd)
        psSB.AppendLine()

        ' Example: CPU 20 and HighlyAvailable True with no other values give 'Get-SCVMHostRating
        ' -ErrorAction Stop -VM $vmToPlace -VMHostGroup $hostGroup -CPUExpectedUtilizationPercent
        ' 20 -HighlyAvailable $True'.
        psSB.AppendFormat("Get-SCVMHostRating -ErrorAction {0} -{1} {2} -{3} {4}", "Stop", "VM", vmVariableName, "VMHostGroup", hostGroupVariableName)
        If placementSpecification IsNot Nothing Then
            If placementSpecification.CPUExpectedUtilizationPercent.HasValue Then
                psSB.AppendFormat(" -{0} {1}", "CPUExpectedUtilizationPercent", placementSpecification.CPUExpectedUtilizationPercent.Value)
            End If
            If placementSpecification.DiskIOExpectedCountPerSecond.HasValue Then
                psSB.AppendFormat(" -{0} {1}", "DiskIOExpectedCountPerSecond", placementSpecification.DiskIOExpectedCountPerSecond.Value)
            End If
            If placementSpecification.NetworkUtilizationExpectedMbps.HasValue Then
                psSB.AppendFormat(" -{0} {1}", "NetworkUtilizationExpectedMbps", placementSpecification.NetworkUtilizationExpectedMbps.Value)
            End If

            ' False and Nothing both omit HighlyAvailable.
            If placementSpecification.HighlyAvailable.HasValue Then
                If placementSpecification.HighlyAvailable.Value Then
                    psSB.AppendFormat(" -{0} $True", "HighlyAvailable")
                End If
            End If
        End If


        ' Appended to the last line, so Select-Object filters only the rating output, not the two
        ' lookups.
        If Not String.IsNullOrEmpty(propertyNames) Then
            psSB.AppendFormat(" | Select-Object {0}", propertyNames)
        End If
        Dim psoObjects As System.Collections.ObjectModel.Collection(Of PSObject)
        psoObjects = Me.m_PowerShellHelper.ExecuteCommand(psSB.ToString(), False)

        ' set properties
        If psoObjects IsNot Nothing AndAlso psoObjects.Count > 0 Then
            For Each oneObject As PSObject In psoObjects
                Dim hostRating As MSHVMHostRating = SetHostRatingProperties(oneObject)
                If hostRating IsNot Nothing Then
                    ' Ratings without a Rating value are dropped, so every returned entry has one.
                    If hostRating.Rating.HasValue Then
                        result.Add(hostRating)
                    End If
                End If
            Next
        End If

        Return result
    End Function

#End Region

#Region "Set properties"

    ''' <summary>
    ''' Returns Nothing for a Nothing object, for any ObjectType other than OperatingSystem
    ''' (compared ignoring case), and when Name or ID is empty; only after these checks is the
    ''' object built and filled.
    ''' </summary>
    Private Shared Function SetOperatingSystemProperties(operatingSystemPSObject As PSObject) As MSHOperatingSystem
        Dim result As MSHOperatingSystem = Nothing

        If operatingSystemPSObject Is Nothing Then
            Return result
        End If

        ' The indexer yields Nothing for a property the object lacks, so the helpers below receive
        ' Nothing for absent properties.
        Dim psObjectsPropertyInfos As PSMemberInfoCollection(Of PSPropertyInfo) = operatingSystemPSObject.Properties

        ' Required property: ObjectType
        Dim objectType As String = Nothing, name As String = Nothing, iD As String = Nothing
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("ObjectType"), objectType)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("Name"), name)
        ' The ID is read through the GUID helper, while type and name are read as plain strings.
        SetGuidStringFromPSPropertyInfo(psObjectsPropertyInfos("ID"), iD)

        If Not String.Equals(objectType, "OperatingSystem", StringComparison.InvariantCultureIgnoreCase) Then
            Return result
        End If

        If String.IsNullOrEmpty(name) OrElse String.IsNullOrEmpty(iD) Then
            Return result
        Else
            result = New MSHOperatingSystem(name, iD)
        End If

        ' The optional values are passed ByRef as properties of result; Visual Basic copies such
        ' an argument into a temporary and writes it back after the call, which is how each helper
        ' updates the object.
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("AllowsOrgNameInSysprep"), result.AllowsOrgNameInSysprep)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("Architecture"), result.Architecture)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("Description"), result.Description)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("Edition"), result.Edition)
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("IsApplicationDeploymentAllowed"), result.IsApplicationDeploymentAllowed)
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("IsCustomizationAllowed"), result.IsCustomizationAllowed)
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("IsWindows"), result.IsWindows)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("OSType"), result.OSType)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("ProductType"), result.ProductType)
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("RequiresAdministratorAccountNameInSysprep"), result.RequiresAdministratorAccountNameInSysprep)
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("RequiresPIDInSysprep"), result.RequiresPIDInSysprep)
        SetBooleanFromPSPropertyInfo(psObjectsPropertyInfos("RequiresXMLSysprepFormat"), result.RequiresXMLSysprepFormat)
        SetStringFromPSPropertyInfo(psObjectsPropertyInfos("Version"), result.Version)

        Return result
    End Function


#End Region

#End Region

#Region "Get VEStructure Overrides"
    ''' <summary>
    ''' These structure overrides return Nothing: this connector offers no VM folders, inventory
    ''' paths or VM and template view.
    ''' </summary>
    Public Overrides Function GetVMFolders(ParentIdentifier As String) As SortedList(Of String, VEStructureItem)
        Return Nothing
    End Function

    Public Overrides Function GetInventoryPath(virtualMachine As VirtualMachine) As List(Of VEStructureItem)
        Return Nothing
    End Function

    Public Overrides Function GetVmAndTemplatesView(StartObject As VEStructureItem, AllProperties As Boolean) As VEStructureItem
        'Not available for vMSH
        Return Nothing
    End Function

    Public Overrides Function GetInventoryPath(host As VEHost) As List(Of VEStructureItem)
        Return Nothing
    End Function
#End Region

#Region "Get items VEstructure: Save and Destination variant"
    ''' <summary>
    ''' Returns an empty list on a failed connect or when the host volume query yields nothing
    ''' usable; otherwise one entry per disk volume keyed by its Identifier.
    ''' </summary>
    Public Overrides Function GetDatastores(ParentIdentifier As String) As SortedList(Of String, VEStructureItem)

        Dim result As New SortedList(Of String, VEStructureItem)

        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                Return result
            End If
        End If

        Dim Objects As Collection(Of PSObject) = Nothing

        'Get Storage volumes which are not disks
        Objects = m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_VMHostVolume, EscapePSString(ParentIdentifier)), False)
        ' Only the first returned object is read; its DiskVolumes property must be a PSObject
        ' wrapping an ArrayList, and any other shape gives an empty result.
        If Objects IsNot Nothing AndAlso Objects.Count > 0 AndAlso (Objects(0).Properties IsNot Nothing) Then

            Dim objectProperties As PSMemberInfoCollection(Of PSPropertyInfo) = Objects(0).Properties

            If (objectProperties("DiskVolumes") IsNot Nothing) AndAlso TypeOf objectProperties("DiskVolumes").Value Is PSObject Then
                Dim DiskVolumeObject As PSObject = CType(objectProperties("DiskVolumes").Value, PSObject)
                If TypeOf DiskVolumeObject.BaseObject Is ArrayList Then
                    Dim DiskVolumeArrayList As ArrayList = DiskVolumeObject.BaseObject
                    For Each item In DiskVolumeArrayList
                        If TypeOf item Is PSObject Then
                            ' Items that are not PSObjects are skipped, as are volumes the mapper
                            ' rejects.
                            Dim storageVolume As VEStructureItem = SetDatastoreProperties(CType(item, PSObject))
                            If storageVolume IsNot Nothing Then
                                ' Add throws ArgumentException if two volumes share an Identifier,
                                ' unlike the ContainsKey checks used for host groups and networks.
                                result.Add(storageVolume.Identifier, storageVolume)
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return result
    End Function

    Public Overrides Function GetDatastoreSubFolders(host As VEStructureItem, folderPath As String) As List(Of String)
        ' Returns Nothing on a failed connect and for host types other than VMHost and
        ' LibraryServer, because then no query runs; an executed query gives a list, empty when
        ' nothing matches.
        Dim result As List(Of String) = Nothing

        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                Return result
            End If
        End If

        Dim Objects As Collection(Of PSObject) = Nothing

        ' host must not be Nothing, since its MyType is read without a check.
        If host.MyType = VEStructureTypes.VMHost Then
            'Subfolders on a host volume
            Objects = m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_SubFoldersOfVMHost, EscapePSString(host.Identifier), EscapePSString(folderPath)), False)
        ElseIf host.MyType = VEStructureTypes.LibraryServer Then
            'Subfolders on a library share
            Objects = m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_SubFoldersOfLibraryServer, EscapePSString(host.Identifier), EscapePSString(folderPath)), False)
        End If

        If Objects IsNot Nothing Then
            result = New List(Of String)
            For Each oneObject As PSObject In Objects
                ' An entry counts as a folder when its Attributes text contains Directory and it
                ' has a Filename; only that Filename is returned, not a full path.
                If oneObject.Properties("Attributes") IsNot Nothing AndAlso oneObject.Properties("Attributes").Value IsNot Nothing AndAlso oneObject.Properties("Attributes").Value.ToString().Contains("Directory") AndAlso oneObject.Properties("Filename") IsNot Nothing AndAlso oneObject.Properties("Filename").Value IsNot Nothing Then
                    result.Add(oneObject.Properties("Filename").Value.ToString())
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds the DataStoreFolderPathParts for MSH
    ''' </summary>
    ''' <param name="hostItem"></param>
    ''' <param name="dataStoreItem"></param>
    ''' <param name="folderPath"></param>
    ''' <param name="errorMessage"></param>
    ''' <param name="ex"></param>
    ''' <returns></returns>
    ''' <remarks>DataStoreFolderPathParts need only DataStore Name, but no DataStore path
    ''' Path: e.g. C:\TestDS\TestVM or \\local_server\LibraryShare\TestVM</remarks>
    Public Overrides Function GetDatastoreFolderPathParts(hostItem As VEStructureItem, dataStoreItem As VEStructureItem, ByRef folderPath As String, ByRef errorMessage As String, ByRef ex As Exception) As VEFilePathPart
        ' Returns Nothing when folderPath or the datastore name is empty; otherwise the root of a
        ' chain of VEFilePathPart nodes, one per folder level along folderPath, where each node
        ' also lists all subfolders found at its level.
        Dim result As VEFilePathPart = Nothing

        ' errorMessage is cleared on every call, but ex is assigned only when a folder listing
        ' throws.
        errorMessage = String.Empty
        If Not String.IsNullOrEmpty(folderPath) AndAlso Not String.IsNullOrEmpty(dataStoreItem.Name) Then
            Dim actualPath As String = ""
            Dim restPath As String = folderPath
            'first part:
            Dim DatastoreRootPart As New VEFilePathPart
            DatastoreRootPart.Name = dataStoreItem.Name

            If hostItem.MyType = VEStructureTypes.VMHost Then
                'We have a VMHostVolume
                DatastoreRootPart.PathPartType = VEFilePathPartType.VmHostDisk
                ' For a host volume the datastore name itself is the root path, e.g. C:\; for a
                ' library share the root becomes \\server\share\ from the host and share names;
                ' any other host type leaves the root empty.
                actualPath = DatastoreRootPart.Name
            ElseIf hostItem.MyType = VEStructureTypes.LibraryServer Then
                'We have a Library share
                DatastoreRootPart.PathPartType = VEFilePathPartType.vMshLibraryShare
                actualPath = String.Format("\\{0}\{1}\", hostItem.Name, DatastoreRootPart.Name)
            End If

            ' Strips as many leading characters as the root has, without comparing them, so
            ' folderPath must start with that root and must not be shorter, or Remove throws.
            ' Example: root C:\ and folderPath C:\TestDS\TestVM leave TestDS\TestVM.
            restPath = restPath.Remove(0, actualPath.Length)
            restPath = restPath.TrimStart("\"c) 'restpath must not start with leading "\"

            Dim currentDataStorePathPart As VEFilePathPart = DatastoreRootPart

            ' Each pass lists the subfolders of actualPath under the current node, then descends
            ' into the child named by the next segment; it ends when no child matches, the listing
            ' throws or returns Nothing, or the path is used up.
            While currentDataStorePathPart IsNot Nothing
                'root path equals "" or "C:\", depending on hypervisor type 
                Dim actualSubFolderName As String = ""
                Dim parentPath As String = ""
                Dim restSubPath As String = ""

                ' Takes the next segment: from TestDS\TestVM the segment is TestDS, the rest
                ' TestVM, and parentPath is C:\TestDS (the trailing backslash of C:\ is trimmed
                ' before joining). With nothing left, all three stay empty.
                If restPath.Length > 0 Then
                    Dim pos As Integer = restPath.IndexOf("\"c)

                    If pos < 0 Then
                        actualSubFolderName = restPath
                        restSubPath = String.Empty
                    Else
                        actualSubFolderName = restPath.Substring(0, pos)
                        restSubPath = restPath.Remove(0, pos + 1)
                    End If
                    parentPath = String.Format("{0}\{1}", actualPath.TrimEnd("\"c), actualSubFolderName)
                End If

                'First get subfolders of datastore
                Dim actualPartChildList As List(Of String) = Nothing
                Try
                    ' This lists actualPath, the level already reached, so the children of the
                    ' last folder in folderPath are listed too before the walk stops.
                    actualPartChildList = GetDatastoreSubFolders(hostItem, actualPath)
                Catch ex2 As Exception
                    ' The failure is reported through ex and as an Error child node carrying the
                    ' message; setting the current node to Nothing ends the loop and keeps the
                    ' parts built so far in the result.
                    ex = ex2
                    ' The disk may not be mounted - Show this exception in DataStorePath - browsing tree. Exception message is shown there.
                    Dim errorPart As New VEFilePathPart()
                    errorPart.PathPartType = VEFilePathPartType.Error
                    errorPart.Name = ex2.Message
                    errorPart.ParentPart = currentDataStorePathPart
                    currentDataStorePathPart.ChildPart = errorPart
                    currentDataStorePathPart = Nothing
                    Continue While
                End Try

                If actualPartChildList IsNot Nothing Then

                    If actualPartChildList.Count > 0 Then
                        For Each actualPartChildName In actualPartChildList
                            Dim newChild As New VEFilePathPart()
                            newChild.PathPartType = VEFilePathPartType.Folder
                            newChild.ParentPart = currentDataStorePathPart
                            newChild.Name = actualPartChildName
                            currentDataStorePathPart.Childs.Add(newChild)

                            ' Names are compared ignoring case in the current culture; if several
                            ' children match, the last one becomes ChildPart.
                            If Not String.IsNullOrEmpty(actualSubFolderName) AndAlso String.Equals(actualSubFolderName, actualPartChildName, StringComparison.CurrentCultureIgnoreCase) Then
                                currentDataStorePathPart.ChildPart = newChild
                            End If
                        Next
                    Else
                        ' An empty listing marks the node as having no children.
                        currentDataStorePathPart.HasChildsMaybe = False
                    End If

                    ' A requested segment with no matching child ends the walk: errorMessage names
                    ' the missing folder, the path searched and the host, and folderPath is cut
                    ' back to the deepest path that was found.
                    If Not String.IsNullOrEmpty(actualSubFolderName) AndAlso currentDataStorePathPart.ChildPart Is Nothing Then

                        Dim hostName As String = String.Empty
                        If hostItem.MyType = VEStructureTypes.LibraryServer Then
                            errorMessage = String.Format(MSHResources.GetString("ErrorLibraryFolderNotFound"), actualPath, actualSubFolderName, hostItem.Name)
                        Else
                            errorMessage = String.Format(MSHResources.GetString("ErrorHostFolderNotFound"), actualPath, actualSubFolderName, hostItem.Name)
                        End If

                        folderPath = actualPath
                    End If

                    ' Moves to the chosen child and advances the searched path and the remaining
                    ' path by one level.
                    currentDataStorePathPart = currentDataStorePathPart.ChildPart
                    actualPath = parentPath
                    restPath = restSubPath

                Else
                    ' A Nothing listing, as for a host type that is not queried, ends the walk
                    ' without an error message.
                    currentDataStorePathPart = Nothing
                End If
            End While

            result = DatastoreRootPart
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns an empty list on a failed connect; a host yields that host's networks, a library
    ''' server yields all networks, and entries are keyed by Identifier with the first of any
    ''' duplicates kept.
    ''' </summary>
    Public Overrides Function GetNetworks(parentItem As VEStructureItem) As SortedList(Of String, VEStructureItem)
        Dim result As New SortedList(Of String, VEStructureItem)

        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                Return result
            End If
        End If

        Dim Objects As Collection(Of PSObject) = Nothing

        If parentItem.MyType = VEStructureTypes.VMHost Then
            'Virtual Networks of Host --> Returns ID and Name
            Objects = m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_VMNetworkItemsOfHost, EscapePSString(parentItem.Identifier)), False)
        ElseIf parentItem.MyType = VEStructureTypes.LibraryServer Then
            'All libary servers
            Objects = m_PowerShellHelper.ExecuteCommand(My.Resources.PSSC_Get_VMNetworkItemsAll, False)
        End If

        ' For any other parent type Objects is still Nothing when it is handed to
        ' SetHostNetworkProperties.
        Dim networks As List(Of VEStructureItem) = SetHostNetworkProperties(Objects)

        For Each oneItem In networks
            If Not result.ContainsKey(oneItem.Identifier) Then
                result.Add(oneItem.Identifier, oneItem)
            End If
        Next

        Return result
    End Function
#End Region

#Region "GetInfrastructureChilds"
    ''' <summary>
    ''' No infrastructure tree is built for this connector; callers receive Nothing.
    ''' </summary>
    Public Overrides Function GetInfrastructureChilds(StartObject As VEStructureItem) As VEStructureItem
        Return Nothing
    End Function
#End Region

#Region "GetHostObject"
    Public Overrides Function GetObjectCluster(ChildObject As VEStructureItem) As VEStructureItem
        Return Nothing 'MSH supports clusters, but no inheritance from cluster to any child objects
    End Function
#End Region


#Region "GetClusterObject"
    Public Overrides Function GetObjectDatacenter(ChildObject As VEStructureItem) As VEStructureItem
        Return Nothing 'Not available
    End Function
#End Region

End Class
