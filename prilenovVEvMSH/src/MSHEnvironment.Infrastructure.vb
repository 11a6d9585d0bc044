' Reads the Hyper-V infrastructure through PowerShell queries and turns the returned PSObjects
' into structure items for hosts, their volumes and networks, and library servers with their
' shares. GetEnvironmentInfrastructure connects if needed, runs the host, library-server and
' library-share queries, and hands each host object to SetHostProperties. SetHostProperties builds
' the volume datastores through SetDatastoreProperties and keeps only VM paths that lie under
' those volumes. GetEnvironmentInfrastructure then attaches the host's network items and groups
' shares under servers by name. SetLibraryServerProperties does a similar server-and-share
' grouping from one mixed collection, telling the two apart by ObjectType.
Imports System.Linq
Imports System.Management.Automation
Imports System.Collections.ObjectModel
Imports System.Resources

Partial Public Class MSHEnvironment
  Inherits VEConnector


#Region "Member"
#End Region

#Region "Methods"
#Region "Read Environment Informations - Infrastructure"
  ''' <summary>Reads the infrastructure of the Microsoft virtualization platforms (without virtual machine relations).</summary>
  ''' <param name="startItem">Not used.</param>
  ''' <returns>The list of Microsoft hosts</returns>
  Public Overrides Function GetEnvironmentInfrastructure(ByVal startItem As VEStructureItem) As SortedList(Of String, VEStructureItem)
    ' Hosts and library servers share this list, keyed by Identifier, so SortedList.Add throws
    ' ArgumentException if any identifier repeats across either kind.
    Dim nResult = New SortedList(Of String, VEStructureItem)

    ' The code reconnects when the helper is missing or PowerShell is unavailable. If connecting
    ' fails, the caller gets an empty list rather than Nothing.
    If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
      If Not MyBase.ConnectEnvironment() Then
        Return nResult
      End If
    End If

    ' All three queries run before any result is processed. The host query is formatted with two
    ' property-name constants, which fill its select and sort parts.
    Dim nHostResult = m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_AllHosts_Select_Sort, c_HostPropertyNamesBase, c_HostPropertyNamesSort), False)
    Dim nLibraryServerResult = m_PowerShellHelper.ExecuteCommand(My.Resources.PSSC_Get_AllLibraryServers, False)
    Dim nLibraryShareResult = m_PowerShellHelper.ExecuteCommand(My.Resources.PSSC_Get_AllLibraryShares, False)

    ' If the host query returned Nothing or no objects, this step is skipped and the result can
    ' still hold library servers.
    If (Not nHostResult Is Nothing AndAlso nHostResult.Count > 0) Then
      For Each nHostPSObject In nHostResult
        Dim nHostItem = SetHostProperties(nHostPSObject)
        If (Not nHostItem Is Nothing) Then
          ' Each valid host costs one more query, formatted with the host Identifier, and
          ' SetHostNetworkProperties turns that output into network items.
          Dim nNetworkItems = SetHostNetworkProperties(m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_VMNetworkItemsOfHost, nHostItem.Identifier), False))
          If nHostItem.Networks Is Nothing Then
            nHostItem.Networks = New SortedList(Of String, VEStructureItem)
          End If
          For Each nNetworkItem In nNetworkItems
            ' When the same network Identifier arrives twice, the first item is kept and later
            ' ones are ignored, so Add cannot throw here.
            If Not nHostItem.Networks.ContainsKey(nNetworkItem.Identifier) Then
              nHostItem.Networks.Add(nNetworkItem.Identifier, nNetworkItem)
            End If
          Next
          ' Hosts that SetHostProperties rejects (Nothing) never reach the result.
          nResult.Add(nHostItem.Identifier, nHostItem)
        End If
      Next
    End If

    'getting library servers and shares -------------------
    Dim nLibraryServerDict As New Dictionary(Of String, VEStructureItem)(StringComparer.OrdinalIgnoreCase)
    ' Servers are indexed by Name, ignoring case, so shares can find them. Dictionary.Add throws
    ' if two servers have names that differ only in case.
    If (Not nLibraryServerResult Is Nothing AndAlso nLibraryServerResult.Count > 0) Then
      For Each nHostPSObject In nLibraryServerResult
        Dim nHostPSObjectMemberCollection = nHostPSObject.Properties
        Dim nName As String = Nothing
        Dim nGuidString As String = Nothing
        SetStringFromPSPropertyInfo(nHostPSObjectMemberCollection("Name"), nName)
        SetGuidStringFromPSPropertyInfo(nHostPSObjectMemberCollection("ID"), nGuidString)
        If Not String.IsNullOrEmpty(nName) AndAlso Not String.IsNullOrEmpty(nGuidString) Then
          ' Library servers become Datacenter items at the top level, next to the hosts.
          Dim nResultItem = New VEStructureItem(nName, nGuidString, VEStructureTypes.Datacenter)
          nResultItem.VEType = VirtualEnvironmentType.MicrosoftHyperV
          nResultItem.DisplayName = nResultItem.Name
          ' The same object goes into the result and the lookup dictionary, so shares attached
          ' later through the dictionary show up under the item already in the result.
          nResult.Add(nResultItem.Identifier, nResultItem)
          nLibraryServerDict.Add(nResultItem.Name, nResultItem)
        End If
      Next
    End If
    If (Not nLibraryShareResult Is Nothing AndAlso nLibraryShareResult.Count > 0) Then
      For Each nHostPSObject In nLibraryShareResult
        Dim nHostPSObjectMemberCollection = nHostPSObject.Properties
        Dim nName As String = Nothing
        Dim nGuidString As String = Nothing
        SetStringFromPSPropertyInfo(nHostPSObjectMemberCollection("Name"), nName)
        SetGuidStringFromPSPropertyInfo(nHostPSObjectMemberCollection("ID"), nGuidString)
        If Not String.IsNullOrEmpty(nName) AndAlso Not String.IsNullOrEmpty(nGuidString) Then
          ' Shares are Datastore items and are never added to the result directly; they appear
          ' only in their server's Datastores.
          Dim nResultItem = New VEStructureItem(nName, nGuidString, VEStructureTypes.Datastore)
          nResultItem.VEType = VirtualEnvironmentType.MicrosoftHyperV
          Dim nPath As String = Nothing
          SetStringFromPSPropertyInfo(nHostPSObjectMemberCollection("Path"), nPath)
          If Not String.IsNullOrEmpty(nPath) Then
            ' A share with a Path is shown as "Name (Path)", and one without a Path shows just its
            ' Name.
            nResultItem.DisplayName = String.Format("{0} ({1})", nResultItem.Name, nPath)
          Else
            nResultItem.DisplayName = nResultItem.Name
          End If
          Dim nLibraryServerName As String = Nothing
          SetStringFromPSPropertyInfo(nHostPSObjectMemberCollection("LibraryServer"), nLibraryServerName)
          ' The lookup matches the server Name, ignoring case. A share whose server
          ' is unknown is dropped and never reaches the result. All servers are read before any
          ' share, so their order in the query output does not matter here.
          If Not String.IsNullOrEmpty(nLibraryServerName) AndAlso nLibraryServerDict.ContainsKey(nLibraryServerName) Then
            Dim nLibraryServerItem = nLibraryServerDict(nLibraryServerName)
            If nLibraryServerItem.Datastores Is Nothing Then
              nLibraryServerItem.Datastores = New SortedList(Of String, VEStructureItem)
            End If
            ' SortedList.Add throws if one server receives two shares with the same Identifier.
            nLibraryServerItem.Datastores.Add(nResultItem.Identifier, nResultItem)
          End If
        End If
      Next
    End If

    Return nResult
  End Function

  ''' <summary>Create the VE structure item using the PSObject which contains some properties of the Microsofte host AND the datastore objects of the host.</summary>
  ''' <param name="hostPSObject">The PSObject with serveral properties of the Microsoft host</param>
  ''' <returns>The created VEStructureItem (host) or nothing if the data is invalid</returns>
  Private Shared Function SetHostProperties(ByVal hostPSObject As PSObject) As VEStructureItem
    ' Nothing input, or a missing Name or ID below, yields Nothing, and the caller then skips the
    ' host.
    If hostPSObject Is Nothing Then
      Return Nothing
    End If

    Dim hostPSObjectMemberCollection = hostPSObject.Properties

    Dim nName As String = Nothing
    Dim nGuidString As String = Nothing
    SetStringFromPSPropertyInfo(hostPSObjectMemberCollection("Name"), nName)
    SetGuidStringFromPSPropertyInfo(hostPSObjectMemberCollection("ID"), nGuidString)
    If String.IsNullOrEmpty(nName) OrElse String.IsNullOrEmpty(nGuidString) Then
      Return Nothing
    End If

    Dim nResultItem = New VEStructureItem(nName, nGuidString, VEStructureTypes.Host)
    nResultItem.VEType = VirtualEnvironmentType.MicrosoftHyperV

    'setting capacity total
    Dim nTotalStorageCapacity As ULong = 0
    ' The raw value is divided by 1024 three times as floating-point and rounded to two decimals.
    ' For example, 536870912000 gives exactly 500.00. A zero or missing value leaves CapacityTotal
    ' at its default.
    SetULongFromPSPropertyInfo(hostPSObjectMemberCollection("TotalStorageCapacity"), nTotalStorageCapacity)
    If nTotalStorageCapacity > 0 Then
      nResultItem.CapacityTotal = Decimal.Round(Convert.ToDecimal(nTotalStorageCapacity / 1024 / 1024 / 1024), 2)
    End If
    'setting capacity free
    Dim nAvailableStorageCapacity As ULong = 0
    SetULongFromPSPropertyInfo(hostPSObjectMemberCollection("AvailableStorageCapacity"), nAvailableStorageCapacity)
    If nAvailableStorageCapacity > 0 Then
      ' The KB field is the raw value divided by 1024, rounded by Convert.ToInt64, so 1536 gives
      ' 1.5, which rounds to 2. CapacityFree uses the same 1024^3 scaling as the total.
      nResultItem.CapacityFreeInKB = Convert.ToInt64(nAvailableStorageCapacity / 1024)
      nResultItem.CapacityFree = Decimal.Round(Convert.ToDecimal(nAvailableStorageCapacity / 1024 / 1024 / 1024), 2)
    End If

    'setting display name
    Dim nVirtualizationPlatform = String.Empty
    SetStringFromPSPropertyInfo(hostPSObjectMemberCollection("VirtualizationPlatform"), nVirtualizationPlatform)

    ' The text is built even when capacities were never set, so their default values appear in it.
    ' An empty platform shows as "()".
    nResultItem.DisplayName = String.Format("{0} ({1}) {2} {3} ({4}) {5}", nResultItem.Name, nVirtualizationPlatform, MSHResources.GetString("FreeSpace"), nResultItem.CapacityFree, nResultItem.CapacityTotal, MSHResources.GetString("DatastoreUnit"))

    'setting datastores
    nResultItem.Datastores = New SortedList(Of String, VEStructureItem)

    ' Datastores was just replaced with an empty list, so a host whose DiskVolumes is missing, is
    ' not a PSObject, or does not wrap an ArrayList ends with no datastores.
    If (Not hostPSObjectMemberCollection("DiskVolumes") Is Nothing AndAlso TypeOf (hostPSObjectMemberCollection("DiskVolumes").Value) Is PSObject) Then
      Dim diskVolumesPSObject As PSObject = hostPSObjectMemberCollection("DiskVolumes").Value
      If (TypeOf (diskVolumesPSObject.BaseObject) Is ArrayList) Then
        Dim nDiskVolumesArray As ArrayList = CType(diskVolumesPSObject.BaseObject, ArrayList)
        ' Elements that are not PSObjects, and volumes rejected by SetDatastoreProperties, are
        ' skipped. A repeated volume Identifier makes SortedList.Add throw.
        For Each nDiskVolume In nDiskVolumesArray
          If (TypeOf (nDiskVolume) Is PSObject) Then
            Dim nDatastoreItem = SetDatastoreProperties(nDiskVolume)
            If (Not nDatastoreItem Is Nothing) Then
              nResultItem.Datastores.Add(nDatastoreItem.Identifier, nDatastoreItem)
            End If
          End If
        Next
      End If
    End If

    ' Each datastore Name becomes a prefix with exactly one trailing backslash, so "C:\" stays
    ' "C:\" and "D:\Data\\" becomes "D:\Data\".
    Dim nDatastoresInolvedPath As New List(Of String)
    For Each nDatastore In nResultItem.Datastores.Values
      Dim nDiskVolumePathes As String = String.Format("{0}\", nDatastore.Name.TrimEnd(New Char() {"\"c}))
      nDatastoresInolvedPath.Add(nDiskVolumePathes)
    Next

    'setting VM paths, but only folders in known volumes
    If (Not hostPSObjectMemberCollection("VMPaths") Is Nothing AndAlso TypeOf (hostPSObjectMemberCollection("VMPaths").Value) Is PSObject) Then
      ' VM paths are read only when the value is a PSObject wrapping an ArrayList, the same shape
      ' DiskVolumes needs.
      Dim vmPathsPSObject As PSObject = hostPSObjectMemberCollection("VMPaths").Value
      If (TypeOf (vmPathsPSObject.BaseObject) Is ArrayList) Then
        Dim nVMPathsArray As ArrayList = CType(vmPathsPSObject.BaseObject, ArrayList)
        If (nResultItem.Properties Is Nothing) Then
          nResultItem.Properties = New Dictionary(Of String, Object)
        End If
        Dim nPathList As List(Of String) = Nothing
        ' An existing "VMPaths" entry is reused and must be a List(Of String), or the cast throws.
        ' Otherwise a new list is stored, and it stays empty when no path matches.
        If nResultItem.Properties.ContainsKey("VMPaths") Then
          nPathList = CType(nResultItem.Properties("VMPaths"), List(Of String))
        Else
          nPathList = New List(Of String)
          nResultItem.Properties("VMPaths") = nPathList
        End If
        For Each nVMPath In nVMPathsArray
          ' Each element is taken through ToString, so non-string entries are compared by their
          ' text form.
          Dim nVMPathStr As String = nVMPath.ToString()
          ' Trailing backslashes are collapsed to one on both sides before the prefix test.
          ' Volume "D:\Data" then matches "D:\Data\VMs" but not "D:\Data2\VMs". StartsWith here
          ' ignores case, so "d:\vms" falls under volume "D:\".
          Dim nToTest As String = String.Format("{0}\", nVMPathStr.TrimEnd(New Char() {"\"c}))
          Dim nIsInStoragePath As Boolean = False
          For Each nInvolvedPath In nDatastoresInolvedPath
            If nToTest.StartsWith(nInvolvedPath, StringComparison.OrdinalIgnoreCase) Then
              nIsInStoragePath = True
              Exit For
            End If
          Next
          ' The original path text is stored, not the normalized one with its trailing backslash.
          If nIsInStoragePath Then
            nPathList.Add(nVMPathStr)
          End If
        Next
      End If
    End If

    'getting min, max, suggested max memory for VM
    Dim nMinimumMemoryPerVM As ULong = 0
    Dim nMaximumMemoryPerVM As ULong = 0
    Dim nSuggestedMaximumMemoryPerVM As ULong = 0
    ' Each limit is stored only when it is positive. Convert.ToInt32 throws OverflowException for
    ' any value above Int32.MaxValue.
    SetULongFromPSPropertyInfo(hostPSObjectMemberCollection("MinimumMemoryPerVM"), nMinimumMemoryPerVM)
    SetULongFromPSPropertyInfo(hostPSObjectMemberCollection("MaximumMemoryPerVM"), nMaximumMemoryPerVM)
    SetULongFromPSPropertyInfo(hostPSObjectMemberCollection("SuggestedMaximumMemoryPerVM"), nSuggestedMaximumMemoryPerVM)
    ' Properties is created only if at least one limit is positive, so a host with no VM paths and
    ' no limits may keep Properties as Nothing.
    If nMinimumMemoryPerVM > 0 OrElse nMaximumMemoryPerVM > 0 OrElse nSuggestedMaximumMemoryPerVM > 0 Then
      If (nResultItem.Properties Is Nothing) Then
        nResultItem.Properties = New Dictionary(Of String, Object)
      End If
      If nMinimumMemoryPerVM > 0 Then
        nResultItem.Properties("MinimumMemoryPerVM") = Convert.ToInt32(nMinimumMemoryPerVM)
      End If
      If nMaximumMemoryPerVM > 0 Then
        nResultItem.Properties("MaximumMemoryPerVM") = Convert.ToInt32(nMaximumMemoryPerVM)
      End If
      If nSuggestedMaximumMemoryPerVM > 0 Then
        nResultItem.Properties("SuggestedMaximumMemoryPerVM") = Convert.ToInt32(nSuggestedMaximumMemoryPerVM)
      End If
    End If

    Return nResultItem
  End Function
  ''' <summary>Create the VE structure item using the PSObject which contains some properties of the StorageVolume (Microsoft Datastore)</summary>
  ''' <param name="diskVolumePSObject">The PSObject with several properties of the Microsoft Datastore</param>
  ''' <returns>The created VEStructureItem (datastore) or nothing if the data is invalid</returns>
  Private Shared Function SetDatastoreProperties(ByVal diskVolumePSObject As PSObject) As VEStructureItem
    ' No Nothing check is done here, because the only caller shown passes PSObject elements only.
    Dim diskVolumePSObjectMemberCollection = diskVolumePSObject.Properties

    Dim nName As String = Nothing
    Dim nGuidString As String = Nothing
    Dim nType As String = Nothing
    SetStringFromPSPropertyInfo(diskVolumePSObjectMemberCollection("Name"), nName)
    SetGuidStringFromPSPropertyInfo(diskVolumePSObjectMemberCollection("ID"), nGuidString)
    SetStringFromPSPropertyInfo(diskVolumePSObjectMemberCollection("ObjectType"), nType)
    ' Anything whose ObjectType is not "VMHostVolume", ignoring case, is rejected. That includes a
    ' missing type, since String.Equals with Nothing is False.
    If String.IsNullOrEmpty(nName) OrElse String.IsNullOrEmpty(nGuidString) OrElse Not String.Equals(nType, "VMHostVolume", StringComparison.InvariantCultureIgnoreCase) Then
      Return Nothing
    End If

    Dim nResultItem = New VEStructureItem(nName, nGuidString, VEStructureTypes.Datastore)
    nResultItem.VEType = VirtualEnvironmentType.MicrosoftHyperV

    'setting capacity total
    Dim nCapacity As ULong = 0
    SetULongFromPSPropertyInfo(diskVolumePSObjectMemberCollection("Capacity"), nCapacity)
    If nCapacity > 0 Then
      ' The scaling and rounding are the same as for host capacity, for example 536870912000 gives
      ' 500.00.
      nResultItem.CapacityTotal = Decimal.Round(Convert.ToDecimal(nCapacity / 1024 / 1024 / 1024), 2)
    End If
    'setting capacity free
    Dim nFreeSpace As ULong = 0
    SetULongFromPSPropertyInfo(diskVolumePSObjectMemberCollection("FreeSpace"), nFreeSpace)
    If nFreeSpace > 0 Then
      ' The KB figure and the GiB figure come from the same raw value, as in SetHostProperties.
      nResultItem.CapacityFreeInKB = Convert.ToInt64(nFreeSpace / 1024)
      nResultItem.CapacityFree = Decimal.Round(Convert.ToDecimal(nFreeSpace / 1024 / 1024 / 1024), 2)
    End If

    Dim nSanMigrationPossible As Boolean = False
    SetBooleanFromPSPropertyInfo(diskVolumePSObjectMemberCollection("IsSANMigrationPossible"), nSanMigrationPossible)
    ' The property is passed ByRef, so VB copies it in and writes the helper's value back into
    ' IsAvailableForPlacement after the call.
    SetBooleanFromPSPropertyInfo(diskVolumePSObjectMemberCollection("IsAvailableForPlacement"), nResultItem.IsAvailableForPlacement)

    'setting display name
    Dim nVolumeLabel As String = Nothing
    SetStringFromPSPropertyInfo(diskVolumePSObjectMemberCollection("VolumeLabel"), nVolumeLabel)

    Dim nDisplayNamePart1 = String.Empty
    ' The first part is "Label (Name)" when a volume label exists, otherwise just Name.
    If String.IsNullOrEmpty(nVolumeLabel) Then
      nDisplayNamePart1 = nName
    Else
      nDisplayNamePart1 = String.Format("{0} ({1})", nVolumeLabel, nName)
    End If

    ' The resource string is used as a format pattern with free space, total space and unit as its
    ' three arguments. The SAN text is appended after a comma.
    Dim nDisplayNamePart2 = String.Format(MSHResources.GetString("FreeSpaceFromTotalSpaceWithUnits"), nResultItem.CapacityFree, nResultItem.CapacityTotal, MSHResources.GetString("DatastoreUnit"))
    If (nSanMigrationPossible) Then
      nDisplayNamePart2 = String.Format("{0}, {1}", nDisplayNamePart2, MSHResources.GetString("SanMigrationPossible"))
    End If

    ' The result is "Part1 [Part2]", with the resource's not-available text added in parentheses
    ' when the volume cannot take placements.
    If nResultItem.IsAvailableForPlacement Then
      nResultItem.DisplayName = String.Format("{0} [{1}]", nDisplayNamePart1, nDisplayNamePart2)
    Else
      nResultItem.DisplayName = String.Format("{0} [{1}] ({2})", nDisplayNamePart1, nDisplayNamePart2, MSHResources.GetString("NotAvailableForPlacement"))
    End If

    Return nResultItem
  End Function

  ''' <summary>Sets the library server and library share properties like display name and path to the created VE structure items (VEStructureTypes.Datacenter, VEStructureTypes.Datastore).</summary>
  ''' <param name="libraryServersAndShares">The PSObject collection with several properties of the Microsoft library servers and shares</param>
  ''' <returns>The list with the createsd VEStructureItems (library servers) or Nothing if the data is invalid</returns>
  Private Shared Function SetLibraryServerProperties(ByVal libraryServersAndShares As Collection(Of PSObject)) As List(Of VEStructureItem)
    ' Nothing input returns Nothing. Any other input returns a list, which is empty when no item
    ' is a valid library server.
    If libraryServersAndShares Is Nothing Then
      Return Nothing
    End If
    Dim libraryServersDict As New SortedList(Of String, VEStructureItem)
    Dim nResultList = New List(Of VEStructureItem)
    For Each nLibraryServerOrShare As PSObject In libraryServersAndShares
      Dim nObjectMemberCollection = nLibraryServerOrShare.Properties
      Dim nDatastoreType As String = Nothing
      SetStringFromPSPropertyInfo(nObjectMemberCollection("ObjectType"), nDatastoreType)
      ' Items whose ObjectType is neither "LibraryServer" nor "LibraryShare", and items missing a
      ' Name or ID, are skipped.
      If nDatastoreType = "LibraryServer" Then
        Dim nName As String = Nothing
        Dim nGuidString As String = Nothing
        SetStringFromPSPropertyInfo(nObjectMemberCollection("Name"), nName)
        SetGuidStringFromPSPropertyInfo(nObjectMemberCollection("ID"), nGuidString)
        If String.IsNullOrEmpty(nName) OrElse String.IsNullOrEmpty(nGuidString) Then
          Continue For
        End If
        Dim nResultItem = New VEStructureItem(nName, nGuidString, VEStructureTypes.Datacenter)
        nResultItem.VEType = VirtualEnvironmentType.MicrosoftHyperV
        ' Servers are keyed by lowercased name through the indexer, so a repeated name replaces
        ' the earlier lookup entry while both items stay in the returned list.
        libraryServersDict.Item(nResultItem.Name.ToLower()) = nResultItem
        nResultList.Add(nResultItem)
      ElseIf nDatastoreType = "LibraryShare" Then
        Dim nName As String = Nothing
        Dim nGuidString As String = Nothing
        SetStringFromPSPropertyInfo(nObjectMemberCollection("Name"), nName)
        SetGuidStringFromPSPropertyInfo(nObjectMemberCollection("ID"), nGuidString)
        If String.IsNullOrEmpty(nName) OrElse String.IsNullOrEmpty(nGuidString) Then
          Continue For
        End If
        Dim nResultItem = New VEStructureItem(nName, nGuidString, VEStructureTypes.Datastore)
        nResultItem.VEType = VirtualEnvironmentType.MicrosoftHyperV

        'setting display name
        Dim nPath As String = Nothing
        SetStringFromPSPropertyInfo(nObjectMemberCollection("Path"), nPath)
        If Not String.IsNullOrEmpty(nPath) Then
          nResultItem.DisplayName = String.Format("{0} ({1})", nResultItem.Name, nPath)
        Else
          nResultItem.DisplayName = nResultItem.Name
        End If
        'getting LibraryServerName
        Dim nLibraryServerName As String = Nothing
        SetStringFromPSPropertyInfo(nObjectMemberCollection("LibraryServer"), nLibraryServerName)
        If Not String.IsNullOrEmpty(nLibraryServerName) Then
          Dim nIdLibraryServerName As String = nLibraryServerName.ToLower()
          ' Servers are matched in one pass, so a share finds only a server that came earlier in
          ' the collection. Shares listed before their server, or whose server is unknown, are
          ' dropped.
          If libraryServersDict.ContainsKey(nIdLibraryServerName) Then
            Dim nLibraryServerItem = libraryServersDict.Item(nIdLibraryServerName)
            If nLibraryServerItem.Datastores Is Nothing Then
              nLibraryServerItem.Datastores = New SortedList(Of String, VEStructureItem)
            End If
            ' Shares are never added to the returned list; they are reachable only through their
            ' server's Datastores. A duplicate share Identifier makes Add throw.
            nLibraryServerItem.Datastores.Add(nResultItem.Identifier, nResultItem)
          End If
        End If
      End If
    Next
    ' The list holds only servers, in the order they appeared in the input.
    Return nResultList
  End Function
#End Region

#End Region

End Class
