' Turns a collection of PowerShell objects describing virtual networks, logical networks and VM
' networks into VEStructureItem trees for the connector. SetHostNetworkProperties makes one pass
' over the input. It dispatches on each object's ObjectType and links each item to items of other
' kinds already seen, so the input order decides which links form. Logical network definitions and
' VM subnets are parsed by helper functions that share SetSubnetVLanProperties for VLAN entries. A
' second pass turns the kept VM networks into structure items, attaching either the logical
' network with its flattened VLANs or the VM subnets, depending on the isolation type.
Imports System.Collections.ObjectModel
Imports System.Management.Automation
Imports prileno.vVE

Partial Public Class MSHEnvironment
    Inherits VEConnector

#Region "Private subs and functions"

#Region "Set network properties"
    ''' <summary>
    ''' Creates VM network structure items from the network objects collected from hosts.
    ''' </summary>
    Private Shared Function SetHostNetworkProperties(ByVal vmNetworkPSObjects As Collection(Of PSObject)) As List(Of VEStructureItem)
        ' A Nothing input returns Nothing rather than an empty list, so callers must handle both;
        ' an empty collection yields an empty list.
        If IsNothing(vmNetworkPSObjects) Then Return Nothing
        ' These lists live for the whole call, and later cases search the earlier lists. A logical
        ' network can only link to virtual networks that came before it, and a VM network can only
        ' reuse logical networks that came before it.
        Dim virtualNetworks As New List(Of MSHVirtualNetwork)
        Dim logicalNetworks As New List(Of MSHLogicalNetwork)
        Dim vmNetworks As New List(Of MSHVMNetwork)

        For Each vmNetworkPSObject As PSObject In vmNetworkPSObjects
            Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = vmNetworkPSObject.Properties
            Dim objectName As String = Nothing
            ' A missing Name, ID or ObjectType leaves the matching variable as Nothing; an object
            ' with no ObjectType falls to Case Else and is dropped.
            If properties("Name") IsNot Nothing Then
                objectName = properties("Name").Value.ToString
            End If
            Dim objectID As String = Nothing
            If properties("ID") IsNot Nothing Then
                objectID = properties("ID").Value.ToString
            End If

            Dim objectType As String = Nothing
            If properties("ObjectType") IsNot Nothing Then
                objectType = properties("ObjectType").Value.ToString
            End If

            ' Dispatch is by exact, case-sensitive match of the ObjectType string; any other type,
            ' including a case variant, is ignored.
            Select Case objectType

                Case "VirtualNetwork"
                    ' Virtual networks are only collected here; they reach the output only through
                    ' a logical network that names them.
                    Dim virtualNetwork As New MSHVirtualNetwork(objectName, objectID)
                    SetNullableBooleanFromPSPropertyInfo(properties("BoundToVMHost"), virtualNetwork.BoundToVMHost)
                    SetStringFromPSPropertyInfo(properties("Description"), virtualNetwork.Description)
                    SetNullableBooleanFromPSPropertyInfo(properties("HighlyAvailable"), virtualNetwork.HighlyAvailable)
                    SetNullableUShortFromPSPropertyInfo(properties("HostBoundVlanId"), virtualNetwork.HostBoundVlanId)
                    SetNullableBooleanFromPSPropertyInfo(properties("IsFullyCached"), virtualNetwork.IsFullyCached)
                    SetNullableBooleanFromPSPropertyInfo(properties("IsViewOnly"), virtualNetwork.IsViewOnly)
                    ' LogicalNetworks holds the logical network names this virtual network is
                    ' bound to; the LogicalNetwork case below matches against these entries.
                    SetStringArrayFromPSPropertyInfo(properties("LogicalNetworks"), virtualNetwork.LogicalNetworks)
                    SetStringFromPSPropertyInfo(properties("LogicalSwitch"), virtualNetwork.LogicalSwitch)
                    SetStringArrayFromPSPropertyInfo(properties("LogicalSwitchComplianceErrors"), virtualNetwork.LogicalSwitchComplianceErrors)
                    SetStringFromPSPropertyInfo(properties("LogicalSwitchComplianceStatus"), virtualNetwork.LogicalSwitchComplianceStatus)
                    SetNullableBooleanFromPSPropertyInfo(properties("MarkedForDeletion"), virtualNetwork.MarkedForDeletion)
                    SetNullableBooleanFromPSPropertyInfo(properties("NetworkOptimizationAvailable"), virtualNetwork.NetworkOptimizationAvailable)
                    SetNullableBooleanFromPSPropertyInfo(properties("NetworkOptimizationCapable"), virtualNetwork.NetworkOptimizationCapable)
                    SetStringFromPSPropertyInfo(properties("ServerConnection"), virtualNetwork.ServerConnection)
                    SetStringFromPSPropertyInfo(properties("VMHost"), virtualNetwork.VMHost)
                    SetStringFromPSPropertyInfo(properties("VMHostID"), virtualNetwork.VMHostID)
                    SetStringArrayFromPSPropertyInfo(properties("VMHostNetworkAdapters"), virtualNetwork.VMHostNetworkAdapters)
                    SetStringArrayFromPSPropertyInfo(properties("VMwarePortGroups"), virtualNetwork.VMwarePortGroups)
                    virtualNetworks.Add(virtualNetwork)

                Case "LogicalNetwork"
                    Dim logicalNetwork As New MSHLogicalNetwork(objectName, objectID)
                    SetBooleanFromPSPropertyInfo(properties("NetworkVirtualizationEnabled"), logicalNetwork.NetworkVirtualizationEnabled)
                    SetBooleanFromPSPropertyInfo(properties("IsLogicalNetworkDefinitionIsolated"), logicalNetwork.IsLogicalNetworkDefinitionIsolated)

                    ' LogicalNetDefs may arrive as one wrapped object or as a wrapped ArrayList,
                    ' and both shapes feed AddLogicalNetworkDefintionProperties. Its Boolean
                    ' result is not used, so entries of another ObjectType are dropped without
                    ' notice.
                    If properties("LogicalNetDefs") IsNot Nothing AndAlso TypeOf properties("LogicalNetDefs").Value Is System.Management.Automation.PSObject Then
                        Dim logicalNetDefsPSObject As PSObject = CType(properties("LogicalNetDefs").Value, PSObject)
                        Dim logicalNetDefsValue As Object = logicalNetDefsPSObject.BaseObject
                        If TypeOf logicalNetDefsValue Is ArrayList Then
                            Dim logicalNetDefsArray As ArrayList = CType(logicalNetDefsValue, ArrayList)
                            ' Entries of the list that are not PSObject are skipped.
                            For Each logicalNetDefs As Object In logicalNetDefsArray
                                If TypeOf logicalNetDefs Is System.Management.Automation.PSObject Then
                                    AddLogicalNetworkDefintionProperties(CType(logicalNetDefs, PSObject), logicalNetwork)
                                End If
                            Next
                        Else
                            AddLogicalNetworkDefintionProperties(logicalNetDefsPSObject, logicalNetwork)
                        End If
                    End If

                    ' Links the logical network to a virtual network whose LogicalNetworks lists
                    ' its name, compared case-sensitively. The loop does not stop at a match, so
                    ' with several candidates the last one in input order wins. Virtual networks
                    ' that appear later in the input are never considered.
                    For Each vn As MSHVirtualNetwork In virtualNetworks
                        If vn.LogicalNetworks IsNot Nothing AndAlso vn.LogicalNetworks.Length > 0 Then
                            For Each virtualNetworkName As String In vn.LogicalNetworks
                                If String.Equals(virtualNetworkName, logicalNetwork.Name) Then
                                    logicalNetwork.VirtualNetwork = vn
                                End If
                            Next
                        End If
                    Next
                    ' Added after linking so that VM networks later in the input can find it by
                    ' ID; its definitions come only from this object's own LogicalNetDefs.
                    logicalNetworks.Add(logicalNetwork)

                Case "VMNetwork"
                    Dim vmNetwork As New MSHVMNetwork(objectName, objectID)

                    ' VM Network IsolationType
                    Dim vmNetworkIsolationTypeString As String = Nothing
                    ' An empty or absent IsolationType leaves vmNetwork.IsolationType untouched,
                    ' and that value then decides both the keep test below and the branch taken in
                    ' the second pass.
                    SetStringFromPSPropertyInfo(properties("IsolationType"), vmNetworkIsolationTypeString)
                    If Not String.IsNullOrEmpty(vmNetworkIsolationTypeString) Then
                        vmNetwork.IsolationType = MSHVMNetwork.GetVmNetworkIsolationType(vmNetworkIsolationTypeString)
                    End If

                    SetBooleanFromPSPropertyInfo(properties("IsPrivateVlan"), vmNetwork.IsPrivateVLan)

                    ' Logical network
                    If properties("LogicalNetwork") IsNot Nothing AndAlso TypeOf properties("LogicalNetwork").Value Is System.Management.Automation.PSObject Then
                        ' Only ID, Name and the two flags are read from the nested logical network
                        ' object; the ID is read through SetGuidStringFromPSPropertyInfo and
                        ' compared as a plain string with =.
                        Dim logicalNetworkPSObjectProperties As PSMemberInfoCollection(Of PSPropertyInfo) = CType(properties("LogicalNetwork").Value, PSObject).Properties
                        Dim logicalNetworkId As String = Nothing
                        SetGuidStringFromPSPropertyInfo(logicalNetworkPSObjectProperties("ID"), logicalNetworkId)
                        ' Without an ID the VM network gets no logical network, so the external
                        ' on-premises branch later adds no logical network item for it.
                        If Not String.IsNullOrEmpty(logicalNetworkId) Then
                            ' Check if logical network with ID exists in list
                            For Each logicalNetworkExisting As MSHLogicalNetwork In logicalNetworks
                                ' The first earlier logical network with an equal ID string is
                                ' shared by reference, so its definitions and virtual network link
                                ' come along with it.
                                If logicalNetworkExisting.ID = logicalNetworkId Then
                                    vmNetwork.LogicalNetwork = logicalNetworkExisting
                                    Exit For
                                End If
                            Next

                            ' If found in list, add here. Otherwise add from here
                            If vmNetwork.LogicalNetwork Is Nothing Then
                                ' The fallback object built from the nested data is given no
                                ' definitions and no virtual network here. As a result, such a VM
                                ' network gets no VirtualNetworkName, and its logical network item
                                ' gets no SubnetVLans from definitions.
                                Dim logicalNetwork As New MSHLogicalNetwork
                                logicalNetwork.ID = logicalNetworkId
                                SetStringFromPSPropertyInfo(logicalNetworkPSObjectProperties("Name"), logicalNetwork.Name)
                                SetBooleanFromPSPropertyInfo(logicalNetworkPSObjectProperties("NetworkVirtualizationEnabled"), logicalNetwork.NetworkVirtualizationEnabled)
                                SetBooleanFromPSPropertyInfo(logicalNetworkPSObjectProperties("IsLogicalNetworkDefinitionIsolated"), logicalNetwork.IsLogicalNetworkDefinitionIsolated)
                                vmNetwork.LogicalNetwork = logicalNetwork
                            End If
                        End If
                    End If

                    ' VM Subnets
                    If properties("VMSubnet") IsNot Nothing AndAlso TypeOf properties("VMSubnet").Value Is System.Management.Automation.PSObject Then
                        Dim subnetPSObject As PSObject = CType(properties("VMSubnet").Value, PSObject)
                        Dim subnetPSObjectValue As Object = subnetPSObject.BaseObject
                        If TypeOf subnetPSObjectValue Is ArrayList Then
                            Dim arrayList As ArrayList = CType(subnetPSObjectValue, ArrayList)
                            For Each subnetObject As Object In arrayList
                                If TypeOf subnetObject Is PSObject Then
                                    Dim vmSubnetPSObject As PSObject = CType(subnetObject, PSObject)
                                    Dim vmSubnet As New MSHVMSubnet
                                    If SetVMSubnetProperties(vmSubnetPSObject, vmSubnet, vmNetwork) Then
                                        vmNetwork.VMSubnets.Add(vmSubnet)
                                    End If
                                End If
                            Next
                        Else
                            Dim vmSubnet As New MSHVMSubnet
                            If SetVMSubnetProperties(subnetPSObject, vmSubnet, vmNetwork) Then
                                vmNetwork.VMSubnets.Add(vmSubnet)
                            End If
                        End If
                    End If

                    ' A VM network is kept only if it has at least one accepted subnet or has the
                    ' external on-premises isolation type; for example, a VLAN network whose
                    ' subnets were all rejected is dropped.
                    If vmNetwork.VMSubnets.Count > 0 OrElse vmNetwork.IsolationType = NetworkIsolationTypes.ExternallySwitchOnPremisesNetwork Then
                        vmNetworks.Add(vmNetwork)
                    End If

                Case Else

            End Select

        Next

        ' Create VMNetwork structure items and add VMSubnets
        Dim returnItems As New List(Of VEStructureItem)
        ' Second pass: one structure item per kept VM network, in input order, with the parsed
        ' object stored in Properties under the key VMNetwork.
        For Each vmNetwork As MSHVMNetwork In vmNetworks
            Dim vmNetworkVEStructureItem As New VEStructureItem(vmNetwork.Name, vmNetwork.ID, VEStructureTypes.NetworkVMNetwork)
            vmNetworkVEStructureItem.DisplayName = vmNetworkVEStructureItem.Name
            vmNetworkVEStructureItem.VEType = VirtualEnvironmentType.VirtualMachineManager
            vmNetworkVEStructureItem.Properties = New Dictionary(Of String, Object)
            vmNetworkVEStructureItem.Properties.Add("VMNetwork", vmNetwork)
            vmNetworkVEStructureItem.NetworkIsolationType = vmNetwork.IsolationType
            vmNetworkVEStructureItem.NetworkIsPrivateVLan = vmNetwork.IsPrivateVLan

            ' VirtualNetworkName is set only when the chain from VM network to logical network to
            ' virtual network is complete; see the linking loop in the LogicalNetwork case.
            If vmNetwork.LogicalNetwork IsNot Nothing AndAlso vmNetwork.LogicalNetwork.VirtualNetwork IsNot Nothing Then
                vmNetworkVEStructureItem.VirtualNetworkName = vmNetwork.LogicalNetwork.VirtualNetwork.Name
            End If

            ' The isolation type chooses what hangs under the item. External on-premises networks
            ' get their logical network, VLAN and PVLAN networks get their subnets, and any other
            ' type gets neither.
            If vmNetwork.IsolationType = NetworkIsolationTypes.ExternallySwitchOnPremisesNetwork Then
                ' Add logical network as subnet
                Dim logicalNetwork As MSHLogicalNetwork = vmNetwork.LogicalNetwork
                If logicalNetwork IsNot Nothing Then
                    Dim logicalNetworkVEStructureItem As New VEStructureItem(logicalNetwork.Name, logicalNetwork.ID, VEStructureTypes.NetworkLogicalNetwork)
                    logicalNetworkVEStructureItem.VEType = VirtualEnvironmentType.VirtualMachineManager
                    logicalNetworkVEStructureItem.DisplayName = logicalNetworkVEStructureItem.Name
                    logicalNetworkVEStructureItem.Properties = New Dictionary(Of String, Object)
                    logicalNetworkVEStructureItem.Properties.Add("LogicalNetwork", logicalNetwork)

                    ' VLANs of all definitions are flattened into one list in definition order;
                    ' the VESubnetVLan objects themselves are shared, not copied. With no
                    ' definitions, SubnetVLans is left unset.
                    If logicalNetwork.LogicalNetworkDefinitions IsNot Nothing AndAlso logicalNetwork.LogicalNetworkDefinitions.Count > 0 Then
                        Dim vLans As New List(Of VESubnetVLan)
                        For Each logicalNetworkDef As MSHLogicalNetworkDefinition In logicalNetwork.LogicalNetworkDefinitions
                            If logicalNetworkDef.SubnetVLans IsNot Nothing Then
                                For Each vLan As VESubnetVLan In logicalNetworkDef.SubnetVLans
                                    vLans.Add(vLan)
                                Next
                            End If
                        Next
                        logicalNetworkVEStructureItem.SubnetVLans = vLans
                    End If

                    vmNetworkVEStructureItem.LogicalNetwork = logicalNetworkVEStructureItem
                End If
            ElseIf vmNetwork.IsolationType = NetworkIsolationTypes.VLanNetwork OrElse vmNetwork.IsolationType = NetworkIsolationTypes.PVLanNetwork Then
                ' Add VMSubnets
                Dim subnets As List(Of MSHVMSubnet) = vmNetwork.VMSubnets
                If subnets IsNot Nothing Then
                    ' Subnets is keyed by each subnet item's Identifier. SortedList.Add throws
                    ' ArgumentException on a repeated key, so two subnets yielding the same
                    ' Identifier end the whole call with that exception. Iteration over Subnets
                    ' follows key order, not input order.
                    vmNetworkVEStructureItem.Subnets = New SortedList(Of String, VEStructureItem)
                    For Each subnet As MSHVMSubnet In subnets
                        Dim vmSubnetVEStructureItem As New VEStructureItem(subnet.Name, subnet.ID, VEStructureTypes.NetworkVMSubnet)
                        vmSubnetVEStructureItem.VEType = VirtualEnvironmentType.VirtualMachineManager
                        vmSubnetVEStructureItem.DisplayName = vmSubnetVEStructureItem.Name
                        vmSubnetVEStructureItem.Properties = New Dictionary(Of String, Object)
                        vmSubnetVEStructureItem.Properties.Add("VMSubnet", subnet)

                        ' A new list keeps the item's list separate from the subnet's own list,
                        ' though the VLAN entries in both are the same objects.
                        If subnet.SubnetVLans IsNot Nothing AndAlso subnet.SubnetVLans.Count > 0 Then
                            Dim vLans As New List(Of VESubnetVLan)
                            For Each vLan As VESubnetVLan In subnet.SubnetVLans
                                vLans.Add(vLan)
                            Next
                            vmSubnetVEStructureItem.SubnetVLans = vLans
                        End If

                        vmNetworkVEStructureItem.Subnets.Add(vmSubnetVEStructureItem.Identifier, vmSubnetVEStructureItem)
                    Next
                End If
            End If

            ' Each kept VM network yields exactly one item, even when its branch attached nothing
            ' beneath it.
            returnItems.Add(vmNetworkVEStructureItem)
        Next

        Return returnItems
    End Function
    ''' <summary>
    ''' Parses one logical network definition and appends it to
    ''' logicalNetwork.LogicalNetworkDefinitions after setting its back-reference. Objects whose
    ''' ObjectType is not LogicalNetworkDefinition, compared ignoring case, are rejected with False
    ''' before anything is added.
    ''' </summary>
    Private Shared Function AddLogicalNetworkDefintionProperties(ByVal logicalNetDefPSObject As PSObject, ByVal logicalNetwork As MSHLogicalNetwork) As Boolean
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = logicalNetDefPSObject.Properties
        Dim objectType As String = Nothing
        SetStringFromPSPropertyInfo(properties("ObjectType"), objectType)
        If Not String.Equals(objectType, "LogicalNetworkDefinition", StringComparison.InvariantCultureIgnoreCase) Then Return False

        Dim logicalNetworkDefinition As New MSHLogicalNetworkDefinition
        logicalNetworkDefinition.LogicalNetwork = logicalNetwork
        SetGuidStringFromPSPropertyInfo(properties("ID"), logicalNetworkDefinition.ID)
        SetStringFromPSPropertyInfo(properties("Name"), logicalNetworkDefinition.Name)

        ' HostGroups is read only in its ArrayList form, so a single wrapped value adds no paths.
        ' Each PSObject or String entry is stored through ToString.
        If properties("HostGroups") IsNot Nothing AndAlso TypeOf properties("HostGroups").Value Is PSObject Then
            Dim hostGroupsValue As Object = CType(properties("HostGroups").Value, PSObject).BaseObject
            If TypeOf hostGroupsValue Is ArrayList Then
                Dim hostGroupsArray As ArrayList = CType(hostGroupsValue, ArrayList)
                For Each hostGroupObject As Object In hostGroupsArray
                    If TypeOf hostGroupObject Is PSObject OrElse TypeOf hostGroupObject Is String Then
                        logicalNetworkDefinition.HostGroupPaths.Add(hostGroupObject.ToString)
                    End If
                Next
            End If
        End If

        ' Each PSObject entry becomes a VESubnetVLan filled by SetSubnetVLanProperties. VM subnets
        ' later match these VLANs by their string form, and the external on-premises branch
        ' flattens them.
        If properties("SubnetVLans") IsNot Nothing AndAlso TypeOf properties("SubnetVLans").Value Is PSObject Then
            Dim subnetVLansValue As Object = CType(properties("SubnetVLans").Value, PSObject).BaseObject
            If TypeOf subnetVLansValue Is ArrayList Then
                Dim subnetVLans As System.Collections.ArrayList = CType(subnetVLansValue, ArrayList)
                For Each objectItem As Object In subnetVLans
                    If TypeOf objectItem Is System.Management.Automation.PSObject Then
                        Dim subnetVLan As VESubnetVLan = New VESubnetVLan
                        SetSubnetVLanProperties(CType(objectItem, PSObject), subnetVLan)
                        logicalNetworkDefinition.SubnetVLans.Add(subnetVLan)
                    End If
                Next
            End If
        End If

        ' Appending keeps definitions in input order, which decides which same-named definition
        ' SetVMSubnetProperties picks, since it takes the first match.
        logicalNetwork.LogicalNetworkDefinitions.Add(logicalNetworkDefinition)

    End Function
    ''' <summary>
    ''' Sets properties on subnet VLAN object
    ''' </summary>
    Private Shared Sub SetSubnetVLanProperties(subnetVLanPSObject As PSObject, subnetVLan As VESubnetVLan)
        ' Copies the seven VLAN fields by property name. The same routine serves logical network
        ' definitions and VM subnet entries given as objects, so both read VLANs from the same
        ' property names.
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = subnetVLanPSObject.Properties
        SetStringFromPSPropertyInfo(properties("Subnet"), subnetVLan.Subnet)
        SetIntegerFromPSPropertyInfo(properties("VLanID"), subnetVLan.VLanID)
        SetIntegerFromPSPropertyInfo(properties("SecondaryVLanID"), subnetVLan.SecondaryVLanID)
        SetBooleanFromPSPropertyInfo(properties("IsVLanEnabled"), subnetVLan.IsVLanEnabled)
        SetBooleanFromPSPropertyInfo(properties("IsSecondaryVLanEnabled"), subnetVLan.IsSecondaryVLanEnabled)
        SetBooleanFromPSPropertyInfo(properties("SupportsDHCP"), subnetVLan.SupportsDHCP)
        SetBooleanFromPSPropertyInfo(properties("IsAssignedToVMSubnet"), subnetVLan.IsAssignedToVMSubnet)
    End Sub

    ''' <summary>
    ''' Fills a VM subnet from its PowerShell object and returns False when the caller must discard
    ''' it. That happens when the ObjectType is not VMSubnet, or when a logical network definition
    ''' is named but not found in the subnet's logical network. Fields set before a False return
    ''' stay on the discarded object.
    ''' </summary>
    Private Shared Function SetVMSubnetProperties(subnetPSObject As PSObject, subnet As MSHVMSubnet, vmNetwork As MSHVMNetwork) As Boolean
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = subnetPSObject.Properties

        Dim objectType As String = Nothing
        SetStringFromPSPropertyInfo(properties("ObjectType"), objectType)

        If Not String.Equals(objectType, "VMSubnet", StringComparison.InvariantCultureIgnoreCase) Then Return False

        SetStringFromPSPropertyInfo(properties("Name"), subnet.Name)
        SetGuidStringFromPSPropertyInfo(properties("ID"), subnet.ID)
        SetUIntegerFromPSPropertyInfo(properties("VMSubnetID"), subnet.VMSubnetID)

        'VM Network
        Dim vmNetworkString As String = Nothing
        SetStringFromPSPropertyInfo(properties("VMNetwork"), vmNetworkString)
        ' The back-link to the VM network is set only when the VMNetwork property names it,
        ' ignoring case; otherwise subnet.VMNetwork is left as it was.
        If String.Equals(vmNetworkString, vmNetwork.Name, StringComparison.InvariantCultureIgnoreCase) Then
            subnet.VMNetwork = vmNetwork
        End If

        Dim logicalNetworkDefinitionString As String = Nothing
        SetStringFromPSPropertyInfo(properties("LogicalNetworkDefinition"), logicalNetworkDefinitionString)

        ' Match logical network definitions by name
        If Not String.IsNullOrEmpty(logicalNetworkDefinitionString) AndAlso subnet.LogicalNetwork IsNot Nothing Then
            Dim match As MSHLogicalNetworkDefinition = Nothing
            For Each networkDefinition As MSHLogicalNetworkDefinition In subnet.LogicalNetwork.LogicalNetworkDefinitions
                If logicalNetworkDefinitionString = networkDefinition.Name Then
                    match = networkDefinition
                    Exit For
                End If
            Next
            If match Is Nothing Then
                Return False
            Else
                subnet.LogicalNetworkDefinition = match
            End If
        End If

        'VLan Subnets
        If properties("SubnetVLans") IsNot Nothing AndAlso TypeOf properties("SubnetVLans").Value Is System.Management.Automation.PSObject Then
            Dim subnetVLansPSObject As System.Management.Automation.PSObject = CType(properties("SubnetVLans").Value, PSObject)
            Dim subnetVLansPSObjectValue As Object = subnetVLansPSObject.BaseObject
            If TypeOf subnetVLansPSObjectValue Is ArrayList Then
                Dim arrayList As ArrayList = CType(subnetVLansPSObjectValue, ArrayList)
                For Each subnetVLanObject As Object In arrayList
                    Dim vLan As VESubnetVLan = Nothing
                    ' String entries are matched to a definition VLAN or else parsed, PSObject
                    ' entries are read field by field, and entries of any other type are skipped.
                    If TypeOf subnetVLanObject Is String Then
                        Dim vLanString As String = CStr(subnetVLanObject)

                        ' Match bewtween logical network definition VLANs and specified VLAN
                        If subnet.LogicalNetworkDefinition IsNot Nothing Then
                            For Each vLanMatch As VESubnetVLan In subnet.LogicalNetworkDefinition.SubnetVLans
                                ' Reuses the definition's own VESubnetVLan when its ToString
                                ' equals the text, so the subnet and the definition share one
                                ' object.
                                If vLanMatch.ToString = vLanString Then
                                    vLan = vLanMatch
                                    Exit For
                                End If
                            Next
                        End If

                        If vLan Is Nothing Then
                            Dim strArray As String() = vLanString.Split("-"c)
                            Dim vLanId As Integer = 0
                            Dim isolatedVLanId As Integer = 0

                            If strArray.Length = 1 Then
                                vLan = New VESubnetVLan(strArray(0), 0)
                                vLan.IsVLanEnabled = False
                            ElseIf strArray.Length > 1 Then
                                Dim vLanName As String = strArray(0)
                                Dim vLanIds As String() = strArray(1).Split(" "c)
                                If vLanIds.Length > 0 Then
                                    ' A non-numeric first ID leaves vLan as Nothing, so the entry
                                    ' is dropped and the secondary ID is never read. An ID of 0 or
                                    ' less still creates the VLAN but does not set IsVLanEnabled.
                                    If Integer.TryParse(vLanIds(0), vLanId) Then
                                        vLan = New VESubnetVLan(vLanName, vLanId)
                                        If vLanId > 0 Then
                                            vLan.IsVLanEnabled = True
                                        End If
                                    End If

                                    ' The secondary ID is read only when the first one parsed; a
                                    ' value of 0 or less is stored but leaves
                                    ' IsSecondaryVLanEnabled unset.
                                    If vLan IsNot Nothing AndAlso vLanIds.Length > 1 AndAlso Integer.TryParse(vLanIds(1), isolatedVLanId) Then
                                        vLan.SecondaryVLanID = isolatedVLanId
                                        If isolatedVLanId > 0 Then
                                            vLan.IsSecondaryVLanEnabled = True
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    ElseIf TypeOf subnetVLanObject Is PSObject Then
                        Dim subnetVLanPSObject As PSObject = CType(subnetVLanObject, PSObject)
                        vLan = New VESubnetVLan
                        SetSubnetVLanProperties(subnetVLanPSObject, vLan)
                    End If

                    ' Only entries that produced a VLAN are appended, in input order.
                    If vLan IsNot Nothing Then
                        subnet.SubnetVLans.Add(vLan)
                    End If

                Next
            End If
        End If

        ' True keeps the subnet, even when none of its VLAN entries could be read.
        Return True

    End Function

#End Region

#End Region

End Class
