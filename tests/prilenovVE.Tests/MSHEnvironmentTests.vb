Imports System.IO
Imports prileno.vVE
Imports prileno.vVE.vMSH
Imports prileno.vVELogic

''' <summary>The SCVMM connector against the System.Management.Automation stand-in and an inventory file.</summary>
Public Class MSHEnvironmentTests
    ''' <summary>
    ''' One host; web01, whose VMId differs from its ID and which has one adapter with an IPv4
    ''' address; a template without a host; and a machine and a template whose names contain an
    ''' apostrophe. Those two names are delimited with doubled double quotes because the other
    ''' attributes use single quotes.
    ''' </summary>
    Private Const Inventory As String =
        "<SCVMM ComputerName='scvmm01' UserName='LAB\admin' Password='secret'>" &
        "  <VMHost ID='6a1d7e3c-0000-4000-8000-000000000001' Name='hv01.lab.local' />" &
        "  <VM ID='0b8f4c2e-0000-4000-8000-000000000011' VMId='9c3e5a7b-0000-4000-8000-000000000021' Name='web01'" &
        "      HostName='hv01.lab.local' HostId='6a1d7e3c-0000-4000-8000-000000000001' HostType='VMHost' Status='Running'" &
        "      Generation='2' OperatingSystem='Windows Server 2019 Datacenter' HasVMAdditions='true' Memory='4096' CPUCount='2'>" &
        "    <VirtualNetworkAdapters>" &
        "      <Adapter MACAddress='00:15:5D:00:01:02' VirtualNetworkAdapterType='Synthetic' VMNetwork='Prod'>" &
        "        <IPv4Addresses><Item>10.0.0.5</Item></IPv4Addresses>" &
        "      </Adapter>" &
        "    </VirtualNetworkAdapters>" &
        "  </VM>" &
        "  <Template ID='0b8f4c2e-0000-4000-8000-000000000012' Name='win2019-template' Generation='2' />" &
        "  <VM ID='0b8f4c2e-0000-4000-8000-000000000013' Name=""Bob's PC"" HostName='hv01.lab.local' HostId='6a1d7e3c-0000-4000-8000-000000000001' HostType='VMHost' Status='Running' />" &
        "  <Template ID='0b8f4c2e-0000-4000-8000-000000000014' Name=""Bob's template"" Generation='2' />" &
        "</SCVMM>"

    Private Shared Function Connect(password As String) As MSHEnvironment
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, Inventory)
        ' The environment variable is process-wide, so the file written by the most recent call is
        ' the one in effect.
        Environment.SetEnvironmentVariable("SCVMM_INVENTORY", file)
        Dim env As New VirtualEnvironment With {.ServerAddress = "scvmm01", .Username = "LAB\admin", .Password = password}
        Dim msh As New MSHEnvironment(env)
        ' The credentials are checked here; the refused-credentials test relies on this call
        ' throwing.
        msh.ConnectEnvironment4Job(env)
        Return msh
    End Function

    <Fact>
    Public Sub SyncReadsMachinesWithHostMacIPv4AndConsoleId()
        Dim machines = Connect("secret").GetVirtualMachines(True)

        ' Machines are keyed by their ID. ConsoleIdentifier comes from VMId, which is a different
        ' value.
        Dim web01 = machines("0b8f4c2e-0000-4000-8000-000000000011")
        Assert.Equal("web01", web01.Name)
        Assert.Equal("hv01.lab.local", web01.VMHost.Name)
        Assert.Equal("9c3e5a7b-0000-4000-8000-000000000021", web01.ConsoleIdentifier)
        ' The inventory's Running status maps to PoweredOn.
        Assert.Equal(PowerState.PoweredOn, web01.PowerStatus)
        Assert.Equal("00:15:5D:00:01:02", web01.NetworkAdapter.Values(0).MACAddress)
        Assert.Equal("10.0.0.5", web01.NetworkAdapter.Values(0).IP_v4)
        ' A template has no host and is grouped under the templates placeholder.
        Assert.Equal("## TEMPLATES ##", machines("0b8f4c2e-0000-4000-8000-000000000012").VMHost.Name)
    End Sub

    <Fact>
    Public Sub RefusedCredentialsFailTheJobConnect()
        ' ThrowsAny accepts any exception type, so only the message is pinned down.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Connect("wrong"))
        Assert.Contains("Access is denied", ex.Message)
    End Sub

    <Fact>
    Public Sub PauseAndStopChangeTheServersStateAndStopIsRefusedWhenOff()
        Dim msh = Connect("secret")
        Dim web01 = msh.GetVirtualMachineOrTemplate("0b8f4c2e-0000-4000-8000-000000000011", False)

        ' A paused machine ends in the Paused state, which the wait for a synchronous pause must expect.
        Assert.Equal(VEFunctionsResult.Success, msh.PauseVM(web01, False))
        ' Each action is followed by a fresh read by identifier, because the earlier object only
        ' reflects the state at the time it was read.
        web01 = msh.GetVirtualMachineOrTemplate(web01.Identifier, False)
        Assert.Equal(PowerState.Paused, web01.PowerStatus)
        ' Starting a paused machine resumes it, which puts it back into a state that can be
        ' stopped.
        Assert.Equal(VEFunctionsResult.Success, msh.StartVM(web01, False))
        web01 = msh.GetVirtualMachineOrTemplate(web01.Identifier, False)

        Assert.Equal(VEFunctionsResult.Success, msh.StopVM(web01, False))
        web01 = msh.GetVirtualMachineOrTemplate(web01.Identifier, False)
        Assert.Equal(PowerState.PoweredOff, web01.PowerStatus)
        ' Stopping an already powered-off machine is refused.
        Assert.Equal(VEFunctionsResult.OperationNotPossible, msh.StopVM(web01, False))
    End Sub

    <Fact>
    Public Sub MachinesAndTemplatesWithAQuoteInTheNameAreFoundAndStoppedByName()
        Dim msh = Connect("secret")
        ' Lookup by name must cope with the apostrophe in the name, for machines and templates
        ' alike.
        Assert.Equal("0b8f4c2e-0000-4000-8000-000000000013", msh.GetVirtualMachineOrTemplateByName("Bob's PC", False).Identifier)
        Assert.Equal("0b8f4c2e-0000-4000-8000-000000000014", msh.GetVirtualMachineOrTemplateByName("Bob's template", False).Identifier)

        ' A machine known by name only is stopped through the by-name command.
        Dim bobsPC As New VirtualMachine("Bob's PC", False) With {.PowerStatus = PowerState.PoweredOn}
        ' This object comes from no server read and carries only a name and a PoweredOn status.
        Assert.Equal(VEFunctionsResult.Success, msh.StopVM(bobsPC, False))
        ' Rereading by name confirms that the server's state changed, not just the local object's.
        Assert.Equal(PowerState.PoweredOff, msh.GetVirtualMachineOrTemplateByName("Bob's PC", False).PowerStatus)
    End Sub
End Class
