' Converts hardware settings objects into PowerShell parameter text for virtual machine cmdlets,
' and copies host details out of a PowerShell object into a host-details structure. Each
' GeneratePSParams_ function returns Nothing when its required input is missing. Otherwise it
' returns a string of " -Name value" pairs, each with a leading space, for the caller to append to
' a cmdlet name; -PassThru is left to the caller. Some functions also return, through ByRef
' arguments, a separate command that assigns a PowerShell variable such as $iso or $vmNetwork. The
' parameter text refers to that variable by name, so the command must run in the same session
' before the parameters are used. String values pass through QuotePSLiteral, while numbers and
' Booleans are written bare or as $True/$False.
Imports System.Management.Automation
Imports System.Management.Automation.Language
Imports prileno.vVE.vMSH.CommonMSH
Imports prileno.vVELogic
Imports prileno.vVELogic.Networking

Partial Public Class MSHEnvironment
    Inherits VEConnector

#Region "Private Methods"

    ''' <summary>
    ''' Read host rating details from a PowerShell host object
    ''' </summary>
    Private Shared Function SetHostRatingHostDetails(hostPSObject As PSObject) As MSHVMHostRatingHostDetails
        ' Each property is looked up by its PowerShell name and passed, with the matching field of
        ' the new structure, to a Set…FromPSPropertyInfo helper chosen for the field's kind: Guid
        ' string, string, or string array.
        Dim hostProperties As PSMemberInfoCollection(Of PSPropertyInfo) = hostPSObject.Properties
        ' MyType is set at construction so the returned structure is tagged as host details before
        ' any field is filled.
        Dim vmHost_det As MSHVMHostRatingHostDetails = New MSHVMHostRatingHostDetails With {.MyType = VEStructureTypes.HostDetails}

        With vmHost_det
            SetGuidStringFromPSPropertyInfo(hostProperties.Item("ID"), .ID)
            SetStringFromPSPropertyInfo(hostProperties.Item("Name"), .Name)
            SetStringFromPSPropertyInfo(hostProperties.Item("OperatingSystem"), .OperatingSystem)
            SetStringFromPSPropertyInfo(hostProperties.Item("OverallStateString"), .OverallStateString)
            SetStringFromPSPropertyInfo(hostProperties.Item("VirtualizationPlatformDetail"), .VirtualizationPlatformDetail)
            SetStringFromPSPropertyInfo(hostProperties.Item("VirtualServerVersionState"), .VirtualServerVersionState)
            SetStringArrayFromPSPropertyInfo(hostProperties.Item("VMs"), .VMs)
            SetStringArrayFromPSPropertyInfo(hostProperties.Item("DiskVolumes"), .DiskVolumes)
            SetStringArrayFromPSPropertyInfo(hostProperties.Item("VMPaths"), .VMPaths)
        End With

        Return vmHost_det
    End Function

    ''' <summary>
    ''' Render a value as a single-quoted PowerShell string literal
    ''' </summary>
    Private Shared Function QuotePSLiteral(value As String) As String
        ' Nothing becomes '' instead of failing. Inside single quotes PowerShell expands no $
        ' variables, and the escaper doubles embedded single quotes, so it's becomes 'it''s' and
        ' the value cannot end the literal early.
        Return "'" & CodeGeneration.EscapeSingleQuotedStringContent(If(value, String.Empty)) & "'"
    End Function

#End Region

#Region "Generate PowerShell Parameters"

    ''' <summary>
    ''' Generate PowerShell parameters, don't include PassThru
    ''' </summary>
    Private Shared Function GeneratePSParams_SetSCVirtualCOMPort(comPort As MSHVirtualCOMPort, jobGroup As String, vmmServer As String) As String
        ' Nothing, not an empty string, signals that the input was unusable: a missing port or an
        ' empty jobGroup.
        Dim params As String = Nothing

        ' Here jobGroup is required. The floppy, DVD and network builders below treat it as
        ' optional.
        If comPort IsNot Nothing AndAlso Not String.IsNullOrEmpty(jobGroup) Then
            params = String.Empty

            If Not String.IsNullOrEmpty(vmmServer) Then
                ' VMMServer is added only when given, so the cmdlet is left to pick its own server
                ' otherwise.
                params += String.Format(" -{0} {1}", "VMMServer", QuotePSLiteral(vmmServer))
            End If
            params += String.Format(" -{0} {1}", "JobGroup", QuotePSLiteral(jobGroup))

            ' Exactly one attachment parameter is chosen by a case-insensitive match on
            ' Connection. A matching mode whose value is missing, such as "NamedPipe" with an
            ' empty NamedPipe, falls through to -NoAttach.
            If String.Equals(comPort.Connection, "NamedPipe", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(comPort.NamedPipe) Then
                params += String.Format(" -{0} {1}", "NamedPipe", QuotePSLiteral(comPort.NamedPipe))
            ElseIf String.Equals(comPort.Connection, "HostPort", StringComparison.InvariantCultureIgnoreCase) AndAlso comPort.VMHostCOMPort.HasValue Then
                ' The host port number is written unquoted so PowerShell binds it as a number.
                params += String.Format(" -{0} {1}", "VMHostCOMPort", comPort.VMHostCOMPort.Value)
                ' WaitForModem is emitted only for the HostPort branch, and only when it has a
                ' value. Nothing omits it so the cmdlet's own default applies.
                If comPort.WaitForModem.HasValue Then
                    If comPort.WaitForModem.Value Then
                        params += String.Format(" -{0} {1}", "WaitForModem", "$True")
                    Else
                        params += String.Format(" -{0} {1}", "WaitForModem", "$False")
                    End If
                End If
            ElseIf String.Equals(comPort.Connection, "TextFile", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(comPort.TextFile) Then
                params += String.Format(" -{0} {1}", "TextFile", QuotePSLiteral(comPort.TextFile))
            Else
                params += String.Format(" -{0}", "NoAttach")
            End If

            ' GuestPort is appended in every branch. With Connection "HostPort", VMHostCOMPort 1,
            ' PortNumber 2 and jobGroup "g", the result is " -JobGroup 'g' -VMHostCOMPort 1
            ' -GuestPort 2".
            params += String.Format(" -{0} {1}", "GuestPort", comPort.PortNumber)
        End If

        Return params
    End Function

    ''' <summary>
    ''' Generate PowerShell parameters, don't include PassThru
    ''' </summary>
    Private Shared Function GeneratePSParams_NewVirtualSCSIAdapter(scsiAdapter As MSHVirtualScsiAdapter, jobGroup As String, vmmServer As String) As String
        Dim params As String = Nothing

        ' Both the adapter and a non-empty jobGroup are required; otherwise Nothing is returned.
        If scsiAdapter IsNot Nothing AndAlso Not String.IsNullOrEmpty(jobGroup) Then
            params = String.Empty

            If Not String.IsNullOrEmpty(vmmServer) Then
                params += String.Format(" -{0} {1}", "VMMServer", QuotePSLiteral(vmmServer))
            End If
            params += String.Format(" -{0} {1}", "JobGroup", QuotePSLiteral(jobGroup))
            ' AdapterID is always the fixed value 7, whatever the adapter object holds.
            params += String.Format(" -{0} {1}", "AdapterID", "7")

            If Not String.IsNullOrEmpty(scsiAdapter.SCSIControllerType) Then
                params += String.Format(" -{0} {1}", "ScsiControllerType", QuotePSLiteral(scsiAdapter.SCSIControllerType))
            Else
                ' When no controller type is given, the bare word DefaultTypeNoType is passed.
                ' PowerShell's argument mode binds it as a string without quotes.
                params += String.Format(" -{0} {1}", "ScsiControllerType", "DefaultTypeNoType")
            End If

            ' GetValueOrDefault treats Nothing as False, so -ShareVirtualScsiAdapter is always
            ' emitted, as $False when unset.
            If scsiAdapter.Shared.GetValueOrDefault Then
                params += String.Format(" -{0} $True", "ShareVirtualScsiAdapter")
            Else
                params += String.Format(" -{0} $False", "ShareVirtualScsiAdapter")
            End If
        End If

        Return params
    End Function

    ''' <summary>
    ''' Generate PowerShell parameters, don't include PassThru + VirtualFloppyDisk instance
    ''' </summary>
    Private Shared Function GeneratePSParams_SetSCVirtualFloppyDrive(floppyDrive As MSHVirtualFloppyDrive, jobGroup As String, vmmServer As String, ByRef getFloppyDiskCmd As String) As String
        ' Only the drive is required. When it is Nothing the function returns Nothing and leaves
        ' getFloppyDiskCmd as the caller passed it.
        Dim params As String = Nothing

        If floppyDrive IsNot Nothing Then
            params = String.Empty

            If Not String.IsNullOrEmpty(vmmServer) Then
                params += String.Format(" -{0} {1}", "VMMServer", QuotePSLiteral(vmmServer))
            End If
            If Not String.IsNullOrEmpty(jobGroup) Then
                params += String.Format(" -{0} {1}", "JobGroup", QuotePSLiteral(jobGroup))
            End If

            ' A "None" connection, or a drive with no disk object or a disk with no ID, yields
            ' -NoMedia and clears the lookup command.
            If Not String.Equals(floppyDrive.Connection, "None", StringComparison.InvariantCultureIgnoreCase) AndAlso floppyDrive.VirtualFloppyDisk IsNot Nothing AndAlso Not String.IsNullOrEmpty(floppyDrive.VirtualFloppyDisk.ID) Then
                Dim db As MSHVirtualFloppyDisk = floppyDrive.VirtualFloppyDisk
                ' String.Format turns the doubled braces below into single ones, so the command
                ' reads like "$virtualFloppyDisk = Get-SCVirtualFloppyDisk -ID 'x' | Where-Object
                ' {$_.Name -eq 'n'}".
                getFloppyDiskCmd = String.Format("$virtualFloppyDisk = Get-SCVirtualFloppyDisk -{0} {1}", "ID", QuotePSLiteral(db.ID))
                If Not String.IsNullOrEmpty(db.Name) Then
                    ' The name filter narrows the ID lookup, so a disk whose name no longer
                    ' matches yields an empty $virtualFloppyDisk.
                    getFloppyDiskCmd += String.Format("| Where-Object {{$_.Name -eq {0}}}", QuotePSLiteral(db.Name))
                End If
                ' This refers to the variable assigned by getFloppyDiskCmd, so that command must
                ' run first.
                params += String.Format(" -{0} $virtualFloppyDisk", "VirtualFloppyDisk")
            Else
                getFloppyDiskCmd = Nothing
                params += String.Format(" -{0}", "NoMedia")
            End If
        End If

        Return params
    End Function

    ''' <summary>
    ''' Passed DVD drive properties, with or without iso image.
    ''' Generate PowerShell parameters, don't include PassThru + ISO instance
    ''' </summary>
    Private Shared Function GeneratePSParams_NewSCVirtualDVDDrive(dvdDrive As MSHVirtualDVDDrive, jobGroup As String, vmmServer As String, ByRef getISOCmd As String) As String
        Dim params As String = Nothing

        ' When dvdDrive is Nothing, both the return value and getISOCmd are left untouched.
        If dvdDrive IsNot Nothing Then
            params = String.Empty

            If Not String.IsNullOrEmpty(vmmServer) Then
                params += String.Format(" -{0} {1}", "VMMServer", QuotePSLiteral(vmmServer))
            End If

            If Not String.IsNullOrEmpty(jobGroup) Then
                params += String.Format(" -{0} {1}", "JobGroup", QuotePSLiteral(jobGroup))
            End If

            ' Bus and LUN are emitted only as a pair. If either one is missing, neither is
            ' written.
            If dvdDrive.Bus.HasValue AndAlso dvdDrive.Lun.HasValue Then
                params += String.Format(" -{0} {1}", "Bus", dvdDrive.Bus.Value)
                params += String.Format(" -{0} {1}", "LUN", dvdDrive.Lun.Value)
            End If

            ' Cleared before the branch so a value left over from an earlier call is not reused
            ' when no ISO is attached.
            getISOCmd = Nothing
            ' With Connection "ISOImage", ISOId "a" and ISO "b.iso", getISOCmd becomes "$iso =
            ' Get-SCISO -ID 'a'| Where-Object {$_.Name -eq 'b.iso'}" and the params gain " -ISO
            ' $iso".
            If String.Equals(dvdDrive.Connection, "ISOImage", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(dvdDrive.ISOId) Then
                getISOCmd = String.Format("$iso = Get-SCISO -ID {0}", QuotePSLiteral(dvdDrive.ISOId))
                If Not String.IsNullOrEmpty(dvdDrive.ISO) Then
                    getISOCmd += String.Format("| Where-Object {{$_.Name -eq {0}}}", QuotePSLiteral(dvdDrive.ISO))
                End If
                params += String.Format(" -{0} $iso", "ISO")
            ElseIf String.Equals(dvdDrive.Connection, "HostDrive", StringComparison.InvariantCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(dvdDrive.HostDrive) Then
                params += String.Format(" -{0} {1}", "VMHostDrive", QuotePSLiteral(dvdDrive.HostDrive))
            End If
        End If

        Return params
    End Function

    ''' <summary>
    ''' Passed NetworkAdapter object (VENetworkAdapter class), generate MSH params to create a VM network adapter
    ''' </summary>
    Private Shared Function GeneratePSParams_NewSCVirtualNetworkAdapter(networkAdapter As VENetworkAdapter, jobGroup As String, vmmServer As String, ByRef getVMNetworkCmd As String, ByRef getVMSubnetCmd As String) As String
        Dim params As String = Nothing

        If networkAdapter IsNot Nothing Then
            params = String.Empty

            If Not String.IsNullOrEmpty(vmmServer) Then
                params += String.Format(" -{0} {1}", "VMMServer", QuotePSLiteral(vmmServer))
            End If

            If Not String.IsNullOrEmpty(jobGroup) Then
                params += String.Format(" -{0} {1}", "JobGroup", QuotePSLiteral(jobGroup))
            End If

            If networkAdapter.UseManualMacAddress Then
                ' MACAddress is read through a DirectCast to NetworkAdapter. An instance of
                ' another type raises InvalidCastException here.
                If String.IsNullOrEmpty(DirectCast(networkAdapter, prileno.vVELogic.Networking.NetworkAdapter).MACAddress) Then
                    ' A manual MAC request with an empty address still emits the all-zero address,
                    ' double-quoted, with -MACAddressType Static.
                    params += String.Format(" -{0} ""00:00:00:00:00:00""", "MACAddress")
                Else
                    params += String.Format(" -{0} {1}", "MACAddress", QuotePSLiteral(DirectCast(networkAdapter, prileno.vVELogic.Networking.NetworkAdapter).MACAddress))
                End If
                params += String.Format(" -{0} Static", "MACAddressType")
            Else
                ' Without a manual MAC, only -MACAddressType Dynamic is passed and no address is
                ' written.
                params += String.Format(" -{0} Dynamic", "MACAddressType")
            End If

            ' VLanEnabled is always emitted, but VLanID only accompanies $True, so a stored VLanID
            ' is dropped when VLAN is off.
            If networkAdapter.VLanEnabled Then
                params += String.Format(" -{0} $True", "VLanEnabled")
                params += String.Format(" -{0} {1}", "VLanID", networkAdapter.VLanID)
            Else
                params += String.Format(" -{0} $False", "VLanEnabled")
            End If

            ' -Synthetic is a switch with no value. Any other controller type simply omits it.
            If networkAdapter.NetWorkControllerType = prileno.vVELogic.Networking.NetworkControllerTypes.Synthetic Then
                params += String.Format(" -{0}", "Synthetic")
            End If

            ' Each of these three nullable settings is tri-state: Nothing omits the parameter, and
            ' True or False writes it explicitly.
            If networkAdapter.VMNetworkOptimizationEnabled.HasValue Then
                If networkAdapter.VMNetworkOptimizationEnabled.Value Then
                    params += String.Format(" -{0} $True", "EnableVMNetworkOptimization")
                Else
                    params += String.Format(" -{0} $False", "EnableVMNetworkOptimization")
                End If
            End If
            If networkAdapter.MACAddressSpoofingEnabled.HasValue Then
                If networkAdapter.MACAddressSpoofingEnabled.Value Then
                    params += String.Format(" -{0} $True", "EnableMACAddressSpoofing")
                Else
                    params += String.Format(" -{0} $False", "EnableMACAddressSpoofing")
                End If
            End If
            If networkAdapter.GuestIPNetworkVirtualizationUpdatesEnabled.HasValue Then
                If networkAdapter.GuestIPNetworkVirtualizationUpdatesEnabled.Value Then
                    params += String.Format(" -{0} $True", "EnableGuestIPNetworkVirtualizationUpdates")
                Else
                    params += String.Format(" -{0} $False", "EnableGuestIPNetworkVirtualizationUpdates")
                End If
            End If

            ' An empty address type falls back to the bare word Dynamic. The same rule holds for
            ' IPv6 below.
            If Not String.IsNullOrEmpty(networkAdapter.IPv4AddressType) Then
                params += String.Format(" -{0} {1}", "IPv4AddressType", QuotePSLiteral(networkAdapter.IPv4AddressType))
            Else
                params += String.Format(" -{0} Dynamic", "IPv4AddressType")
            End If
            If Not String.IsNullOrEmpty(networkAdapter.IPv6AddressType) Then
                params += String.Format(" -{0} {1}", "IPv6AddressType", QuotePSLiteral(networkAdapter.IPv6AddressType))
            Else
                params += String.Format(" -{0} Dynamic", "IPv6AddressType")
            End If

            ' Both lookup commands are reset first so that a caller's earlier values never survive
            ' a call with a non-null adapter.
            getVMNetworkCmd = Nothing
            getVMSubnetCmd = Nothing
            ' Network and subnet are attached only when NetworkId is set. A subnet name without a
            ' network ID is ignored.
            If Not String.IsNullOrEmpty(networkAdapter.NetworkId) Then
                ' When a name is given, the network found by ID is also filtered by name.
                getVMNetworkCmd = String.Format("$vmNetwork = Get-SCVMNetwork -ID {0}", QuotePSLiteral(networkAdapter.NetworkId))
                If Not String.IsNullOrEmpty(networkAdapter.NetworkName) Then
                    getVMNetworkCmd += String.Format(" | Where-Object {{$_.Name -eq {0}}}", QuotePSLiteral(networkAdapter.NetworkName))
                End If
                params += String.Format(" -{0} $vmNetwork", "VMNetwork")

                If Not String.IsNullOrEmpty(networkAdapter.VMSubnetName) Then
                    ' The subnet is found by name, then kept only if its VMNetwork.ID equals the
                    ' same NetworkId. With names "s" and ID "n", the command is "$vmSubnet =
                    ' Get-SCVMSubnet -Name 's' | Where-Object {$_.VMNetwork.ID -eq 'n'}".
                    getVMSubnetCmd = String.Format("$vmSubnet = Get-SCVMSubnet -Name {0} | Where-Object {{$_.VMNetwork.ID -eq {1}}}", QuotePSLiteral(networkAdapter.VMSubnetName), QuotePSLiteral(networkAdapter.NetworkId))
                    params += String.Format(" -{0} $vmSubnet", "VMSubnet")
                End If
            End If
        End If

        Return params
    End Function

    ''' <summary>
    ''' Generate MSH parameters, don't include CPUType, CapabilityProfile and -PassThru
    ''' </summary>
    Private Shared Function GeneratePSParams_NewSCHardwareProfile(hardwareProfile As MSHHardwareProfile, newProfileName As String, newProfileDescription As String,
        jobGroup As String, vmmServer As String, ByRef getCPUTypeCmd As String, ByRef getCapabilityProfileCmd As String) As String
        Dim params As String = Nothing

        ' Both a profile and a new profile name are required; otherwise Nothing is returned.
        If hardwareProfile IsNot Nothing AndAlso Not String.IsNullOrEmpty(newProfileName) Then
            params = String.Empty

            If Not String.IsNullOrEmpty(vmmServer) Then
                params += String.Format(" -{0} {1}", "VMMServer", QuotePSLiteral(vmmServer))
            End If

            If Not String.IsNullOrEmpty(jobGroup) Then
                params += String.Format(" -{0} {1}", "JobGroup", QuotePSLiteral(jobGroup))
            End If

            params += String.Format(" -{0} {1}", "Name", QuotePSLiteral(newProfileName))
            ' newProfileDescription takes precedence. The profile's own Description is used
            ' further down only when this one is empty, so -Description appears at most once.
            If Not String.IsNullOrEmpty(newProfileDescription) Then
                params += String.Format(" -{0} {1}", "Description", QuotePSLiteral(newProfileDescription))
            End If

            ' getCPUTypeCmd is assigned only when CPUType is set. Otherwise it is left as the
            ' caller passed it, and -CPUType is not written.
            If Not String.IsNullOrEmpty(hardwareProfile.CPUType) Then
                getCPUTypeCmd = "$cpuType = Get-SCCPUType"
                If Not String.IsNullOrEmpty(vmmServer) Then
                    getCPUTypeCmd += String.Format(" -VMMServer {0}", QuotePSLiteral(vmmServer))
                End If
                ' All CPU types are fetched, then filtered by name, so the profile's CPUType must
                ' equal a type's Name exactly for $cpuType to be filled.
                getCPUTypeCmd += String.Format(" | Where-Object {{$_.Name -eq {0}}}", QuotePSLiteral(hardwareProfile.CPUType))
                params += String.Format(" -{0} $cpuType", "CPUType")
            End If

            ' The capability profile follows the same pattern as the CPU type: fetched from the
            ' optional server, filtered by name, and referenced as $capabilityProfile.
            If Not String.IsNullOrEmpty(hardwareProfile.CapabilityProfile) Then
                getCapabilityProfileCmd = "$capabilityProfile = Get-SCCapabilityProfile"
                If Not String.IsNullOrEmpty(vmmServer) Then
                    getCapabilityProfileCmd += String.Format(" -VMMServer {0}", QuotePSLiteral(vmmServer))
                End If
                getCapabilityProfileCmd += String.Format(" | Where-Object {{$_.Name -eq {0}}}", QuotePSLiteral(hardwareProfile.CapabilityProfile))
                params += String.Format(" -{0} $capabilityProfile", "CapabilityProfile")
            End If

            If hardwareProfile.BootOrder IsNot Nothing AndAlso hardwareProfile.BootOrder.Length > 0 Then
                Dim bootOrderDevices As String = Nothing
                ' Devices are joined into a comma-separated PowerShell array. A Nothing
                ' accumulator marks the first item, so {"CD", "Floppy"} becomes "'CD', 'Floppy'".
                For Each device As String In hardwareProfile.BootOrder
                    If bootOrderDevices IsNot Nothing Then
                        bootOrderDevices += String.Format(", {0}", QuotePSLiteral(device))
                    Else
                        bootOrderDevices = QuotePSLiteral(device)
                    End If
                Next
                params += String.Format(" -{0} {1}", "BootOrder", bootOrderDevices)
            End If

            If hardwareProfile.CPUCount.HasValue Then
                params += String.Format(" -{0} {1}", "CPUCount", hardwareProfile.CPUCount.Value)
            End If
            If hardwareProfile.ExpectedCPUUtilization.HasValue Then
                ' Several profile members map to differently named cmdlet parameters, for example
                ' ExpectedCPUUtilization to CPUExpectedUtilizationPercent, Memory to MemoryMB,
                ' DiskIO to DiskIops and NetworkUtilization to NetworkUtilizationMbps.
                params += String.Format(" -{0} {1}", "CPUExpectedUtilizationPercent", hardwareProfile.ExpectedCPUUtilization.Value)
            End If
            If hardwareProfile.LimitCPUForMigration.HasValue Then
                ' The "$" in the format plus Boolean.ToString gives "$True" or "$False", so a True
                ' value becomes " -CPULimitForMigration $True".
                params += String.Format(" -{0} ${1}", "CPULimitForMigration", hardwareProfile.LimitCPUForMigration.Value)
            End If
            If hardwareProfile.LimitCPUFunctionality.HasValue Then
                params += String.Format(" -{0} ${1}", "CPULimitFunctionality", hardwareProfile.LimitCPUFunctionality.Value)
            End If
            If hardwareProfile.CPUMax.HasValue Then
                params += String.Format(" -{0} {1}", "CPUMaximumPercent", hardwareProfile.CPUMax.Value)
            End If
            ' The per-virtual-NUMA-node limits here and below are written only when
            ' NumaIsolationRequired is True. When it is False or Nothing, stored limits are
            ' dropped.
            If hardwareProfile.NumaIsolationRequired.HasValue Then
                If hardwareProfile.NumaIsolationRequired.Value Then
                    If hardwareProfile.CPUPerVirtualNumaNodeMaximum.HasValue Then
                        params += String.Format(" -{0} {1}", "CPUPerVirtualNumaNodeMaximum", hardwareProfile.CPUPerVirtualNumaNodeMaximum.Value)
                    End If
                End If
            End If
            If hardwareProfile.RelativeWeight.HasValue Then
                params += String.Format(" -{0} {1}", "CPURelativeWeight", hardwareProfile.RelativeWeight.Value)
            End If
            If hardwareProfile.CPUReserve.HasValue Then
                params += String.Format(" -{0} {1}", "CPUReserve", hardwareProfile.CPUReserve.Value)
            End If

            ' This is the fallback for the description rule above. With newProfileDescription ""
            ' and a profile Description "d", the result gains " -Description 'd'".
            If String.IsNullOrEmpty(newProfileDescription) AndAlso Not String.IsNullOrEmpty(hardwareProfile.Description) Then
                params += String.Format(" -{0} {1}", "Description", QuotePSLiteral(hardwareProfile.Description))
            End If

            If hardwareProfile.DiskIO.HasValue Then
                params += String.Format(" -{0} {1}", "DiskIops", hardwareProfile.DiskIO.Value)
            End If
            If hardwareProfile.IsDRProtectionRequired.HasValue Then
                params += String.Format(" -{0} ${1}", "DRProtectionRequired", hardwareProfile.IsDRProtectionRequired.Value)
            End If
            If hardwareProfile.DynamicMemoryEnabled.HasValue Then
                params += String.Format(" -{0} ${1}", "DynamicMemoryEnabled", hardwareProfile.DynamicMemoryEnabled.Value)
            End If
            If hardwareProfile.DynamicMemoryBufferPercentage.HasValue Then
                params += String.Format(" -{0} {1}", "DynamicMemoryBufferPercentage", hardwareProfile.DynamicMemoryBufferPercentage.Value)
            End If
            If hardwareProfile.DynamicMemoryMaximumMB.HasValue Then
                params += String.Format(" -{0} {1}", "DynamicMemoryMaximumMB", hardwareProfile.DynamicMemoryMaximumMB.Value)
            End If
            If hardwareProfile.DynamicMemoryMinimumMB.HasValue Then
                params += String.Format(" -{0} {1}", "DynamicMemoryMinimumMB", hardwareProfile.DynamicMemoryMinimumMB.Value)
            End If

            If Not String.IsNullOrEmpty(hardwareProfile.FirstBootDevice) Then
                params += String.Format(" -{0} {1}", "FirstBootDevice", QuotePSLiteral(hardwareProfile.FirstBootDevice))
            End If

            If hardwareProfile.Generation.HasValue Then
                params += String.Format(" -{0} {1}", "Generation", hardwareProfile.Generation.Value)
            End If
            If hardwareProfile.HAVMPriority.HasValue Then
                params += String.Format(" -{0} {1}", "HAVMPriority", hardwareProfile.HAVMPriority.Value)
            End If
            If hardwareProfile.IsHighlyAvailable.HasValue Then
                params += String.Format(" -{0} ${1}", "HighlyAvailable", hardwareProfile.IsHighlyAvailable.Value)
            End If
            If hardwareProfile.Memory.HasValue Then
                params += String.Format(" -{0} {1}", "MemoryMB", hardwareProfile.Memory.Value)
            End If
            If hardwareProfile.NumaIsolationRequired.HasValue Then
                If hardwareProfile.NumaIsolationRequired.Value Then
                    If hardwareProfile.MemoryPerVirtualNumaNodeMaximumMB.HasValue Then
                        params += String.Format(" -{0} {1}", "MemoryPerVirtualNumaNodeMaximumMB", hardwareProfile.MemoryPerVirtualNumaNodeMaximumMB.Value)
                    End If
                End If
            End If
            If hardwareProfile.MemoryWeight.HasValue Then
                params += String.Format(" -{0} {1}", "MemoryWeight", hardwareProfile.MemoryWeight.Value)
            End If
            If hardwareProfile.MonitorMaximumCount.HasValue Then
                params += String.Format(" -{0} {1}", "MonitorMaximumCount", hardwareProfile.MonitorMaximumCount.Value)
            End If
            If Not String.IsNullOrEmpty(hardwareProfile.MonitorResolutionMaximum) Then
                ' The member MonitorResolutionMaximum is sent as MonitorMaximumResolution, quoted
                ' because it is text.
                params += String.Format(" -{0} {1}", "MonitorMaximumResolution", QuotePSLiteral(hardwareProfile.MonitorResolutionMaximum))
            End If

            If hardwareProfile.NetworkUtilization.HasValue Then
                params += String.Format(" -{0} {1}", "NetworkUtilizationMbps", hardwareProfile.NetworkUtilization.Value)
            End If
            ' NumaIsolationRequired itself is written whenever it has a value, including False,
            ' even though the NUMA limits depend on it being True.
            If hardwareProfile.NumaIsolationRequired.HasValue Then
                params += String.Format(" -{0} ${1}", "NumaIsolationRequired", hardwareProfile.NumaIsolationRequired.Value)
            End If
            If hardwareProfile.NumLockEnabled.HasValue Then
                params += String.Format(" -{0} ${1}", "NumLock", hardwareProfile.NumLockEnabled.Value)
            End If
            If hardwareProfile.RecoveryPointObjective.HasValue Then
                params += String.Format(" -{0} ${1}", "RecoveryPointObjective", hardwareProfile.RecoveryPointObjective.Value)
            End If
            If hardwareProfile.SecureBootEnabled.HasValue Then
                params += String.Format(" -{0} ${1}", "SecureBootEnabled", hardwareProfile.SecureBootEnabled.Value)
            End If
            If hardwareProfile.NumaIsolationRequired.HasValue Then
                If hardwareProfile.NumaIsolationRequired.Value Then
                    If hardwareProfile.VirtualNumaNodesPerSocketMaximum.HasValue Then
                        params += String.Format(" -{0} {1}", "VirtualNumaNodesPerSocketMaximum", hardwareProfile.VirtualNumaNodesPerSocketMaximum.Value)
                    End If
                End If
            End If
            If hardwareProfile.VirtualVideoAdapterEnabled.HasValue Then
                params += String.Format(" -{0} ${1}", "VirtualVideoAdapterEnabled", hardwareProfile.VirtualVideoAdapterEnabled.Value)
            End If

        End If

        ' For a profile with only Memory 2048 set and name "p", the result is " -Name 'p'
        ' -MemoryMB 2048", with no lookup commands assigned.
        Return params
    End Function

#End Region

End Class
