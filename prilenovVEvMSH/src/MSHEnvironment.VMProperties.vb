' Builds a VirtualMachine from one PowerShell object returned for a Hyper-V machine or template,
' reading named properties through Set…FromPSPropertyInfo helpers that write into the field or
' local they are handed. The one shared method runs top to bottom: identity and template flag,
' generation, power and storage figures for non-templates, host, tools, then hardware profile,
' networks and adapters, disks, and finally guest customization. Networks are loaded before
' adapters so each adapter can be matched to a loaded network by name. The hardware profile is
' built before adapters so the same adapter objects can also be added to it.
Imports prileno.vVE.GuestCustomization
Imports prileno.vVELogic.Networking
Imports prileno.vLib.Enumerations
Imports prileno.vVE.GuestCustomization.Classes
Imports prileno.vVE.vMSH.Classes
Imports prileno.vVE.vMSH.VMM
Imports prileno.vVELogic.Datastores
Imports prileno.vVELogic.Computing
Imports prileno.vVELogic
Imports System.Management
Imports System.Management.Automation
Imports prileno.Exceptions
Imports prileno.vVE.Extensions

Partial Public Class MSHEnvironment
    Inherits VEConnector

    ''' <summary>
    ''' Maps VMObject onto a new VirtualMachine. ChildType gives the first guess at the template
    ''' flag, p_PowerShellHelper supplies the environment, and AllProperties is only recorded on the
    ''' result. A null object returns Nothing, and any exception raised while reading reaches the
    ''' caller unchanged.
    ''' </summary>
    Private Shared Function SetVMProperties(ByVal VMObject As PSObject, ByVal ChildType As ObjectTypes, ByVal p_PowerShellHelper As CPowershellHelper, Optional ByVal AllProperties As Boolean = False) As VirtualMachine
        ' A null object yields Nothing before any VirtualMachine is created, so callers must check
        ' the result before using it.
        If VMObject Is Nothing Then Return Nothing

        Try
            Dim VirtualMachine As New VirtualMachine

            ' The raw PSObject is kept on the result alongside the mapped fields, so the platform
            ' object stays reachable from the machine.
            VirtualMachine.VEObject = VMObject
            VirtualMachine.AllProperties = AllProperties
            VirtualMachine.VMVirtualEnvironment = p_PowerShellHelper.VirtualEnvironment

            ' ChildType sets the template flag first. The ObjectType check below overrides it only
            ' when the server reports "Template" or "VM".
            VirtualMachine.IsTemplate = (ChildType = ObjectTypes.Template) ' Set if the VM is a template

            Dim Properties As PSMemberInfoCollection(Of PSPropertyInfo) = VMObject.Properties

            ' The server's Location value becomes FolderPath.
            SetStringFromPSPropertyInfo(Properties("Location"), VirtualMachine.FolderPath)

            SetStringFromPSPropertyInfo(Properties("Name"), VirtualMachine.Name)
            ' ID is read as a GUID string and is then reused as Identifier, so both fields hold
            ' the same value.
            SetGuidStringFromPSPropertyInfo(Properties("ID"), VirtualMachine.UUID)

            ' This assignment must stay after the UUID read. Placed earlier, it would copy Nothing
            ' instead of the GUID.
            VirtualMachine.Identifier = VirtualMachine.UUID
            SetStringFromPSPropertyInfo(Properties("VMId"), VirtualMachine.ConsoleIdentifier)

            Dim ObjectType As String = "unknown"
            ' ObjectType starts as "unknown", which matches neither branch below, so a missing
            ' value keeps the ChildType decision.
            SetStringFromPSPropertyInfo(Properties("ObjectType"), ObjectType)
            ' The comparison ignores case. For example, ChildType Template with ObjectType "vm"
            ' ends with IsTemplate False, and ObjectType "TEMPLATE" forces True whatever ChildType
            ' said.
            If String.Equals(ObjectType, "Template", StringComparison.InvariantCultureIgnoreCase) Then
                VirtualMachine.IsTemplate = True
            ElseIf String.Equals(ObjectType, "VM", StringComparison.InvariantCultureIgnoreCase) Then
                VirtualMachine.IsTemplate = False
            End If

            ' Set the property Description
            SetStringFromPSPropertyInfo(Properties("Description"), VirtualMachine.Description)
            ' There is not HardwareVersion in the Hyper-V Environment


            ' We can use the Generation as the Hardware Version - so we are able to see the version on the page
            Dim VirtualMachineGenerationNumber As Integer = -1
            ' The generation starts at -1, so unless the helper writes 1 or 2 the Select below
            ' ends in VirtualHardwareVersionUnknown.
            SetIntegerFromPSPropertyInfo(Properties("Generation"), VirtualMachineGenerationNumber)

            ' Only generations 1 and 2 are mapped. A value of 3, or the initial -1, gives
            ' VirtualHardwareVersionUnknown.
            Select Case VirtualMachineGenerationNumber
                Case 1
                    VirtualMachine.HardwareVersion = VirtualHardwareVersion.DefaultHVVMGeneration1
                Case 2
                    VirtualMachine.HardwareVersion = VirtualHardwareVersion.DefaultHVVMGeneration2
                Case Else
                    VirtualMachine.HardwareVersion = VirtualHardwareVersion.VirtualHardwareVersionUnknown
            End Select

            ' CPUCount is stored as the vCPU count without any conversion.
            SetIntegerFromPSPropertyInfo(Properties("CPUCount"), VirtualMachine.vCPU)

            ' Templates skip this whole block. Their UsedStorage and GuestMemory stay 0,
            ' PowerStatus keeps its default powerState_Unknown, and StatusString stays Nothing.
            If VirtualMachine.IsTemplate = False Then
                ' -1 means the value was not read. UsedStorage is set only when the helper stores
                ' a value of 0 or more.
                Dim TotalSize As Double = -1
                SetDoubleFromPSPropertyInfo(Properties("TotalSize"), TotalSize)
                If (TotalSize > -1) Then
                    ' TotalSize is divided by 1024 three times and rounded to two places to give
                    ' GB. For example, 53687091200 becomes 50.00.
                    VirtualMachine.UsedStorage = Math.Round(Convert.ToDecimal(TotalSize / 1024 / 1024 / 1024), 2)
                End If

                ' Memory counters (dynamic memory)
                SetLongFromPSPropertyInfo(Properties("PerfMemory"), VirtualMachine.GuestMemory)

                '-----------------------------------------------------------------------
                ' Set the current Power State of the related virtual Server
                ' Possible Values: Creating, Deleting, DeletingCheckpoint, DiscardingDrives, DiscardsavedState, FinishingCheckpointoperation, 
                'InitializingCheckpointoperation, Invalid, MergingDrives, Modified, Missing, NotResponding, Other, Paused, 
                'Pausing, Poweringoff, Recovering, RecoveringCheckpoint, Resuming, Running, Saved, Starting, Status, Stored, UnderMigration, 
                ' VmAddition, Off
                Dim PowerStateString As String = "unknown"
                ' The status starts as "unknown", which matches no case below and so ends in
                ' powerState_Unknown when no Status is read.
                SetStringFromPSPropertyInfo(Properties("Status"), PowerStateString)
                ' The status is lowercased before matching, so "Running" and "RUNNING" both hit
                ' the first case. Only the exact spellings listed map to a specific state.
                Select Case PowerStateString.ToLower
                    Case "running"
                        VirtualMachine.PowerStatus = PowerState.powerState_On

                    ' Only the single word "poweroff" maps to powerState_Off here.
                    Case "poweroff"                 ' Hyper-V dedicated state of a disabled vmachine
                        VirtualMachine.PowerStatus = PowerState.powerState_Off

                    Case "saved"
                        ' A saved machine is reported as suspended.
                        VirtualMachine.PowerStatus = PowerState.powerState_Suspended    'This is the status SystemState Suspended

                    Case "paused"
                        VirtualMachine.PowerStatus = PowerState.powerState_Paused

                    Case "stored"
                        VirtualMachine.PowerStatus = PowerState.powerState_Stored

                    Case "resuming"
                        VirtualMachine.PowerStatus = PowerState.powerState_Resuming

                    Case "undermigration"
                        VirtualMachine.PowerStatus = PowerState.powerState_Migrating

                    Case "creatingcheckpoint"
                        VirtualMachine.PowerStatus = PowerState.powerState_createCheckpoint

                    Case "deleting"
                        VirtualMachine.PowerStatus = PowerState.powerState_DeleteVM

                    Case "deletingcheckpoint"
                        VirtualMachine.PowerStatus = PowerState.powerState_DeleteCheckpoint

                    Case "discardingdrives"
                        VirtualMachine.PowerStatus = PowerState.powerState_DiscardingVM

                    Case "discardsavedstate"
                        VirtualMachine.PowerStatus = PowerState.powerState_DiscardSavedState

                    Case "finishingcheckpointoperation"
                        VirtualMachine.PowerStatus = PowerState.Powerstate_FinishingCheckpointOperation

                    Case "initializingcheckpointoperation"
                        VirtualMachine.PowerStatus = PowerState.Powerstate_Initializingcheckpointoperation

                    Case "mergingdrives"
                        VirtualMachine.PowerStatus = PowerState.Powerstate_MergingDrives

                    Case "pausing"
                        VirtualMachine.PowerStatus = PowerState.powerState_Pausing

                    Case "poweringoff"
                        VirtualMachine.PowerStatus = PowerState.powerState_PoweringOff

                    Case "recoveringcheckpoint"
                        VirtualMachine.PowerStatus = PowerState.powerState_RecoveringCheckpoint

                    Case "reset"
                        VirtualMachine.PowerStatus = PowerState.powerState_Reset

                    Case "restoring"
                        VirtualMachine.PowerStatus = PowerState.powerState_Restoring

                    Case "saving"
                        VirtualMachine.PowerStatus = PowerState.powerState_Saving

                    Case "starting"
                        VirtualMachine.PowerStatus = PowerState.powerState_Starting

                    Case "undercreation"
                        VirtualMachine.PowerStatus = PowerState.powerState_UNDERCREATION

                    Case "underlivecloning"
                        VirtualMachine.PowerStatus = PowerState.powerState_Underlivecloning

                    Case "underreplacement"
                        VirtualMachine.PowerStatus = PowerState.powerState_UNDERREPLACEMENT

                    Case "undertemplatecreation"
                        VirtualMachine.PowerStatus = PowerState.powerState_UNDERTEMPLATECREATION

                    Case "underupdate"
                        VirtualMachine.PowerStatus = PowerState.powerState_UNDERUPDATE

                    Case "checkpointfailed"
                        ' Every failure status from here down collapses into the single
                        ' powerState_FAILED. The specific cause survives only in StatusString,
                        ' which is read after the Select.
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "creationfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "customizationfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "hostnotresponding"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "incompletevmconfig"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "migrationfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "missing"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "p2vcreationfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "replacementfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "templatecreationfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "updatefailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED

                    Case "v2vcreationfailed"
                        VirtualMachine.PowerStatus = PowerState.powerState_FAILED


                    ' Non existing States
                    Case "dbonly"
                        ' "dbonly" and the three "unsupported" statuses give powerState_Unknown,
                        ' exactly as Case Else would. Listing them changes no result.
                        VirtualMachine.PowerStatus = PowerState.powerState_Unknown

                    Case "unsupported"
                        VirtualMachine.PowerStatus = PowerState.powerState_Unknown

                    Case "unsupportedcluster"
                        VirtualMachine.PowerStatus = PowerState.powerState_Unknown

                    Case "unsupportedsharedfiles"
                        VirtualMachine.PowerStatus = PowerState.powerState_Unknown

                    ' Any status not listed above, including a new server value, is treated as
                    ' unknown rather than raising an error.
                    Case Else
                        VirtualMachine.PowerStatus = PowerState.powerState_Unknown
                End Select

                ' Set the String Representation of the Power State
                SetStringFromPSPropertyInfo(Properties("StatusString"), VirtualMachine.StatusString)
            End If

            ' Set the size of configured memory
            ' MemoryAssigned, MemoryAvailable, MemoryMaximum, MemoryMinimum, MemoryPercentage, MemoryStartup
            SetLongFromPSPropertyInfo(Properties("Memory"), VirtualMachine.Memory)

            ' Operating System
            SetStringFromPSPropertyInfo(Properties("OperatingSystem"), VirtualMachine.OSSystemname)

            ' Performance Hypervisor Virtual Processor Run Time in ms per Second
            ' PercentGuestRunTime, PercentTotalRunTime
            SetIntegerFromPSPropertyInfo(Properties("PerfCPUUtilization"), VirtualMachine.UsedCPUMhz)

            ' Set the Host Information on the related Server Object
            VirtualMachine.VMHost = New VEHost()

            ' If HostName leaves VMHost.Name as Nothing, the placeholder "## TEMPLATES ##" is
            ' used, so the host always has a name.
            SetStringFromPSPropertyInfo(Properties("HostName"), VirtualMachine.VMHost.Name)
            If VirtualMachine.VMHost.Name Is Nothing Then VirtualMachine.VMHost.Name = "## TEMPLATES ##"
            ' HostIdentifier is read as a GUID string and is kept even when the host type check
            ' below replaces the name.
            SetGuidStringFromPSPropertyInfo(Properties("HostId"), VirtualMachine.VMHost.HostIdentifier)


            'Get the Host_Type 
            Dim HostType As String = Nothing
            SetStringFromPSPropertyInfo(Properties("HostType"), HostType)
            ' The host type is compared without regard to case. "LibraryServer" becomes L_Server
            ' and "VMHost" becomes VEHost.
            If String.Equals(HostType, "LibraryServer", StringComparison.InvariantCultureIgnoreCase) Then
                VirtualMachine.VMHost.HostType = VEStructureTypes.L_Server
            ElseIf String.Equals(HostType, "VMHost", StringComparison.InvariantCultureIgnoreCase) Then
                VirtualMachine.VMHost.HostType = VEStructureTypes.VEHost
            Else
                'Set default Host Type to Unknown if nothing is set so that the VirtualMachine does not display on every Server but in Templates only
                VirtualMachine.VMHost.Name = "## TEMPLATES ##"
                ' Any other or missing host type forces the placeholder name even if HostName was
                ' read. A machine with HostName "hv01" but no HostType therefore ends as "##
                ' TEMPLATES ##" with type Unknown.
                VirtualMachine.VMHost.HostType = VEStructureTypes.[Unknown]
            End If

            ' Determine if the current User has the Role to see the Virtual Machine
            ' Currently only Empty string as Role
            VirtualMachine.RoleAssigned = True

            ' HasVMAdditions is a readonly property in Hyper-V - so it cannot be set
            Dim toolsStatus As Boolean = False
            ' toolsStatus starts False, so a missing HasVMAdditions value reports
            ' toolStatusNotInstalled. Both branches assign a status, so the field's default
            ' VMToolsUnknown never survives this step.
            SetBooleanFromPSPropertyInfo(Properties("HasVMAdditions"), toolsStatus)
            If (toolsStatus) Then
                VirtualMachine.ToolsStatus = VMToolsStatus.toolsOk
            Else
                VirtualMachine.ToolsStatus = VMToolsStatus.toolStatusNotInstalled
            End If

            ' The tools version is taken as text from VMAddition, independent of the
            ' HasVMAdditions flag.
            SetStringFromPSPropertyInfo(Properties("VMAddition"), VirtualMachine.ToolsVersion)


            ' Visible Hardware Profile
            Dim Hardware = SetHardwareProfileProperties(VMObject)
            ' SetHardwareProfileProperties may return Nothing. In that case HardwareProfile stays
            ' Nothing and the adapter loop skips adding adapters to a profile.
            If (Hardware IsNot Nothing) Then
                VirtualMachine.HardwareProfile = Hardware
            End If


            ' Visible Network Adapter Name and IP Address
            Dim LoadedVMNetworks As New List(Of MSHVMNetwork)
            ' The VMNetwork value may wrap an ArrayList of network objects or a single network
            ' object. Both shapes fill LoadedVMNetworks, which the adapter loop later searches by
            ' name.
            If (Properties("VMNetwork") IsNot Nothing AndAlso TypeOf Properties("VMNetwork").Value Is PSObject) Then
                Dim VMNetworkObject = DirectCast(Properties("VMNetwork").Value, PSObject)
                Dim VMNetwork = VMNetworkObject.BaseObject

                If (TypeOf (VMNetwork) Is ArrayList) Then
                    Dim MSHVMNetworks As ArrayList = DirectCast(VMNetwork, ArrayList)
                    ' List entries that are not PSObject are skipped, as are networks for which
                    ' SetVMNetworkProperties returns Nothing.
                    For Each mshVMNetworkObject As Object In MSHVMNetworks
                        If TypeOf mshVMNetworkObject Is PSObject Then
                            Dim MSHVMNetworkContent As MSHVMNetwork = SetVMNetworkProperties(DirectCast(mshVMNetworkObject, PSObject), Nothing)
                            If (MSHVMNetworkContent IsNot Nothing) Then
                                LoadedVMNetworks.Add(MSHVMNetworkContent)
                            End If
                        End If
                    Next
                Else
                    ' With a single object, the wrapping PSObject itself is passed to
                    ' SetVMNetworkProperties.
                    Dim MSHVMNetworkContent As MSHVMNetwork = SetVMNetworkProperties(VMNetworkObject, Nothing)
                    If (MSHVMNetworkContent IsNot Nothing) Then
                        LoadedVMNetworks.Add(MSHVMNetworkContent)
                    End If
                End If
            End If

            ' Adapters are read only when the value wraps an ArrayList. A lone adapter object adds
            ' no adapter, and the first-adapter PXE flag set after the loop applies only on this
            ' path.
            If (Properties("VirtualNetworkAdapters") IsNot Nothing AndAlso TypeOf Properties("VirtualNetworkAdapters").Value Is PSObject) Then
                Dim VirtualNetworkAdapterObject = DirectCast(Properties("VirtualNetworkAdapters").Value, PSObject)
                Dim VirtualNetworkAdapter = VirtualNetworkAdapterObject.BaseObject
                If TypeOf (VirtualNetworkAdapter) Is ArrayList Then

                    Dim MSHVirtualNetworkAdapters As ArrayList = DirectCast(VirtualNetworkAdapter, ArrayList)
                    ' adapterIndex counts only PSObject entries, so identifiers stay contiguous from 0 even
                    ' when other entries are skipped.
                    Dim adapterIndex As Integer = 0

                    For Each mshVirtualnetworkAdapterObject As Object In MSHVirtualNetworkAdapters
                        If TypeOf mshVirtualnetworkAdapterObject Is PSObject Then
                            Dim mshVirtualNetworkAdapterProperties As PSMemberInfoCollection(Of PSPropertyInfo) = DirectCast(mshVirtualnetworkAdapterObject, PSObject).Properties
                            Dim VirtualNetworkAdapterInstance As New VENetworkAdapter()

                            ' Identifier and Order both take the running index, so the first
                            ' PSObject entry gets key 0, the next gets 1, and so on.
                            VirtualNetworkAdapterInstance.Identifier = adapterIndex
                            VirtualNetworkAdapterInstance.Order = VirtualNetworkAdapterInstance.Identifier
                            adapterIndex += 1

                            ' VEAdapterID holds the adapter's own GUID from the server, separate
                            ' from the numeric Identifier.
                            SetGuidStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("ID"), VirtualNetworkAdapterInstance.VEAdapterID)

                            'NetWorkControllerType
                            Dim type As String = Nothing
                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("VirtualNetworkAdapterType"), type)
                            ' "Synthetic" maps to VmxNet3 and "Emulated" maps to E1000, ignoring
                            ' case. Anything else, or a missing type, gives Unknown.
                            If String.Equals(type, "Synthetic", StringComparison.InvariantCultureIgnoreCase) Then
                                VirtualNetworkAdapterInstance.NetWorkControllerType = NetworkControllerTypes.VmxNet3
                            ElseIf String.Equals(type, "Emulated", StringComparison.InvariantCultureIgnoreCase) Then
                                VirtualNetworkAdapterInstance.NetWorkControllerType = NetworkControllerTypes.E1000
                            Else
                                VirtualNetworkAdapterInstance.NetWorkControllerType = NetworkControllerTypes.[Unknown]
                            End If
                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("Description"), VirtualNetworkAdapterInstance.Description)


                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("MACAddress"), VirtualNetworkAdapterInstance.MacAddress)
                            ' MacAddressType. Possible values: Dynamic, Static, Absent
                            Dim macAddressType As String = Nothing
                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("MACAddressType"), macAddressType)

                            ' Only "Static", in any case, marks the MAC as manual. Dynamic, Absent
                            ' or a missing value all give False.
                            If String.Equals(macAddressType, "Static", StringComparison.InvariantCultureIgnoreCase) Then
                                VirtualNetworkAdapterInstance.UseManualMacAddress = True
                            Else
                                VirtualNetworkAdapterInstance.UseManualMacAddress = False
                            End If
                            SetNullableBooleanFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("VMNetworkOptimizationEnabled"), VirtualNetworkAdapterInstance.VMNetworkOptimizationEnabled)
                            SetNullableBooleanFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("MACAddressSpoofingEnabled"), VirtualNetworkAdapterInstance.MACAddressSpoofingEnabled)
                            SetNullableBooleanFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("GuestIPNetworkVirtualizationUpdatesEnabled"), VirtualNetworkAdapterInstance.GuestIPNetworkVirtualizationUpdatesEnabled)
                            ' UseLogicalNetwork. Possible values:
                            ' LogicalNetwork   VM-Network Associations   IP-Configuration   UseLogicalNetwork Description
                            ' Unassigned       -                         -                 None. Invalid configuration 
                            ' defined          None                      -                 False       Logical network  (unconnnected)
                            ' defined          Unused                    Intended          False       Logical network
                            ' Empty            Defined                   Intended          True        VM network
                            ' IPv4AddressType.Possible values: Dynamic, Static, NoValue
                            ' IPv6AddressType.Possible values: Dynamic, Static, NoValue

                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("LogicalNetwork"), VirtualNetworkAdapterInstance.LogicalNetworkName)

                            ' Two possible values are:
                            ' VMNetworkName (Network.Name) - LogicalNetworkName should be IsSet
                            ' LogicalnetworkName            - VMNetworkName is not set

                            Dim VMNetworkName As String = Nothing
                            ' The adapter's VMNetwork is read as a plain name here, not as a
                            ' network object.
                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("VMNetwork"), VMNetworkName)

                            ' In cases, where the VMNetworkName is set we need to check,  
                            If (Not String.IsNullOrEmpty(VMNetworkName)) Then
                                ' With a name present, both VMNetworkName and NetworkName get it
                                ' first. With an empty name, every network field except
                                ' LogicalNetworkName stays unset.
                                VirtualNetworkAdapterInstance.VMNetworkName = VMNetworkName
                                VirtualNetworkAdapterInstance.NetworkName = VMNetworkName

                                ' NetworkId and NetworkType are filled only when a loaded
                                ' network's name equals the adapter's name exactly, because
                                ' String.Equals compares ordinally and is case-sensitive. If
                                ' several networks match, the last one wins.
                                For Each VMNetworkItem As MSHVMNetwork In LoadedVMNetworks
                                    If (String.Equals(VMNetworkItem.Name, VMNetworkName)) Then
                                        VirtualNetworkAdapterInstance.NetworkName = VMNetworkItem.Name
                                        VirtualNetworkAdapterInstance.NetworkId = VMNetworkItem.ID
                                        VirtualNetworkAdapterInstance.NetworkType = VEStructureTypes.VMNetwork
                                    End If
                                Next
                            End If


                            ' rework vMSH-524 (VirtualMachine)
                            ' Loading the VMSubnet-Information from the VMNetworking-Adapters
                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("VMSubnet"), VirtualNetworkAdapterInstance.VMSubnetName)
                            ' END Rework vMSH-524 (VirtualMachine)

                            ' VLANEnabled. Possible values: True, False
                            SetBooleanFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("VLanEnabled"), VirtualNetworkAdapterInstance.VLanEnabled)
                            ' VLanID is read whether or not VLanEnabled is True. Nothing here ties
                            ' the two values together.
                            SetIntegerFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("VLanID"), VirtualNetworkAdapterInstance.VLanID)
                            ' Protocol type for the specified adapter. Possible values:
                            ' ipv4  ipv6   ipv46 
                            ' Static    Static    Static   AddrMode addr
                            ' Dynamic   Dynamic   Dynamic  AddrMode -
                            ' Static    None      Static   AddrMode addr
                            ' Dynamic   None      Dynamic  AddrMode -
                            ' None      Static    Static    - addr
                            ' None      Dynamic   Dynamic   - - 
                            ' None      None      None      - -


                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("IPv4AddressType"), VirtualNetworkAdapterInstance.IPv4AddressType)


                            ' Only the address at index 0 of the list is kept. An empty list, a
                            ' value that is not a list, or a missing property leaves IP_v4
                            ' unchanged.
                            If (mshVirtualNetworkAdapterProperties("IPv4Addresses") IsNot Nothing AndAlso TypeOf mshVirtualNetworkAdapterProperties("IPv4Addresses").Value Is PSObject) Then
                                Dim Properties_IPv4Addresses As Object = DirectCast(mshVirtualNetworkAdapterProperties("IPv4Addresses").Value, PSObject).BaseObject
                                If TypeOf Properties_IPv4Addresses Is ArrayList Then
                                    Dim IP_Object As ArrayList = DirectCast(Properties_IPv4Addresses, ArrayList)
                                    If (IP_Object.Count > 0) Then
                                        VirtualNetworkAdapterInstance.IP_v4 = IP_Object(0).ToString()
                                    End If
                                End If
                            End If

                            ' The IPv6 address type is read the same way as the IPv4 one, as plain
                            ' text from the server.
                            SetStringFromPSPropertyInfo(mshVirtualNetworkAdapterProperties("IPv6AddressType"), VirtualNetworkAdapterInstance.IPv6AddressType)

                            ' The same first-entry rule applies to IPv6, so IP_v6 holds at most
                            ' one address.
                            If (mshVirtualNetworkAdapterProperties("IPv6Addresses") IsNot Nothing AndAlso TypeOf mshVirtualNetworkAdapterProperties("IPv6Addresses").Value Is PSObject) Then
                                Dim Properties_IPv6Addresses As Object = DirectCast(mshVirtualNetworkAdapterProperties("IPv6Addresses").Value, PSObject).BaseObject
                                If TypeOf Properties_IPv6Addresses Is ArrayList Then
                                    Dim IP_Object As ArrayList = DirectCast(Properties_IPv6Addresses, ArrayList)
                                    If (IP_Object.Count > 0) Then
                                        VirtualNetworkAdapterInstance.IP_v6 = IP_Object(0).ToString()
                                    End If
                                End If
                            End If

                            ' The adapter is keyed by Order. Because Order is the contiguous
                            ' index, this Add never meets a duplicate key within one call, and
                            ' Values(0) after the loop is the adapter with key 0.
                            VirtualMachine.NetworkAdapter.Add(VirtualNetworkAdapterInstance.Order, VirtualNetworkAdapterInstance)

                            ' vMSH-639 (Virtual Machine)
                            If (Hardware IsNot Nothing) Then
                                ' The same instance goes into the hardware profile's list, so
                                ' changes made through either collection are seen through the
                                ' other.
                                Hardware.VirtualNetworkAdapters.Add(VirtualNetworkAdapterInstance)
                            End If

                        End If
                    Next


                    ' vMSH-639 (VirtualMachine)
                    ' Toggle the PXE state of the first adapter
                    If (VirtualMachine.NetworkAdapter.Count > 0) Then VirtualMachine.NetworkAdapter.Values(0).PXE = True

                End If
            End If

            ' Visible GuestOSProfile
            Dim GuestOSProfile As MSHGuestOSProfile
            ' Disks are read only from an ArrayList value. VirtualDisks is created at the first
            ' disk SetVirtualHardDiskProperties returns, so a machine with no readable disks keeps
            ' VirtualDisks as Nothing.
            If (Properties("VirtualHardDisks") IsNot Nothing AndAlso TypeOf Properties("VirtualHardDisks").Value Is PSObject) Then
                Dim VirtualHardDisksObject As PSObject = DirectCast(Properties("VirtualHardDisks").Value, PSObject)

                If (TypeOf VirtualHardDisksObject.BaseObject Is ArrayList) Then
                    Dim MSHVirtualHardDisks As ArrayList = DirectCast(VirtualHardDisksObject.BaseObject, ArrayList)

                    For Each MSHVirtualHardDiskObject As Object In MSHVirtualHardDisks
                        If TypeOf MSHVirtualHardDiskObject Is PSObject Then
                            Dim MSHVirtualHardDisk As MSHVirtualHardDisk = SetVirtualHardDiskProperties(DirectCast(MSHVirtualHardDiskObject, PSObject))

                            If MSHVirtualHardDisk IsNot Nothing Then
                                If VirtualMachine.VirtualDisks Is Nothing Then
                                    VirtualMachine.VirtualDisks = New SortedList(Of String, VEVirtualDisk)
                                End If

                                ' The disk is identified by the server disk's ID, and Tag keeps
                                ' the whole server disk object with it.
                                Dim VirtualDisk As New VEVirtualDisk(MSHVirtualHardDisk.ID)
                                VirtualDisk.Tag = MSHVirtualHardDisk
                                VirtualDisk.Name = MSHVirtualHardDisk.Name

                                ' A VMHost disk takes its datastore from the host volume, and a
                                ' LibraryServer disk takes it from the library share. Any other
                                ' host type leaves Datastore as Nothing.
                                If String.Equals(MSHVirtualHardDisk.HostType, "VMHost", StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim Datastore As New VEStructureItem(MSHVirtualHardDisk.HostVolume, MSHVirtualHardDisk.HostVolumeId, VEStructureTypes.Datastore)
                                    Datastore.VEType = VirtualEnvironmentType.HyperV
                                    VirtualDisk.Datastore = Datastore
                                ElseIf String.Equals(MSHVirtualHardDisk.HostType, "LibraryServer", StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim Datastore As New VEStructureItem(MSHVirtualHardDisk.LibraryShareName, MSHVirtualHardDisk.LibraryShareId, VEStructureTypes.Datastore)
                                    Datastore.VEType = VirtualEnvironmentType.HyperV
                                    VirtualDisk.Datastore = Datastore
                                End If

                                ' SortedList.Add throws on a duplicate key, so two disks with the
                                ' same ID end the method with an exception, which the Catch passes
                                ' on.
                                VirtualMachine.VirtualDisks.Add(VirtualDisk.ID, VirtualDisk)


                                ' Only positive sizes are added. The sums stay in raw units while
                                ' the loop runs and are converted to GB only after it.
                                If MSHVirtualHardDisk.MaximumSize > 0D Then
                                    VirtualMachine.ProvisionedStorage += Convert.ToDecimal(MSHVirtualHardDisk.MaximumSize)
                                End If

                                If MSHVirtualHardDisk.Size > 0D Then
                                    VirtualMachine.NotSharedStorage += Convert.ToDecimal(MSHVirtualHardDisk.Size)
                                End If
                            End If
                        End If
                    Next

                    ' Each sum is converted once, after the loop, so rounding does not accumulate
                    ' per disk. For example, 10737418240 plus 21474836480 gives 32212254720, which
                    ' becomes 30.00. Unlike UsedStorage, this also runs for templates.
                    VirtualMachine.ProvisionedStorage = Math.Round(((VirtualMachine.ProvisionedStorage / 1024) / 1024) / 1024, 2)
                    VirtualMachine.NotSharedStorage = Math.Round(((VirtualMachine.NotSharedStorage / 1024) / 1024) / 1024, 2)
                End If
            End If


            ' Check whether a VMMTemplate can be attached on GuestCustomization Data or not
            Dim Customizable As Boolean = False
            ' Customizable starts False, so without an IsCustomizable value no guest profile is
            ' read and both customization fields stay Nothing.
            SetBooleanFromPSPropertyInfo(Properties("IsCustomizable"), Customizable)
            VirtualMachine.IsCustomizable = Customizable
            If Customizable Then
                ' The guest OS profile is read from the same VMObject. Its fields are copied one
                ' by one into GuestCustomizationProperties, and the profile object itself is kept
                ' on GuestOSProfile.
                GuestOSProfile = SetGuestOSProfileProperties(VMObject)

                Dim GuestCustomizationProperties As New GuestCustomizationProperties

                GuestCustomizationProperties.Admin = GuestOSProfile.Admin
                GuestCustomizationProperties.AdminPasswordHasValue = GuestOSProfile.AdminPasswordHasValue
                ' Each reference value (the run-as accounts, operating system and sysprep script)
                ' is copied only when it is not Nothing, as a name plus an ID. Otherwise the
                ' target fields keep their defaults.
                If (GuestOSProfile.AdminPasswordRunAsAccount IsNot Nothing) Then
                    GuestCustomizationProperties.AdminPasswordRunAsAccount = GuestOSProfile.AdminPasswordRunAsAccount.Name
                    GuestCustomizationProperties.AdminPasswordRunAsAccountId = GuestOSProfile.AdminPasswordRunAsAccount.ID
                End If
                ' AutoLogonCount and TimeZone are nullable and are copied only when they hold a
                ' value. The count is converted to Integer, and the zone is resolved through
                ' TimeZoneSpecification.GetTimeZone.
                If GuestOSProfile.AutoLogonCount.HasValue Then GuestCustomizationProperties.AutoLogonNumber = Convert.ToInt32(GuestOSProfile.AutoLogonCount.Value)
                If (GuestOSProfile.AutoLogonCredential IsNot Nothing) Then
                    GuestCustomizationProperties.AutoLogonCredential = GuestOSProfile.AutoLogonCredential.Name
                    GuestCustomizationProperties.AutoLogonCredentialId = GuestOSProfile.AutoLogonCredential.ID
                End If
                GuestCustomizationProperties.ComputerName = GuestOSProfile.ComputerName
                GuestCustomizationProperties.DomainAdminName = GuestOSProfile.DomainAdmin
                GuestCustomizationProperties.DomainAdminPasswordHasValue = GuestOSProfile.DomainAdminPasswordHasValue
                GuestCustomizationProperties.DomainJoinOrganizationalUnit = GuestOSProfile.DomainJoinOrganizationalUnit
                ' The field names differ between the two types. FullName becomes
                ' RegisteredOwnerName, and OrgName below becomes RegisteredOwnerOrganization.
                GuestCustomizationProperties.RegisteredOwnerName = GuestOSProfile.FullName
                GuestCustomizationProperties.RunOnceCommands = GuestOSProfile.GuiRunOnceCommands
                GuestCustomizationProperties.DomainToJoin = GuestOSProfile.JoinDomain
                If (GuestOSProfile.JoinDomainRunAsAccount IsNot Nothing) Then
                    GuestCustomizationProperties.JoinDomainRunAsAccount = GuestOSProfile.JoinDomainRunAsAccount.Name
                    GuestCustomizationProperties.JoinDomainRunAsAccountId = GuestOSProfile.JoinDomainRunAsAccount.ID
                End If
                GuestCustomizationProperties.WorkgroupToJoin = GuestOSProfile.JoinWorkgroup
                If (GuestOSProfile.OperatingSystem IsNot Nothing) Then
                    GuestCustomizationProperties.OperatingSystem = GuestOSProfile.OperatingSystem.Name
                    GuestCustomizationProperties.OperatingSystemId = GuestOSProfile.OperatingSystem.ID
                End If
                GuestCustomizationProperties.RegisteredOwnerOrganization = GuestOSProfile.OrgName
                GuestCustomizationProperties.ProductKey = GuestOSProfile.ProductKey
                GuestCustomizationProperties.ProductKeyHasValue = GuestOSProfile.ProductKeyHasValue
                If (GuestOSProfile.TimeZone.HasValue) Then GuestCustomizationProperties.TimeZone = TimeZoneSpecification.GetTimeZone(GuestOSProfile.TimeZone.Value)
                If (GuestOSProfile.SysprepScript IsNot Nothing) Then GuestCustomizationProperties.SysprepScriptSharePath = GuestOSProfile.SysprepScript.SharePath
                GuestCustomizationProperties.UnattendSettings = GuestOSProfile.UnattendSettings

                ' Both customization fields are assigned only after all copying has finished, so a
                ' failure part-way leaves neither of them set.
                VirtualMachine.GuestCustomizationProperties = GuestCustomizationProperties
                VirtualMachine.GuestOSProfile = GuestOSProfile
            End If


            ' All sections that found nothing to read leave their fields at the defaults declared
            ' in VirtualMachine.
            Return VirtualMachine
        Catch ex As Exception
            ' Throw rethrows the same exception with its original stack trace. Nothing is logged
            ' or wrapped here.
            Throw
        End Try
    End Function
End Class
