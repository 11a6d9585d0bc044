' Stand-in for a vCenter/ESX server: serves hosts, folders and VMs of a JSON inventory over the vSphere Automation REST API shape.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

''' <summary>
''' The inventory (JSON) holds "user", "password" and "datacenters"; a datacenter has "name",
''' "folders" (each "name" with sub "folders") and "hosts"; a host has "name" and "vms"; a VM has
''' "name", "folder" ("A/B", below the datacenter's VM folder), "guest_OS", "guest_full_name",
''' "host_name", "power_state", "cpu_count", "memory_size_MiB", "tools_status", "tools_version"
''' and "nics" (each "mac_address" and "ip_addresses"). Power changes are saved to the file.
''' </summary>
Public NotInheritable Class VSphereServer
    Implements IDisposable

    Private Class Folder
        Public Id, Name, ParentId As String
    End Class

    Private Class VM
        Public Id, HostId, FolderId As String
        Public Data As Dictionary(Of String, Object)
    End Class

    Private ReadOnly m_Path As String
    Private ReadOnly m_Inventory As Dictionary(Of String, Object)
    Private ReadOnly m_Json As New JavaScriptSerializer()
    Private ReadOnly m_Listener As New HttpListener()
    Private ReadOnly m_Sessions As New HashSet(Of String)
    Private ReadOnly m_Datacenters As New List(Of Tuple(Of String, String, String)) ' id, name, vm folder id
    Private ReadOnly m_Hosts As New List(Of Tuple(Of String, String)) ' id, name
    Private ReadOnly m_Folders As New List(Of Folder)
    Private ReadOnly m_VMs As New List(Of VM)

    ''' <summary>The address to use as ESX host, "http://127.0.0.1:port".</summary>
    Public ReadOnly Property Address As String

    Public Sub New(inventoryPath As String, Optional port As Integer = 0)
        m_Path = inventoryPath
        m_Inventory = DirectCast(m_Json.DeserializeObject(File.ReadAllText(inventoryPath)), Dictionary(Of String, Object))
        LoadInventory()
        If port = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        Address = "http://127.0.0.1:" & port
        m_Listener.Prefixes.Add(Address & "/")
        m_Listener.Start()
        m_Listener.BeginGetContext(AddressOf OnRequest, Nothing)
    End Sub

    Private Sub LoadInventory()
        For Each dc As Dictionary(Of String, Object) In Items(m_Inventory, "datacenters")
            Dim vmFolder = AddFolder("vm", Nothing)
            m_Datacenters.Add(Tuple.Create("datacenter-" & (m_Datacenters.Count + 1), CStr(dc("name")), vmFolder.Id))
            AddFolders(Items(dc, "folders"), vmFolder.Id)
            For Each h As Dictionary(Of String, Object) In Items(dc, "hosts")
                Dim hostId = "host-" & (m_Hosts.Count + 1)
                m_Hosts.Add(Tuple.Create(hostId, CStr(h("name"))))
                For Each v As Dictionary(Of String, Object) In Items(h, "vms")
                    Dim folderId = vmFolder.Id
                    If v.ContainsKey("folder") Then
                        For Each part In CStr(v("folder")).Split("/"c)
                            folderId = m_Folders.First(Function(f) f.ParentId = folderId AndAlso f.Name = part).Id
                        Next
                    End If
                    m_VMs.Add(New VM With {.Id = "vm-" & (m_VMs.Count + 1), .HostId = hostId, .FolderId = folderId, .Data = v})
                Next
            Next
        Next
    End Sub

    Private Sub AddFolders(folders As IEnumerable(Of Object), parentId As String)
        For Each f As Dictionary(Of String, Object) In folders
            AddFolders(Items(f, "folders"), AddFolder(CStr(f("name")), parentId).Id)
        Next
    End Sub

    Private Function AddFolder(name As String, parentId As String) As Folder
        Dim folder As New Folder With {.Id = "group-v" & (m_Folders.Count + 1), .Name = name, .ParentId = parentId}
        m_Folders.Add(folder)
        Return folder
    End Function

    Private Shared Function Items(parent As Dictionary(Of String, Object), key As String) As IEnumerable(Of Object)
        Return If(parent.ContainsKey(key), DirectCast(parent(key), IEnumerable(Of Object)), New Object() {})
    End Function

    Private Sub OnRequest(result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = m_Listener.EndGetContext(result)
            m_Listener.BeginGetContext(AddressOf OnRequest, Nothing)
        Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException
            Return ' stopped
        End Try
        Dim status = 200
        Dim body As Object = Nothing
        Try
            SyncLock m_VMs
                body = Handle(context.Request, status)
            End SyncLock
        Catch ex As Exception
            status = 500
            body = ErrorBody("INTERNAL_SERVER_ERROR", ex.Message)
        End Try
        context.Response.StatusCode = status
        If body IsNot Nothing Then
            Dim bytes = Encoding.UTF8.GetBytes(m_Json.Serialize(body))
            context.Response.ContentType = "application/json"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        End If
        context.Response.Close()
    End Sub

    Private Function Handle(request As HttpListenerRequest, ByRef status As Integer) As Object
        Dim path = request.Url.AbsolutePath.TrimEnd("/"c)
        Dim query = request.QueryString
        Dim method = request.HttpMethod
        If path = "/api/session" AndAlso method = "POST" Then
            Dim expected = Convert.ToBase64String(Encoding.UTF8.GetBytes(CStr(m_Inventory("user")) & ":" & CStr(m_Inventory("password"))))
            If request.Headers("Authorization") <> "Basic " & expected Then
                status = 401
                Return ErrorBody("UNAUTHENTICATED", "Authentication required.")
            End If
            Dim token = Guid.NewGuid().ToString("N")
            m_Sessions.Add(token)
            status = 201
            Return token
        End If
        Dim session = request.Headers("vmware-api-session-id")
        ' Sessions never expire here, whereas a real vCenter session ends after staying idle for a
        ' while.
        If session Is Nothing OrElse Not m_Sessions.Contains(session) Then
            status = 401
            Return ErrorBody("UNAUTHENTICATED", "Authentication required.")
        End If
        If path = "/api/session" AndAlso method = "DELETE" Then
            m_Sessions.Remove(session)
            status = 204
            Return Nothing
        End If

        Dim m As Match
        If path = "/api/vcenter/datacenter" Then
            Return m_Datacenters.Select(Function(d) Obj("datacenter", d.Item1, "name", d.Item2)).ToList()
        End If
        m = Regex.Match(path, "^/api/vcenter/datacenter/([^/]+)$")
        If m.Success Then
            Dim dc = m_Datacenters.FirstOrDefault(Function(d) d.Item1 = m.Groups(1).Value)
            If dc Is Nothing Then Return NotFound(status)
            ' Only name and vm_folder are returned; the real datacenter detail also names its
            ' host, datastore and network folders.
            Return Obj("name", dc.Item2, "vm_folder", dc.Item3)
        End If
        If path = "/api/vcenter/folder" Then
            ' Only VM folders below a root are listed, each typed VIRTUAL_MACHINE, and
            ' parent_folders is compared as one value; the real list also holds root and other
            ' folder types and reads further filters such as type and names.
            Return m_Folders.Where(Function(f) f.ParentId IsNot Nothing AndAlso (query("parent_folders") Is Nothing OrElse f.ParentId = query("parent_folders"))).
                Select(Function(f) Obj("folder", f.Id, "name", f.Name, "type", "VIRTUAL_MACHINE")).ToList()
        End If
        If path = "/api/vcenter/host" Then
            ' Connection and power state are fixed here, whereas the real list reports each host's
            ' actual state.
            Return m_Hosts.Select(Function(h) Obj("host", h.Item1, "name", h.Item2, "connection_state", "CONNECTED", "power_state", "POWERED_ON")).ToList()
        End If
        If path = "/api/vcenter/vm" Then
            ' Only the hosts and folders filters are read, each as a single id; filters such as
            ' names or power_states, which the real API accepts, are ignored.
            Return m_VMs.Where(Function(v) (query("hosts") Is Nothing OrElse v.HostId = query("hosts")) AndAlso (query("folders") Is Nothing OrElse v.FolderId = query("folders"))).
                Select(Function(v) Obj("vm", v.Id, "name", v.Data("name"), "power_state", Value(v, "power_state", "POWERED_OFF"),
                                       "cpu_count", Value(v, "cpu_count", 1), "memory_size_MiB", Value(v, "memory_size_MiB", 0))).ToList()
        End If
        m = Regex.Match(path, "^/api/vcenter/vm/([^/]+)(/.*)?$")
        If Not m.Success Then Return NotFound(status)
        Dim vm = m_VMs.FirstOrDefault(Function(v) v.Id = m.Groups(1).Value)
        If vm Is Nothing Then Return NotFound(status)
        Dim state = CStr(Value(vm, "power_state", "POWERED_OFF"))
        Select Case m.Groups(2).Value
            Case ""
                Dim nics As New Dictionary(Of String, Object)
                For Each nic As Dictionary(Of String, Object) In Items(vm.Data, "nics")
                    nics((4000 + nics.Count).ToString()) = Obj("label", "Network adapter " & (nics.Count + 1), "mac_address", nic("mac_address"))
                Next
                Return Obj("name", vm.Data("name"), "guest_OS", Value(vm, "guest_OS", "OTHER_GUEST"), "power_state", state,
                           "cpu", Obj("count", Value(vm, "cpu_count", 1)), "memory", Obj("size_MiB", Value(vm, "memory_size_MiB", 0)), "nics", nics)
            Case "/tools"
                Return Obj("version_status", Value(vm, "tools_status", "NOT_INSTALLED"), "version", Value(vm, "tools_version", ""),
                           "run_state", If(state = "POWERED_ON" AndAlso CStr(Value(vm, "tools_status", "NOT_INSTALLED")) <> "NOT_INSTALLED", "RUNNING", "NOT_RUNNING"))
            Case "/guest/identity", "/guest/networking/interfaces"
                ' The guest reports only while it runs with its tools.
                If state <> "POWERED_ON" OrElse CStr(Value(vm, "tools_status", "NOT_INSTALLED")) = "NOT_INSTALLED" Then
                    status = 503
                    Return ErrorBody("SERVICE_UNAVAILABLE", "The guest tools are not running.")
                End If
                If m.Groups(2).Value = "/guest/identity" Then
                    Return Obj("name", Value(vm, "guest_OS", "OTHER_GUEST"), "full_name", Obj("default_message", Value(vm, "guest_full_name", "")), "host_name", Value(vm, "host_name", ""))
                End If
                Return Items(vm.Data, "nics").Cast(Of Dictionary(Of String, Object)).Select(Function(nic) Obj("mac_address", nic("mac_address"),
                    "ip", Obj("ip_addresses", Items(nic, "ip_addresses").Select(Function(ip) Obj("ip_address", ip, "state", "PREFERRED")).ToList()))).ToList()
            ' The HTTP method is not checked here: any request runs the action from the query, so
            ' a GET, which reads the power state on the real API, gets 400 for its missing action.
            Case "/power", "/guest/power"
                Return PowerAction(vm, state, m.Groups(2).Value = "/guest/power", query("action"), status)
            Case "/console/tickets"
                status = 201
                Return Obj("ticket", Address.Replace("http://", "ws://") & "/ticket/" & Guid.NewGuid().ToString("N"))
        End Select
        Return NotFound(status)
    End Function

    ''' <summary>start/stop/suspend/reset, or in the guest shutdown/reboot/standby; the new state is saved.</summary>
    Private Function PowerAction(vm As VM, state As String, guest As Boolean, action As String, ByRef status As Integer) As Object
        Dim allowedFrom As String()
        Dim newState As String
        Select Case If(guest, "guest-", "") & action
            Case "start" : allowedFrom = {"POWERED_OFF", "SUSPENDED"} : newState = "POWERED_ON"
            Case "stop" : allowedFrom = {"POWERED_ON", "SUSPENDED"} : newState = "POWERED_OFF"
            Case "suspend" : allowedFrom = {"POWERED_ON"} : newState = "SUSPENDED"
            Case "reset" : allowedFrom = {"POWERED_ON"} : newState = "POWERED_ON"
            ' Guest operations take effect at once here, whereas on the real API the guest carries
            ' them out after the call returns.
            Case "guest-shutdown" : allowedFrom = {"POWERED_ON"} : newState = "POWERED_OFF"
            Case "guest-reboot" : allowedFrom = {"POWERED_ON"} : newState = "POWERED_ON"
            Case "guest-standby" : allowedFrom = {"POWERED_ON"} : newState = "SUSPENDED"
            Case Else
                status = 400
                Return ErrorBody("INVALID_ARGUMENT", "Unknown action " & action & ".")
        End Select
        If Not allowedFrom.Contains(state) Then
            status = 400
            Return ErrorBody(If(state = newState, "ALREADY_IN_DESIRED_STATE", "NOT_ALLOWED_IN_CURRENT_STATE"), "The virtual machine is " & state & ".")
        End If
        If guest AndAlso CStr(Value(vm, "tools_status", "NOT_INSTALLED")) = "NOT_INSTALLED" Then
            status = 503
            Return ErrorBody("SERVICE_UNAVAILABLE", "The guest tools are not running.")
        End If
        vm.Data("power_state") = newState
        File.WriteAllText(m_Path, m_Json.Serialize(m_Inventory))
        status = 204
        Return Nothing
    End Function

    Private Shared Function Value(vm As VM, key As String, fallback As Object) As Object
        Return If(vm.Data.ContainsKey(key), vm.Data(key), fallback)
    End Function

    Private Shared Function Obj(ParamArray pairs As Object()) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)
        For i = 0 To pairs.Length - 1 Step 2
            result(CStr(pairs(i))) = pairs(i + 1)
        Next
        Return result
    End Function

    Private Shared Function ErrorBody(errorType As String, message As String) As Object
        Return Obj("error_type", errorType, "messages", {Obj("default_message", message)})
    End Function

    Private Shared Function NotFound(ByRef status As Integer) As Object
        status = 404
        Return ErrorBody("NOT_FOUND", "The object does not exist.")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Close()
    End Sub
End Class
