Imports System.IO
Imports Panel = System.Windows.Forms.Panel
Imports Control = System.Windows.Forms.Control
Imports prileno.vVE
Imports prileno.vVE.vVM
Imports prileno.vVE.vVM.Frontend
Imports prileno.vVELogic

''' <summary>The vSphere connector against the vSphere stand-in server on 127.0.0.1.</summary>
Public Class ESXEnvironmentTests
    Implements IDisposable

    ''' <summary>
    ''' One datacenter with one folder, one host and two machines. web01 is in the Web folder, is
    ''' running, has tools fields and lists an IPv6 address before its IPv4 one. db01 has no folder,
    ''' is powered off and has no tools fields. The tests below depend on each of these differences.
    ''' </summary>
    Private Const Inventory As String = "{ ""user"": ""administrator@vsphere.local"", ""password"": ""secret"", ""datacenters"": [ {
        ""name"": ""DC1"", ""folders"": [ { ""name"": ""Web"" } ],
        ""hosts"": [ { ""name"": ""esx01.lab.local"", ""vms"": [
          { ""name"": ""web01"", ""folder"": ""Web"", ""guest_OS"": ""WINDOWS_9_SERVER_64"", ""guest_full_name"": ""Microsoft Windows Server 2019 (64-bit)"",
            ""host_name"": ""web01.lab.local"", ""power_state"": ""POWERED_ON"", ""memory_size_MiB"": 4096, ""tools_status"": ""CURRENT"", ""tools_version"": ""12352"",
            ""nics"": [ { ""mac_address"": ""00:50:56:01:02:03"", ""ip_addresses"": [ ""fe80::1"", ""10.1.0.11"" ] } ] },
          { ""name"": ""db01"", ""guest_OS"": ""RHEL_8_64"", ""power_state"": ""POWERED_OFF"",
            ""nics"": [ { ""mac_address"": ""00:50:56:01:02:04"", ""ip_addresses"": [ ""10.1.0.12"" ] } ] } ] } ] } ] }"

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own temporary inventory
    ''' file. This matters because the power test rewrites the file.
    ''' </summary>
    Private ReadOnly m_Path As String = Path.GetTempFileName()
    Private ReadOnly m_Server As VSphereStandIn.VSphereServer

    Public Sub New()
        ' The file must hold the inventory before the server is constructed from its path.
        File.WriteAllText(m_Path, Inventory)
        m_Server = New VSphereStandIn.VSphereServer(m_Path)
    End Sub

    ''' <summary>
    ''' Connection settings aimed at the running server's address. Passing any other password lets a
    ''' test exercise a refused login.
    ''' </summary>
    Private Function Environment(Optional password As String = "secret") As VirtualEnvironment
        Return New VirtualEnvironment With {.ServerAddress = m_Server.Address, .Username = "administrator@vsphere.local", .Password = password}
    End Function

    <Fact>
    Public Sub HostSyncReadsMachinesOfEveryHost()
        Dim machines = New ESXEnvironment(Environment()).GetVirtualMachines(True)

        Dim web01 = machines.Values.Single(Function(m) m.Name = "web01")
        Assert.Equal("esx01.lab.local", web01.VMHost.Name)
        Assert.Equal("Microsoft Windows Server 2019 (64-bit)", web01.OSSystemname)
        Assert.Equal("web01.lab.local", web01.OSHostName)
        Assert.Equal(4096L, web01.Memory)
        Assert.Equal("00:50:56:01:02:03", web01.NetworkAdapter.Values(0).MACAddress)
        Assert.Equal("10.1.0.11", web01.NetworkAdapter.Values(0).IP_v4)
        ' A stopped guest reports nothing: the configured guest OS stands in, with no address.
        Dim db01 = machines.Values.Single(Function(m) m.Name = "db01")
        Assert.Equal("RHEL_8_64", db01.OSSystemname)
        Assert.Null(db01.NetworkAdapter.Values(0).IP_v4)
    End Sub

    <Fact>
    Public Sub RefusedPasswordGivesNoMachines()
        ' A refused login comes back as Nothing rather than as an exception.
        Assert.Null(New ESXEnvironment(Environment("wrong")).GetVirtualMachines(True))
    End Sub

    <Fact>
    Public Sub ViewHoldsDatacenterFoldersAndMachines()
        Dim root = New ESXEnvironment(Environment()).GetVmAndTemplatesView(Nothing, True)

        ' Single also asserts that the root holds exactly one datacenter.
        Dim dc = root.Childs.Values.Single()
        Assert.Equal(VEStructureTypes.Datacenter, dc.MyType)
        ' db01 has no folder, so it hangs directly under the datacenter, while web01 sits under
        ' the Web folder child.
        Assert.Equal("db01", dc.VMsAndTemplates.Values.Single().Name)
        Dim web = dc.Childs.Values.Single()
        Assert.Equal("Web", web.Name)
        ' Entries in the view do not expose the machine directly; the VirtualMachine object is
        ' held in their "VirtualMachine" property.
        Dim machine = DirectCast(web.VMsAndTemplates.Values.Single().Properties("VirtualMachine"), VirtualMachine)
        Assert.Equal("10.1.0.11", machine.NetworkAdapter.Values(0).IP_v4)
    End Sub

    <Fact>
    Public Sub PowerActionsChangeTheServersState()
        Dim esx As New ESXEnvironment(Environment())
        Dim db01 = esx.GetVirtualMachines(False).Values.Single(Function(m) m.Name = "db01")

        Assert.Equal(VEFunctionsResult.Success, esx.StartVM(db01, True))
        Assert.Equal(PowerState.PoweredOn, esx.GetVirtualMachineOrTemplate(db01.Identifier, False).PowerStatus)
        ' db01 was the only powered-off machine, so no POWERED_OFF text remaining shows the start
        ' was written back to the inventory file.
        Assert.DoesNotContain("POWERED_OFF", File.ReadAllText(m_Path))
        ' A second start of a running machine is refused rather than treated as success.
        Assert.Equal(VEFunctionsResult.OperationNotPossible, esx.StartVM(db01, True))
        ' db01 has no guest tools, so the guest cannot be asked to shut down.
        Assert.Equal(VEFunctionsResult.VMToolsNotAvailable, esx.GuestSystemShutdown(db01))
    End Sub

    <Fact>
    Public Sub ConsoleOpensThroughTheServer()
        ' Unlike the other tests, this one constructs the environment empty and connects it
        ' afterwards.
        Dim esx As New ESXEnvironment()
        esx.ConnectEnvironment(Environment())
        Dim web01Id = esx.GetVirtualMachines(False).Values.Single(Function(m) m.Name = "web01").Identifier
        Dim panel As Control = New Panel()

        Dim result = VMwareLogicHelperClass.GetConsole(esx, web01Id, panel, True, Nothing)

        Assert.Equal(FunctionResults.Success, result.Result)
        Assert.Equal("web01", result.VMObject.Name)
        Dim console = DirectCast(panel.Controls(0), ESXConsoleControlBase)
        Assert.StartsWith(m_Server.Address.Replace("http://", "ws://") & "/ticket/", console.ConsoleAddress)
        ' A machine the server does not know: reached, but no machine and no console.
        Dim missing = VMwareLogicHelperClass.GetConsole(esx, "vm-99", New Panel(), True, Nothing)
        Assert.Equal(FunctionResults.Success, missing.Result)
        Assert.Null(missing.VMObject)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is stopped before the file it was built from is deleted.
        m_Server.Dispose()
        File.Delete(m_Path)
    End Sub
End Class
