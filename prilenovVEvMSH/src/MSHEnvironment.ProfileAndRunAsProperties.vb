' Converts PowerShell objects that describe hardware profiles, guest OS profiles and Run As
' accounts into MSH model objects. Each property is looked up by name in the PSObject's property
' collection and copied through a typed SetXxxFromPSPropertyInfo helper. Each converter reads
' ObjectType first, which decides whether the object is accepted and which constructor is used. It
' returns Nothing for an unrecognised type, or for a standalone profile that lacks a Name or ID.
' Nested PowerShell objects go to their own converters, such as server connections, device lists,
' operating system, features, scripts and Run As accounts, the last handled by the function
' defined below. The functions are shared and hold no state of their own, so each call builds a
' new object graph.
Imports System.Management.Automation
Imports prileno.vVE.vMSH.MSHEnvironment

Partial Class MSHEnvironment
    Inherits VEConnector

#Region "Helper functions for deep cloning MSH Objects"

    ''' <summary>
    ''' Gets and sets the properties for a Hardware Profile Object
    ''' </summary>
    ''' <param name="hardwareProfilePSObject">PSObject of a Hardware Profile</param>
    ''' <returns>A Hardware Profile Object with all the properties set</returns>
    Private Shared Function SetHardwareProfileProperties(hardwareProfilePSObject As PSObject) As MSHHardwareProfile
        ' Properties is read once and reused for every lookup. Its name indexer gives Nothing for
        ' a name the object lacks, which is why the nested-object blocks below test IsNot Nothing
        ' before touching Value. A Nothing argument throws here.
        Dim propertyCollection As PSMemberInfoCollection(Of PSPropertyInfo) = hardwareProfilePSObject.Properties
        Dim hardwareProfile As MSHHardwareProfile = Nothing

        Dim hardwareProfileObjectType As String = Nothing
        ' ObjectType is read first because it picks the construction path. A standalone
        ' HardwareProfile needs its Name and ID for the constructor, while a profile embedded in a
        ' template or VM is built empty.
        SetStringFromPSPropertyInfo(propertyCollection("ObjectType"), hardwareProfileObjectType)

        ' The comparison ignores case under the invariant culture, so "hardwareprofile" and
        ' "HARDWAREPROFILE" both match. A missing ObjectType leaves the local as Nothing, which
        ' matches neither branch and falls to the final Else.
        If String.Equals(hardwareProfileObjectType, "HardwareProfile", StringComparison.InvariantCultureIgnoreCase) Then
            Dim hardwareProfileID As String = Nothing
            Dim hardwareProfileName As String = Nothing
            SetStringFromPSPropertyInfo(propertyCollection("Name"), hardwareProfileName)
            ' ID is read with the Guid variant of the helper, while Name is read as a plain
            ' string.
            SetGuidStringFromPSPropertyInfo(propertyCollection("ID"), hardwareProfileID)
            ' Both values must be present before construction. For example, a profile with Name
            ' "Small" but no ID returns Nothing, and the caller never sees a partially filled
            ' object.
            If String.IsNullOrEmpty(hardwareProfileID) OrElse String.IsNullOrEmpty(hardwareProfileName) Then
                Return Nothing
            End If

            hardwareProfile = New MSHHardwareProfile(hardwareProfileName, hardwareProfileID)
            ' Description is read only on this branch. Embedded profiles built by the
            ' parameterless constructor keep whatever Description that constructor gives them.
            SetStringFromPSPropertyInfo(propertyCollection("Description"), hardwareProfile.Description)
        ElseIf String.Equals(hardwareProfileObjectType, "Template", StringComparison.InvariantCultureIgnoreCase) OrElse String.Equals(hardwareProfileObjectType, "VM", StringComparison.InvariantCultureIgnoreCase) Then
            ' No Name, ID or Description is read on this branch, so an embedded profile with none
            ' of them still yields an object.
            hardwareProfile = New MSHHardwareProfile()
            ' These hardware profiles are part of a Template and not directly owned by the cloud 
            ' or a host, thus the lack of an ID or Name is expected. This else statement captures them
        Else
            ' Any other ObjectType, including none, returns here before a single hardware setting
            ' is copied.
            Return Nothing
        End If

        ' From here on hardwareProfile is never Nothing, because every branch that does not
        ' construct it has already returned. Each remaining scalar setting is copied with one
        ' helper call, and the helper is chosen to match the target's type: string, string array,
        ' nullable Byte, Integer, unsigned Integer or Boolean.
        SetStringArrayFromPSPropertyInfo(propertyCollection("BootOrder"), hardwareProfile.BootOrder)
        SetStringFromPSPropertyInfo(propertyCollection("CapabilityProfile"), hardwareProfile.CapabilityProfile)

        ' CPUCount and the two NUMA per-node limits use the nullable Byte helper, while CPUMax and
        ' CPUReserve use the nullable Integer one. If a target property's type changes, the
        ' matching helper has to be used here.
        SetNullableByteFromPSPropertyInfo(propertyCollection("CPUCount"), hardwareProfile.CPUCount)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("CPUMax"), hardwareProfile.CPUMax)

        SetNullableByteFromPSPropertyInfo(propertyCollection("CPUPerVirtualNumaNodeMaximum"),
            hardwareProfile.CPUPerVirtualNumaNodeMaximum)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("CPUReserve"), hardwareProfile.CPUReserve)

        SetStringFromPSPropertyInfo(propertyCollection("CPUType"), hardwareProfile.CPUType)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("DiskIO"), hardwareProfile.DiskIO)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("DynamicMemoryBufferPercentage"),
                                             hardwareProfile.DynamicMemoryBufferPercentage)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("DynamicMemoryEnabled"), hardwareProfile.DynamicMemoryEnabled)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("DynamicMemoryMaximumMB"), hardwareProfile.DynamicMemoryMaximumMB)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("DynamicMemoryMinimumMB"), hardwareProfile.DynamicMemoryMinimumMB)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("ExpectedCPUUtilization"), hardwareProfile.ExpectedCPUUtilization)

        SetStringFromPSPropertyInfo(propertyCollection("FirstBootDevice"), hardwareProfile.FirstBootDevice)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("Generation"), hardwareProfile.Generation)

        ' HAVMPriority is the only hardware setting read through the unsigned-integer helper.
        SetNullableUIntegerFromPSPropertyInfo(propertyCollection("HAVMPriority"), hardwareProfile.HAVMPriority)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("IsDRProtectionRequired"),
                                             hardwareProfile.IsDRProtectionRequired)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("IsHighlyAvailable"),
                                             hardwareProfile.IsHighlyAvailable)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("LimitCPUForMigration"),
                                             hardwareProfile.LimitCPUForMigration)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("LimitCPUFunctionality"),
                                             hardwareProfile.LimitCPUFunctionality)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("Memory"), hardwareProfile.Memory)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("MemoryPerVirtualNumaNodeMaximumMB"), hardwareProfile.MemoryPerVirtualNumaNodeMaximumMB)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("MemoryWeight"), hardwareProfile.MemoryWeight)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("MonitorMaximumCount"), hardwareProfile.MonitorMaximumCount)

        SetStringFromPSPropertyInfo(propertyCollection("MonitorResolutionMaximum"), hardwareProfile.MonitorResolutionMaximum)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("NetworkUtilization"), hardwareProfile.NetworkUtilization)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("NumaIsolationRequired"),
                                             hardwareProfile.NumaIsolationRequired)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("NumLockEnabled"), hardwareProfile.NumLockEnabled)

        SetStringFromPSPropertyInfo(propertyCollection("Owner"), hardwareProfile.Owner)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("RecoveryPointObjective"), hardwareProfile.RecoveryPointObjective)

        SetNullableIntegerFromPSPropertyInfo(propertyCollection("RelativeWeight"), hardwareProfile.RelativeWeight)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("SecureBootEnabled"),
                                             hardwareProfile.SecureBootEnabled)

        ' The server connection is a nested PowerShell object, so it is converted only when the
        ' value really is a PSObject. Otherwise ServerConnection keeps whatever the constructor
        ' gave it rather than being cleared.
        If propertyCollection("ServerConnection") IsNot Nothing AndAlso TypeOf propertyCollection("ServerConnection").Value Is PSObject Then
            Dim serverConnectionPSObject As PSObject = DirectCast(propertyCollection("ServerConnection").Value, PSObject)
            hardwareProfile.ServerConnection = SetVMMServerProperties(serverConnectionPSObject)
        End If

        SetStringFromPSPropertyInfo(propertyCollection("UserRole"), hardwareProfile.UserRole)

        ' UserRoleID goes through the Guid helper, the same way ID does above.
        SetGuidStringFromPSPropertyInfo(propertyCollection("UserRoleID"), hardwareProfile.UserRoleID)

        SetNullableByteFromPSPropertyInfo(propertyCollection("VirtualNumaNodesPerSocketMaximum"),
            hardwareProfile.VirtualNumaNodesPerSocketMaximum)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("VirtualVideoAdapterEnabled"),
                                             hardwareProfile.VirtualVideoAdapterEnabled)

        SetStringFromPSPropertyInfo(propertyCollection("VMMServer"), hardwareProfile.VMMServer)

        ' A device collection is walked only when the value wraps an ArrayList. Any other base
        ' type, or a missing property, leaves VirtualCOMPorts exactly as the constructor left it.
        If propertyCollection("VirtualCOMPorts") IsNot Nothing AndAlso TypeOf propertyCollection("VirtualCOMPorts").Value Is PSObject Then
            Dim virtualCOMPortsPSObject As PSObject = DirectCast(propertyCollection("VirtualCOMPorts").Value, PSObject)

            If TypeOf virtualCOMPortsPSObject.BaseObject Is ArrayList Then
                Dim virtualCOMPortsArrayList As ArrayList = DirectCast(virtualCOMPortsPSObject.BaseObject, ArrayList)

                ' Elements are filtered twice: entries that are not PSObjects are skipped, and
                ' converter results of Nothing are dropped. For example, an ArrayList holding two
                ' PSObjects and one plain string, where one PSObject fails conversion, adds
                ' exactly one port.
                For Each virtualComPortObject As Object In virtualCOMPortsArrayList
                    If TypeOf virtualComPortObject Is PSObject Then
                        Dim comPort As MSHVirtualCOMPort = SetVirtualCOMPortProperties(DirectCast(virtualComPortObject, PSObject))
                        If comPort IsNot Nothing Then hardwareProfile.VirtualCOMPorts.Add(comPort)
                    End If
                Next
            End If
        End If

        ' SCSI adapters follow the same ArrayList pattern as the COM ports, skipping non-PSObject
        ' entries and Nothing results in the same way.
        If propertyCollection("VirtualSCSIAdapters") IsNot Nothing AndAlso TypeOf propertyCollection("VirtualSCSIAdapters").Value Is PSObject Then
            Dim virtualSCSIAdaptersPSObject As PSObject = DirectCast(propertyCollection("VirtualSCSIAdapters").Value, PSObject)

            If TypeOf virtualSCSIAdaptersPSObject.BaseObject Is ArrayList Then
                Dim virtualScsiAdaptersArrayList As ArrayList = DirectCast(virtualSCSIAdaptersPSObject.BaseObject, ArrayList)

                For Each virtualScsiAdapterObject As Object In virtualScsiAdaptersArrayList
                    If TypeOf virtualScsiAdapterObject Is PSObject Then
                        Dim scsiAdapter As MSHVirtualScsiAdapter = SetVirtualSCSIAdapterProperties(DirectCast(virtualScsiAdapterObject, PSObject))
                        If scsiAdapter IsNot Nothing Then hardwareProfile.VirtualSCSIAdapters.Add(scsiAdapter)
                    End If
                Next
            End If
        End If

        ' DVD drives repeat the pattern once more. For Each walks the ArrayList by index, so
        ' drives are appended in the source order.
        If propertyCollection("VirtualDVDDrives") IsNot Nothing AndAlso TypeOf propertyCollection("VirtualDVDDrives").Value Is PSObject Then
            Dim virtualDVDDrivesPSObject As PSObject = DirectCast(propertyCollection("VirtualDVDDrives").Value, PSObject)

            If TypeOf virtualDVDDrivesPSObject.BaseObject Is ArrayList Then
                Dim virtualDVDDrivesArrayList As ArrayList = DirectCast(virtualDVDDrivesPSObject.BaseObject, ArrayList)

                For Each virtualDVDDriveObject As Object In virtualDVDDrivesArrayList
                    If TypeOf virtualDVDDriveObject Is PSObject Then
                        Dim dvdDrive As MSHVirtualDVDDrive = SetVirtualDVDDriveProperties(DirectCast(virtualDVDDriveObject, PSObject))
                        If dvdDrive IsNot Nothing Then hardwareProfile.VirtualDVDDrives.Add(dvdDrive)
                    End If
                Next
            End If
        End If

        ' The virtual floppy disk is a property of the virtual floppy drive, so we're grabbing it in advance 
        ' to pass into the SetVirtualFloppyDriveProperties() function
        Dim floppyDiskPSObject As PSObject = Nothing
        ' floppyDiskPSObject stays Nothing when the disk property is missing or is not a PSObject,
        ' and the drive converter is then called with Nothing for it.
        If propertyCollection("VirtualFloppyDisk") IsNot Nothing AndAlso TypeOf propertyCollection("VirtualFloppyDisk").Value Is PSObject Then
            floppyDiskPSObject = DirectCast(propertyCollection("VirtualFloppyDisk").Value, PSObject)
        End If

        If propertyCollection("VirtualFloppyDrive") IsNot Nothing AndAlso TypeOf propertyCollection("VirtualFloppyDrive").Value Is PSObject Then
            Dim floppyDrive As MSHVirtualFloppyDrive = SetVirtualFloppyDriveProperties(DirectCast(propertyCollection("VirtualFloppyDrive").Value, PSObject), floppyDiskPSObject)
            ' A Nothing result leaves VirtualFloppyDrive untouched. This differs from the Run As
            ' account assignments in the guest OS converter, which overwrite their property with
            ' whatever comes back.
            If floppyDrive IsNot Nothing Then hardwareProfile.VirtualFloppyDrive = floppyDrive
        End If

        ' Execution reaches here only for an accepted ObjectType, so the result is never Nothing
        ' on this path. Callers can treat Nothing as meaning rejection.
        Return hardwareProfile
    End Function


    ''' <summary>
    ''' Gets and sets the properties for a Guest OS Profile Object
    ''' </summary>
    ''' <param name="guestOSProfilePSObject">PSObject of a Guest OS Profile</param>
    ''' <returns>A GuestOSProfile Object with all the properties set</returns>
    Private Shared Function SetGuestOSProfileProperties(guestOSProfilePSObject As PSObject) As MSHGuestOSProfile
        ' Same shape as the hardware converter: ObjectType decides acceptance, then each guest OS
        ' setting is copied through the typed helpers. A Nothing argument throws here.
        Dim propertyCollection As PSMemberInfoCollection(Of PSPropertyInfo) = guestOSProfilePSObject.Properties

        Dim guestOSProfile As MSHGuestOSProfile = Nothing
        Dim guestOSProfileObjectType As String = Nothing
        SetStringFromPSPropertyInfo(propertyCollection("ObjectType"), guestOSProfileObjectType)

        ' This String.Equals overload compares ordinally and is case-sensitive, unlike the
        ' hardware check. So an ObjectType of "guestosprofile" or "template" returns Nothing, and
        ' there is no VM branch here at all.
        If String.Equals(guestOSProfileObjectType, "GuestOSProfile") Then
            Dim guestOSProfileID As String = Nothing
            Dim guestOSProfileName As String = Nothing
            SetStringFromPSPropertyInfo(propertyCollection("Name"), guestOSProfileName)
            SetGuidStringFromPSPropertyInfo(propertyCollection("ID"), guestOSProfileID)
            ' As with hardware profiles, a standalone profile missing either ID or Name yields
            ' Nothing rather than a partly filled object.
            If String.IsNullOrEmpty(guestOSProfileID) OrElse String.IsNullOrEmpty(guestOSProfileName) Then
                Return Nothing
            End If

            guestOSProfile = New MSHGuestOSProfile(guestOSProfileName, guestOSProfileID)
            SetStringFromPSPropertyInfo(propertyCollection("Description"), guestOSProfile.Description)
        ElseIf String.Equals(guestOSProfileObjectType, "Template") Then
            ' These guest OS profiles are part of a Template and not directly owned by the cloud 
            ' or a host, thus the lack of an ID or Name is expected. This else statement captures them
            guestOSProfile = New MSHGuestOSProfile()
        Else
            ' Any other ObjectType returns before guestOSProfile is used, which is what lets the
            ' property copies below dereference it without a check.
            Return Nothing
        End If


        SetStringFromPSPropertyInfo(propertyCollection("Admin"), guestOSProfile.Admin)

        ' Only a has-value flag is copied for the admin password, not any password text. The
        ' domain admin password is handled the same way further down.
        SetNullableBooleanFromPSPropertyInfo(propertyCollection("AdminPasswordHasValue"),
                                             guestOSProfile.AdminPasswordHasValue)

        ' The result of SetRunAsAccountProperties is assigned without a check. If that converter
        ' rejects the object (wrong type, or no Name or ID), AdminPasswordRunAsAccount becomes
        ' Nothing rather than keeping its earlier value.
        If propertyCollection("AdminPasswordRunAsAccount") IsNot Nothing AndAlso TypeOf propertyCollection("AdminPasswordRunAsAccount").Value Is PSObject Then
            Dim adminPWRunAsAccount As MSHRunAsAccount = SetRunAsAccountProperties(DirectCast(propertyCollection("AdminPasswordRunAsAccount").Value, PSObject))
            guestOSProfile.AdminPasswordRunAsAccount = adminPWRunAsAccount
        End If

        ' AutoLogonCount is the only guest OS setting read through the unsigned-integer helper.
        SetNullableUIntegerFromPSPropertyInfo(propertyCollection("AutoLogonCount"), guestOSProfile.AutoLogonCount)

        ' AutoLogonCredential is also converted as a Run As account and is overwritten with
        ' Nothing in the same way when that converter rejects it.
        If propertyCollection("AutoLogonCredential") IsNot Nothing AndAlso TypeOf propertyCollection("AutoLogonCredential").Value Is PSObject Then
            Dim autoLogonCredRunAsAcct As MSHRunAsAccount = SetRunAsAccountProperties(DirectCast(propertyCollection("AutoLogonCredential").Value, PSObject))
            guestOSProfile.AutoLogonCredential = autoLogonCredRunAsAcct
        End If

        SetStringFromPSPropertyInfo(propertyCollection("ComputerName"), guestOSProfile.ComputerName)

        SetStringFromPSPropertyInfo(propertyCollection("DNSDomainName"), guestOSProfile.DNSDomainName)

        SetStringFromPSPropertyInfo(propertyCollection("DomainAdmin"), guestOSProfile.DomainAdmin)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("DomainAdminPasswordHasValue"),
                                             guestOSProfile.DomainAdminPasswordHasValue)

        SetStringFromPSPropertyInfo(propertyCollection("DomainJoinOrganizationalUnit"),
                                    guestOSProfile.DomainJoinOrganizationalUnit)

        SetStringFromPSPropertyInfo(propertyCollection("FullName"), guestOSProfile.FullName)

        ' GuiRunOnceCommands is the only string-array setting in the guest OS profile.
        SetStringArrayFromPSPropertyInfo(propertyCollection("GuiRunOnceCommands"), guestOSProfile.GuiRunOnceCommands)

        SetStringFromPSPropertyInfo(propertyCollection("JoinDomain"), guestOSProfile.JoinDomain)

        ' The third Run As account, again assigned without a Nothing check.
        If propertyCollection("JoinDomainRunAsAccount") IsNot Nothing AndAlso TypeOf propertyCollection("JoinDomainRunAsAccount").Value Is PSObject Then
            Dim joinDomainRunAsAccount As MSHRunAsAccount = SetRunAsAccountProperties(DirectCast(propertyCollection("JoinDomainRunAsAccount").Value, PSObject))
            guestOSProfile.JoinDomainRunAsAccount = joinDomainRunAsAccount
        End If

        SetStringFromPSPropertyInfo(propertyCollection("JoinWorkgroup"), guestOSProfile.JoinWorkgroup)

        SetStringFromPSPropertyInfo(propertyCollection("KeyFile"), guestOSProfile.KeyFile)

        SetStringFromPSPropertyInfo(propertyCollection("KeyString"), guestOSProfile.KeyString)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("MergeAnswerFile"), guestOSProfile.MergeAnswerFile)

        ' OperatingSystem takes whatever SetOperatingSystemProperties returns, again with no
        ' Nothing check.
        If propertyCollection("OperatingSystem") IsNot Nothing AndAlso TypeOf propertyCollection("OperatingSystem").Value Is PSObject Then
            Dim operatingSystemPSObject As PSObject = DirectCast(propertyCollection("OperatingSystem").Value, PSObject)
            Dim operatingSystem As MSHOperatingSystem = SetOperatingSystemProperties(operatingSystemPSObject)
            guestOSProfile.OperatingSystem = operatingSystem
        End If

        SetStringFromPSPropertyInfo(propertyCollection("OrgName"), guestOSProfile.OrgName)

        SetNullableBooleanFromPSPropertyInfo(propertyCollection("ProductKeyHasValue"), guestOSProfile.ProductKeyHasValue)

        If propertyCollection("ServerConnection") IsNot Nothing AndAlso TypeOf propertyCollection("ServerConnection").Value Is PSObject Then
            Dim serverConnectionPSObject As PSObject = DirectCast(propertyCollection("ServerConnection").Value, PSObject)
            guestOSProfile.ServerConnection = SetVMMServerProperties(serverConnectionPSObject)
        End If

        ' ServerFeatures uses the same walk as the hardware device lists. Only an ArrayList base
        ' object is enumerated, non-PSObject elements are skipped, and converter results of
        ' Nothing are not added.
        If propertyCollection("ServerFeatures") IsNot Nothing AndAlso TypeOf propertyCollection("ServerFeatures").Value Is PSObject Then
            Dim serverFeaturesPSObject As PSObject = DirectCast(propertyCollection("ServerFeatures").Value, PSObject)

            If TypeOf serverFeaturesPSObject.BaseObject Is ArrayList Then
                Dim serverFeaturesArrayList As ArrayList = DirectCast(serverFeaturesPSObject.BaseObject, ArrayList)

                For Each serverFeatureObject As Object In serverFeaturesArrayList
                    If TypeOf serverFeatureObject Is PSObject Then
                        Dim serverFeature As MSHServerFeature = SetServerFeatureProperties(DirectCast(serverFeatureObject, PSObject))

                        If serverFeature IsNot Nothing Then
                            guestOSProfile.ServerFeatures.Add(serverFeature)
                        End If
                    End If
                Next
            End If
        End If

        ' SysprepScript takes the converter's result directly, so a rejected script leaves the
        ' property as Nothing.
        If propertyCollection("SysprepScript") IsNot Nothing AndAlso TypeOf propertyCollection("SysprepScript").Value Is PSObject Then
            Dim sysprepScript As MSHScript = SetScriptProperties(DirectCast(propertyCollection("SysprepScript").Value, PSObject))
            guestOSProfile.SysprepScript = sysprepScript
        End If

        ' TimeZone is copied as a nullable Integer, not as a name string.
        SetNullableIntegerFromPSPropertyInfo(propertyCollection("TimeZone"), guestOSProfile.TimeZone)

        ' UnattendSettings is the only property copied through the Hashtable helper.
        SetHashtableFromPSPropertyInfo(propertyCollection("UnattendSettings"), guestOSProfile.UnattendSettings)

        SetStringFromPSPropertyInfo(propertyCollection("UserRole"), guestOSProfile.UserRole)

        SetGuidStringFromPSPropertyInfo(propertyCollection("UserRoleID"), guestOSProfile.UserRoleID)

        ' Like the hardware converter, this returns a non-Nothing profile on every path that gets
        ' past the ObjectType check.
        Return guestOSProfile
    End Function

    ''' <summary>
    ''' Gets and sets the properties for a Run As Account Object
    ''' </summary>
    ''' <param name="runAsAccountPSObject">PSObject of a Run As Account</param>
    ''' <returns>A Run As Account Object with all the properties set</returns>
    Private Shared Function SetRunAsAccountProperties(runAsAccountPSObject As PSObject) As MSHRunAsAccount
        ' Callers above pass only values already confirmed to be PSObjects, but a Nothing argument
        ' would throw here.
        Dim propertyCollection As PSMemberInfoCollection(Of PSPropertyInfo) = runAsAccountPSObject.Properties

        Dim runAsAccountObjectType As String = Nothing
        Dim runAsAccountID As String = Nothing
        Dim runAsAccountName As String = Nothing

        ' ObjectType, Name and ID are all read up front so that one combined test can reject the
        ' object.
        SetStringFromPSPropertyInfo(propertyCollection("ObjectType"), runAsAccountObjectType)
        SetStringFromPSPropertyInfo(propertyCollection("Name"), runAsAccountName)
        SetGuidStringFromPSPropertyInfo(propertyCollection("ID"), runAsAccountID)
        ' OrElse short-circuits, so the first failing condition returns Nothing. For example,
        ' ObjectType "runasaccount" with Name "svc" and an ID passes because case is ignored,
        ' while the same object without an ID is rejected. Unlike the profiles, there is no
        ' fallback branch that builds an unnamed account.
        If Not String.Equals(runAsAccountObjectType, "RunAsAccount", StringComparison.InvariantCultureIgnoreCase) OrElse String.IsNullOrEmpty(runAsAccountID) OrElse String.IsNullOrEmpty(runAsAccountName) Then
            Return Nothing
        End If

        ' Name and ID go into the constructor, and every other field is optional and copied
        ' afterwards.
        Dim runAsAccount As New MSHRunAsAccount(runAsAccountName, runAsAccountID)

        SetStringFromPSPropertyInfo(propertyCollection("Description"), runAsAccount.Description)

        SetStringFromPSPropertyInfo(propertyCollection("Domain"), runAsAccount.Domain)

        ' IsBuiltIn is the only Boolean setting on the account and stays nullable when the source
        ' lacks it.
        SetNullableBooleanFromPSPropertyInfo(propertyCollection("IsBuiltIn"), runAsAccount.IsBuiltIn)

        SetStringFromPSPropertyInfo(propertyCollection("UserName"), runAsAccount.UserName)

        SetStringFromPSPropertyInfo(propertyCollection("UserRole"), runAsAccount.UserRole)

        ' The target property is spelled UserRoleId here, though it is read with the same Guid
        ' helper as the profiles' UserRoleID.
        SetGuidStringFromPSPropertyInfo(propertyCollection("UserRoleID"), runAsAccount.UserRoleId)

        ' Reached only after all three identity checks pass, so the account returned here always
        ' carries a Name and an ID.
        Return runAsAccount
    End Function

#End Region

End Class
