' Stand-in for System.Management.Automation: PowerShell and remote runspace pools (only the members the SCVMM code uses).
Imports System.Collections.ObjectModel

Namespace System.Management.Automation.Runspaces

    ''' <summary>Where a remote runspace connects to.</summary>
    Public MustInherit Class RunspaceConnectionInfo
        Public MustOverride ReadOnly Property ComputerName As String
        Public MustOverride ReadOnly Property Credential As PSCredential
    End Class

    ''' <summary>A WS-Management (PowerShell remoting) connection.</summary>
    Public NotInheritable Class WSManConnectionInfo
        Inherits RunspaceConnectionInfo
        Private ReadOnly m_ComputerName As String
        Private ReadOnly m_Credential As PSCredential

        ''' <summary>
        ''' The SSL flag, port, application name and shell URI are ignored in this stub, whereas the
        ''' real class builds its connection address from them.
        ''' </summary>
        Public Sub New(useSsl As Boolean, computerName As String, port As Integer, appName As String, shellUri As String, credential As PSCredential)
            m_ComputerName = computerName
            m_Credential = credential
        End Sub

        Public Overrides ReadOnly Property ComputerName As String
            Get
                Return m_ComputerName
            End Get
        End Property

        Public Overrides ReadOnly Property Credential As PSCredential
            Get
                Return m_Credential
            End Get
        End Property
    End Class

    Public Enum RunspacePoolState
        BeforeOpen
        Opening
        Opened
        Closed
        Closing
        Broken
    End Enum

    Public NotInheritable Class RunspacePoolStateInfo
        Friend Sub New(state As RunspacePoolState)
            Me.State = state
        End Sub
        Public ReadOnly Property State As RunspacePoolState
    End Class

    ''' <summary>Runspaces on the remote computer; its commands share one set of variables.</summary>
    Public NotInheritable Class RunspacePool
        Implements IDisposable
        Private ReadOnly m_ConnectionInfo As RunspaceConnectionInfo
        Private m_State As RunspacePoolState = RunspacePoolState.BeforeOpen
        Friend Server As VmmServer
        Friend ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(connectionInfo As RunspaceConnectionInfo)
            m_ConnectionInfo = connectionInfo
        End Sub

        Public ReadOnly Property RunspacePoolStateInfo As RunspacePoolStateInfo
            Get
                Return New RunspacePoolStateInfo(m_State)
            End Get
        End Property

        ''' <summary>Connects to the computer; a refused connection leaves the pool Broken and throws.</summary>
        Public Sub Open()
            m_State = RunspacePoolState.Opening
            Try
                Server = VmmServer.Connect(m_ConnectionInfo.ComputerName, m_ConnectionInfo.Credential)
                m_State = RunspacePoolState.Opened
            Catch
                m_State = RunspacePoolState.Broken
                Throw
            End Try
        End Sub

        Public Sub Close()
            Server = Nothing
            Variables.Clear()
            m_State = RunspacePoolState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public NotInheritable Class RunspaceFactory
        ''' <summary>
        ''' Both runspace counts are ignored in this stub, unlike the real factory, which sizes the
        ''' pool with them.
        ''' </summary>
        Public Shared Function CreateRunspacePool(minRunspaces As Integer, maxRunspaces As Integer, connectionInfo As RunspaceConnectionInfo) As RunspacePool
            If connectionInfo Is Nothing Then Throw New ArgumentNullException(NameOf(connectionInfo))
            Return New RunspacePool(connectionInfo)
        End Function
    End Class

End Namespace

Namespace System.Management.Automation

    ''' <summary>A pipeline of script text run in a runspace pool.</summary>
    Public NotInheritable Class PowerShell
        Implements IDisposable
        Private ReadOnly m_Scripts As New List(Of String)

        Private Sub New()
        End Sub

        Public Shared Function Create() As PowerShell
            Return New PowerShell()
        End Function

        Public Property RunspacePool As Runspaces.RunspacePool

        Public Function AddScript(script As String) As PowerShell
            m_Scripts.Add(script)
            Return Me
        End Function

        ''' <summary>Runs the scripts on the remote computer; a failing command throws a RemoteException.</summary>
        Public Function Invoke() As Collection(Of PSObject)
            If RunspacePool Is Nothing OrElse RunspacePool.RunspacePoolStateInfo.State <> Runspaces.RunspacePoolState.Opened Then
                Throw New InvalidOperationException("The runspace pool is not open.")
            End If
            Dim results As New Collection(Of PSObject)
            ' Each added script runs on its own and the outputs are joined here, unlike the real
            ' class, where later commands of one pipeline take the earlier output as input.
            For Each script In m_Scripts
                For Each obj In RunspacePool.Server.Execute(script, RunspacePool.Variables)
                    results.Add(obj)
                Next
            Next
            Return results
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Scripts.Clear()
        End Sub
    End Class

End Namespace
