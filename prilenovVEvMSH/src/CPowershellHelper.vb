Imports System.Collections.ObjectModel
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Security
Imports prileno.vVE

Namespace Global.prileno.VEPowershellHelper

    ''' <summary>A command failed on the SCVMM server; InnerException is the server's error.</summary>
    Public Class MSHPowerShellInvocationException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    ''' <summary>
    ''' PowerShell remoting (WinRM) to the SCVMM server of an environment. The commands of one helper
    ''' run in one remote runspace, so a $variable set by one command is seen by the next.
    ''' </summary>
    Public Class CPowershellHelper
        Implements IDisposable

        Private Const WSManPort As Integer = 5985
        Private Const ShellUri As String = "http://schemas.microsoft.com/powershell/Microsoft.PowerShell"
        Private m_Pool As RunspacePool
        Private m_PreparedForSCVMM As Boolean

        Public Property VirtualEnvironment As VirtualEnvironment
        Public Property ConnectedAddress As String
        Public Property Username As String
        Public Property Password As String

        Public Sub New(ByVal environment As VirtualEnvironment)
            Init(environment)
        End Sub

        ''' <summary>Binds the helper to the environment; a pool opened before is closed.</summary>
        Public Sub Init(ByVal environment As VirtualEnvironment)
            ClosePool()
            VirtualEnvironment = environment
            ConnectedAddress = environment.ServerAddress
            Username = environment.Username
            Password = environment.Password
        End Sub

        Public Function IsPowerShellAvailable() As Boolean
            Return m_Pool IsNot Nothing AndAlso m_Pool.RunspacePoolStateInfo.State = RunspacePoolState.Opened
        End Function

        ''' <summary>Opens the remote runspace on the server; a refused connection throws.</summary>
        Public Sub OpenRunspacePool()
            ClosePool()
            Dim securePassword As New SecureString()
            For Each c As Char In If(Password, String.Empty)
                securePassword.AppendChar(c)
            Next
            Dim port As Integer = If(VirtualEnvironment.Port > 0, VirtualEnvironment.Port, WSManPort)
            Dim connection As New WSManConnectionInfo(False, ConnectedAddress, port, "/wsman", ShellUri, New PSCredential(Username, securePassword))
            m_Pool = RunspaceFactory.CreateRunspacePool(1, 1, connection)
            m_Pool.Open()
        End Sub

        ''' <summary>Loads the VMM module in the remote runspace and connects it to the VMM service; False when that fails.</summary>
        Public Function PrepareForSCVMM() As Boolean
            Try
                If Not IsPowerShellAvailable() Then OpenRunspacePool()
                If Not m_PreparedForSCVMM Then
                    ExecuteCommand("Import-Module VirtualMachineManager" & vbLf & "Get-SCVMMServer -ComputerName localhost | Out-Null", False)
                    m_PreparedForSCVMM = True
                End If
                Return True
            Catch ex As Exception
                VEConnector.LastErrorDescription = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Runs a script; an error is thrown as MSHPowerShellInvocationException unless ignoreErrors, which gives no results.</summary>
        Public Function ExecuteCommand(ByVal command As String, ByVal ignoreErrors As Boolean) As Collection(Of PSObject)
            Using shell As PowerShell = PowerShell.Create()
                shell.RunspacePool = m_Pool
                shell.AddScript(command)
                Try
                    Return shell.Invoke()
                Catch ex As RuntimeException
                    If ignoreErrors Then Return New Collection(Of PSObject)
                    Throw New MSHPowerShellInvocationException(ex.Message, ex)
                End Try
            End Using
        End Function

        ''' <summary>Runs the commands as one script, so variables flow from one to the next.</summary>
        Public Function ExecuteCommands(ByVal commands As String()) As Collection(Of PSObject)
            Return ExecuteCommand(String.Join(vbLf, commands), False)
        End Function

        Private Sub ClosePool()
            If m_Pool IsNot Nothing Then m_Pool.Close()
            m_Pool = Nothing
            m_PreparedForSCVMM = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ClosePool()
        End Sub
    End Class

End Namespace
