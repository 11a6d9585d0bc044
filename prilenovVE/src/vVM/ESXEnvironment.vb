Imports prileno.vVELogic

Namespace vVM

    ''' <summary>
    ''' Connector to a vCenter or ESX server through the vSphere Automation API: hosts, folders and
    ''' virtual machines, power actions and console tickets. ServerAddress is "host[:port]" (https)
    ''' or a full address with its scheme. The server carries a power action out before it answers,
    ''' so the asynchronous and synchronous forms act alike.
    ''' </summary>
    Public Class ESXEnvironment
        Inherits VEConnector

        ''' <summary>
        ''' Session client of the open connection. It is Nothing while disconnected, and IsConnected
        ''' uses that to decide whether to connect first.
        ''' </summary>
        Private m_Client As VSphereRestClient

        Public Sub New()
        End Sub

        Public Sub New(ByVal environment As VirtualEnvironment)
            MyBase.New(environment)
        End Sub

        ''' <summary>Open consoles as the HTML5 web console instead of a WebMKS ticket.</summary>
        Public Property ConnectUsingHtml As Boolean

        Public Overrides ReadOnly Property MyType As VirtualEnvironmentType
            Get
                Return VirtualEnvironmentType.VMware
            End Get
        End Property

#Region "Connect"

        ''' <summary>
        ''' Only the address and user name are checked. An empty password passes, and the server
        ''' decides at login.
        ''' </summary>
        Public Overrides Function CheckEnvironmentSettings(ByVal environment As VirtualEnvironment) As Boolean
            Return environment IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(environment.ServerAddress) AndAlso Not String.IsNullOrEmpty(environment.Username)
        End Function

        ''' <summary>Opens a session on the server; a server that cannot be reached or refuses the user throws.</summary>
        Protected Overrides Function ConnectTheEnvironment(ByVal environment As VirtualEnvironment) As Boolean
            ' The address is trimmed before the client builds its base URL. Login throws on an
            ' unreachable server or refused credentials, so m_Client and ConnectedAddress are set
            ' only after a session exists, and True is the only value returned.
            Dim client As New VSphereRestClient(environment.ServerAddress.Trim())
            client.Login(environment.Username, environment.Password)
            m_Client = client
            ConnectedAddress = environment.ServerAddress
            Return True
        End Function

        Public Overrides Sub DisconnectEnvironment()
            ' With no session opened there is nothing to close, so a second call does nothing.
            If m_Client Is Nothing Then Return
            ' A failed logout is only recorded in LastErrorDescription. The client is dropped
            ' anyway, so the next use opens a new session.
            Try
                m_Client.Logout()
            Catch ex As Exception
                LastErrorDescription = ex.Message
            End Try
            m_Client = Nothing
        End Sub

        Private Function IsConnected() As Boolean
            ' An existing client counts as connected without contacting the server. Otherwise
            ' ConnectEnvironment is asked to connect and its result is returned.
            Return m_Client IsNot Nothing OrElse ConnectEnvironment()
        End Function

#End Region

#Region "Read"

        Protected Overrides Function GetObjectChilds(ByVal StartObject As VEStructureItem, ByVal ChildType As ObjectTypes) As Dictionary(Of String, VirtualMachine)
            ' Forwards with AllInfos False, so only the basic machine data is read.
            Return GetObjectChilds(StartObject, ChildType, False)
        End Function

        ''' <summary>The machines of every host, keyed by identifier; Nothing when the server cannot be reached. The inventory holds no templates.</summary>
        Protected Overrides Function GetObjectChilds(ByVal StartObject As VEStructureItem, ByVal ChildType As ObjectTypes, ByVal AllInfos As Boolean) As Dictionary(Of String, VirtualMachine)
            ' Nothing signals no connection, while an empty dictionary signals that templates were
            ' asked for, since the inventory read here holds none.
            If Not IsConnected() Then Return Nothing
            Dim result As New Dictionary(Of String, VirtualMachine)
            If ChildType = ObjectTypes.VirtualMachineTemplate Then Return result
            ' Machines are listed host by host with the hosts filter, so each one is tied to the
            ' host it was listed under. Every machine then costs one detail request, four with
            ' AllInfos.
            For Each host In m_Client.GetList("/api/vcenter/host")
                ' A fresh VEHost per host, shared by every machine listed under it.
                Dim vmHost As New VEHost With {.HostIdentifier = CStr(host("host")), .Name = CStr(host("name")), .HostType = VEStructureTypes.Host}
                For Each summary In m_Client.GetList("/api/vcenter/vm?hosts=" & Uri.EscapeDataString(vmHost.HostIdentifier))
                    Dim machine As VirtualMachine = ReadVirtualMachine(CStr(summary("vm")), AllInfos)
                    machine.VMHost = vmHost
                    result.Add(machine.Identifier, machine)
                Next
            Next
            Return result
        End Function

        Public Overrides Function GetVirtualMachineOrTemplate(ByVal p_VMIdentifier As String, ByVal p_AllProperties As Boolean) As VirtualMachine
            ' Forwards with refresh False. The flag has no effect here because every read goes to
            ' the server.
            Return GetVirtualMachineOrTemplate(p_VMIdentifier, p_AllProperties, False)
        End Function

        ''' <summary>The machine with the identifier, Nothing when the server has none; the server's data is always current.</summary>
        Public Overrides Function GetVirtualMachineOrTemplate(ByVal p_VMIdentifier As String, ByVal p_AllProperties As Boolean, ByVal p_RefreshFromHost As Boolean) As VirtualMachine
            ' An empty identifier or a failed connection gives Nothing without a request.
            If String.IsNullOrEmpty(p_VMIdentifier) OrElse Not IsConnected() Then Return Nothing
            Try
                Return ReadVirtualMachine(p_VMIdentifier, p_AllProperties)
            Catch ex As VSphereApiException When ex.StatusCode = 404
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The "VMs and Templates" tree: the root folder with the datacenters, each with its VM
        ''' folders (Childs) and machines (VMsAndTemplates, the machine in Properties("VirtualMachine")).
        ''' With a start folder only that folder is filled.
        ''' </summary>
        Public Overrides Function GetVmAndTemplatesView(ByVal StartObject As VEStructureItem, ByVal AllProperties As Boolean) As VEStructureItem
            If Not IsConnected() Then Return Nothing
            ' With a start item, its Childs and VMsAndTemplates are replaced by fresh lists filled
            ' from the folder whose identifier the item carries, and the same object is returned.
            If StartObject IsNot Nothing Then
                FillFolder(StartObject, StartObject.Identifier, AllProperties)
                Return StartObject
            End If
            ' Without a start item a root folder is built and each datacenter becomes a child. The
            ' datacenter's own lists hold the contents of its VM folder, so that folder does not
            ' appear as a level of its own.
            Dim root As New VEStructureItem("Datacenters", "group-d1", VEStructureTypes.Folder_Vms_and_Templates)
            root.Childs = New SortedList(Of String, VEStructureItem)
            For Each dc In m_Client.GetList("/api/vcenter/datacenter")
                Dim dcItem As New VEStructureItem(CStr(dc("name")), CStr(dc("datacenter")), VEStructureTypes.Datacenter)
                ' One extra request per datacenter reads its vm_folder identifier, which is where
                ' the walk starts.
                FillFolder(dcItem, CStr(m_Client.GetObject("/api/vcenter/datacenter/" & Uri.EscapeDataString(dcItem.Identifier))("vm_folder")), AllProperties)
                root.Childs.Add(dcItem.Identifier, dcItem)
            Next
            Return root
        End Function

        ''' <summary>
        ''' Fills one level and recurses depth first into each subfolder, so the whole subtree is
        ''' read before the call returns. Each folder costs two list requests plus one machine read
        ''' per machine.
        ''' </summary>
        Private Sub FillFolder(ByVal item As VEStructureItem, ByVal folderId As String, ByVal allProperties As Boolean)
            item.Childs = New SortedList(Of String, VEStructureItem)
            item.VMsAndTemplates = New SortedList(Of String, VEStructureItem)
            ' Only subfolders whose parent is this folder are asked for; the recursion then goes
            ' one level deeper.
            For Each folder In m_Client.GetList("/api/vcenter/folder?type=VIRTUAL_MACHINE&parent_folders=" & Uri.EscapeDataString(folderId))
                Dim child As New VEStructureItem(CStr(folder("name")), CStr(folder("folder")), VEStructureTypes.Folder_Vms_and_Templates)
                FillFolder(child, child.Identifier, allProperties)
                item.Childs.Add(child.Identifier, child)
            Next
            ' The folders filter lists the machines in this folder. Each is read in full and
            ' wrapped in an item whose MyType is Undefined, with the machine under the Properties
            ' key VirtualMachine.
            For Each summary In m_Client.GetList("/api/vcenter/vm?folders=" & Uri.EscapeDataString(folderId))
                Dim machine As VirtualMachine = ReadVirtualMachine(CStr(summary("vm")), allProperties)
                Dim vmItem As New VEStructureItem(machine.Name, machine.Identifier, VEStructureTypes.Undefined)
                vmItem.VEType = VirtualEnvironmentType.VMware
                vmItem.Properties = New Dictionary(Of String, Object) From {{"VirtualMachine", machine}}
                item.VMsAndTemplates.Add(vmItem.Identifier, vmItem)
            Next
        End Sub

        ''' <summary>
        ''' Name, guest OS, power state, CPUs, memory and network adapters (MAC) of a machine; with
        ''' allInfos also its tools and what a running guest reports (OS name, host name, IPv4).
        ''' </summary>
        Private Function ReadVirtualMachine(ByVal vmId As String, ByVal allInfos As Boolean) As VirtualMachine
            ' The identifier is escaped once here, and the path is reused for the tools and guest
            ' requests below.
            Dim path As String = "/api/vcenter/vm/" & Uri.EscapeDataString(vmId)
            Dim data As Dictionary(Of String, Object) = m_Client.GetObject(path)
            Dim machine As New VirtualMachine()
            machine.Identifier = vmId
            machine.ConsoleIdentifier = vmId
            machine.Name = CStr(data("name"))
            ' guest_OS holds the configured guest type. With allInfos, a running guest's full name
            ' may replace it below.
            machine.OSSystemname = CStr(data("guest_OS"))
            machine.PowerStatus = ToPowerState(CStr(data("power_state")))
            machine.vCPU = CInt(DirectCast(data("cpu"), Dictionary(Of String, Object))("count"))
            ' The server reports memory in MiB, and that number is stored unchanged.
            machine.Memory = CLng(DirectCast(data("memory"), Dictionary(Of String, Object))("size_MiB"))
            machine.VMVirtualEnvironment = m_clsEnvironment
            machine.AllProperties = allInfos
            ' Adapters are numbered in the order of the server's nic keys, because Identifier is
            ' the count before the add. With keys b and a, a gets Identifier and Order 0 and b
            ' gets 1.
            For Each nic In DirectCast(data("nics"), Dictionary(Of String, Object)).OrderBy(Function(n) n.Key)
                Dim values = DirectCast(nic.Value, Dictionary(Of String, Object))
                Dim adapter As New VENetworkAdapter()
                adapter.Identifier = machine.NetworkAdapter.Count
                adapter.Order = adapter.Identifier
                adapter.Description = CStr(values("label"))
                adapter.MACAddress = CStr(values("mac_address"))
                machine.NetworkAdapter.Add(adapter.Order, adapter)
            Next
            ' Without allInfos the read stops after one request; the remaining steps cost three
            ' more.
            If Not allInfos Then Return machine

            Dim tools As Dictionary(Of String, Object) = m_Client.GetObject(path & "/tools")
            machine.ToolsVersion = CStr(tools("version"))
            ' Only CURRENT and NOT_INSTALLED are told apart; any other version status is reported
            ' as unknown.
            Select Case CStr(tools("version_status"))
                Case "CURRENT"
                    machine.ToolsStatus = VMToolsStatus.VMToolsCurrent
                Case "NOT_INSTALLED"
                    machine.ToolsStatus = VMToolsStatus.VMToolsNotInstalled
                Case Else
                    machine.ToolsStatus = VMToolsStatus.VMToolsUnknown
            End Select
            ' Guest requests give Nothing while the guest or its tools are not running. Identity
            ' and interfaces are therefore optional, and the data read above stays.
            Dim identity As Dictionary(Of String, Object) = TryCast(GetFromGuest(path & "/guest/identity"), Dictionary(Of String, Object))
            If identity IsNot Nothing Then
                Dim fullName As String = CStr(DirectCast(identity("full_name"), Dictionary(Of String, Object))("default_message"))
                ' An empty reported name keeps the configured guest type.
                If Not String.IsNullOrEmpty(fullName) Then machine.OSSystemname = fullName
                machine.OSHostName = CStr(identity("host_name"))
            End If
            Dim interfaces As Object() = TryCast(GetFromGuest(path & "/guest/networking/interfaces"), Object())
            If interfaces IsNot Nothing Then
                ' Guest interfaces are matched to adapters by MAC, ignoring case. An interface
                ' with no matching adapter or no IPv4 address changes nothing.
                For Each guestNic As Dictionary(Of String, Object) In interfaces
                    Dim mac As String = CStr(guestNic("mac_address"))
                    Dim adapter As VENetworkAdapter = machine.NetworkAdapter.Values.FirstOrDefault(Function(a) String.Equals(a.MACAddress, mac, StringComparison.OrdinalIgnoreCase))
                    Dim addresses As Object() = DirectCast(DirectCast(guestNic("ip"), Dictionary(Of String, Object))("ip_addresses"), Object())
                    ' The first address containing a dot counts as IPv4, so an IPv6 address listed
                    ' before an IPv4 one is passed over.
                    Dim ipv4 As String = addresses.Select(Function(a) CStr(DirectCast(a, Dictionary(Of String, Object))("ip_address"))).FirstOrDefault(Function(ip) ip.Contains("."))
                    If adapter IsNot Nothing AndAlso ipv4 IsNot Nothing Then adapter.IP_v4 = ipv4
                Next
            End If
            Return machine
        End Function

        ''' <summary>What the guest reports; Nothing while the guest or its tools do not run.</summary>
        Private Function GetFromGuest(ByVal path As String) As Object
            ' A 503 is read as the guest not answering and gives Nothing; any other error
            ' propagates.
            Try
                Return m_Client.GetValue(path)
            Catch ex As VSphereApiException When ex.StatusCode = 503
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Maps the API's power state text; any text other than the three known ones gives
        ''' powerState_Unknown.
        ''' </summary>
        Private Shared Function ToPowerState(ByVal state As String) As PowerState
            Select Case state
                Case "POWERED_ON"
                    Return PowerState.PoweredOn
                Case "POWERED_OFF"
                    Return PowerState.PoweredOff
                Case "SUSPENDED"
                    Return PowerState.Suspended
                Case Else
                    Return PowerState.powerState_Unknown
            End Select
        End Function

#End Region

#Region "Power"

        Public Overrides Function StartVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
            ' No power method here uses the Asynchron flag, and each call waits for the server's
            ' answer.
            Return PowerAction(VMObject, "/power?action=start")
        End Function

        Public Overrides Function StopVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
            Return PowerAction(VMObject, "/power?action=stop")
        End Function

        Public Overrides Function StopVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
            Return PowerAction(VMObject, "/power?action=stop")
        End Function

        Public Overrides Function PauseVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
            Return PowerAction(VMObject, "/power?action=suspend")
        End Function

        Public Overrides Function PauseVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
            Return PowerAction(VMObject, "/power?action=suspend")
        End Function

        Public Overrides Function ResetVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
            Return PowerAction(VMObject, "/power?action=reset")
        End Function

        Public Overrides Function ResetVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
            Return PowerAction(VMObject, "/power?action=reset")
        End Function

        Public Overrides Function GuestSystemReboot(ByVal VMObject As VirtualMachine) As VEFunctionsResult
            ' Guest reboot and shutdown go through the guest, so the server can refuse them with
            ' SERVICE_UNAVAILABLE, which PowerAction turns into VMToolsNotAvailable.
            Return PowerAction(VMObject, "/guest/power?action=reboot")
        End Function

        Public Overrides Function GuestSystemReboot(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
            Return PowerAction(VMObject, "/guest/power?action=reboot")
        End Function

        Public Overrides Function GuestSystemShutdown(ByVal VMObject As VirtualMachine) As VEFunctionsResult
            Return PowerAction(VMObject, "/guest/power?action=shutdown")
        End Function

        Public Overrides Function GuestSystemShutdown(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
            Return PowerAction(VMObject, "/guest/power?action=shutdown")
        End Function

        ''' <summary>
        ''' Asks the server for the action and reads the new power state into the machine. A state
        ''' that does not allow the action gives OperationNotPossible, a guest without running tools
        ''' VMToolsNotAvailable.
        ''' </summary>
        Private Function PowerAction(ByVal VMObject As VirtualMachine, ByVal action As String) As VEFunctionsResult
            ' A missing machine or identifier fails before any connection is tried.
            If VMObject Is Nothing OrElse String.IsNullOrEmpty(VMObject.Identifier) Then Return VEFunctionsResult.Failed
            If Not IsConnected() Then Return VEFunctionsResult.NoConnection
            Dim path As String = "/api/vcenter/vm/" & Uri.EscapeDataString(VMObject.Identifier)
            Try
                ' The state is read back after the action, so the caller's object shows what the
                ' server reports rather than the state the action aimed at. A failing read-back
                ' also lands in the catch below.
                m_Client.Post(path & action)
                VMObject.PowerStatus = ToPowerState(CStr(m_Client.GetObject(path)("power_state")))
                Return VEFunctionsResult.Success
            Catch ex As VSphereApiException
                LastErrorDescription = ex.Message
                Select Case ex.ErrorType
                    Case "NOT_ALLOWED_IN_CURRENT_STATE", "ALREADY_IN_DESIRED_STATE"
                        Return VEFunctionsResult.OperationNotPossible
                    Case "SERVICE_UNAVAILABLE"
                        Return VEFunctionsResult.VMToolsNotAvailable
                    Case Else
                        Return VEFunctionsResult.Failed
                End Select
            End Try
        End Function

#End Region

#Region "Console"

        ''' <summary>The address a console of the machine connects to: a WebMKS ticket, or the HTML5 web console with ConnectUsingHtml.</summary>
        Friend Function AcquireConsoleAddress(ByVal vmIdentifier As String) As String
            ' No connection check is made here, so a connected client is a precondition;
            ' GetConsole meets it by reading the machine first. A WEBMKS ticket is requested in
            ' either mode.
            Dim answer = DirectCast(m_Client.Post("/api/vcenter/vm/" & Uri.EscapeDataString(vmIdentifier) & "/console/tickets", New Dictionary(Of String, Object) From {{"type", "WEBMKS"}}), Dictionary(Of String, Object))
            Dim ticket As String = CStr(answer("ticket"))
            If Not ConnectUsingHtml Then Return ticket
            ' The web console address combines the base URL, the escaped machine identifier, the
            ' host and port taken from the base URL, and the escaped ticket.
            Return String.Format("{0}/ui/webconsole.html?vmId={1}&host={2}&ticket={3}", m_Client.BaseUrl, Uri.EscapeDataString(vmIdentifier), Uri.EscapeDataString(New Uri(m_Client.BaseUrl).Authority), Uri.EscapeDataString(ticket))
        End Function

#End Region

    End Class

End Namespace
