''' <summary>A server task the connector monitors until it ends.</summary>
Public Class TaskEntry
    Public TaskIdentifier As String
    Public VMIdentifier As String
    Public VMName As String
    Public VMDBIndex As Integer = -1
    Public VirtualEnvironment As VirtualEnvironment
    Public SuccessEvent As TaskSuccessEvent
    ''' <summary>Environment.TickCount when monitoring saw the task running; 0 before.</summary>
    Public TimeStamp As Integer
    Public Progress As Integer

    Public Sub New(ByVal taskIdentifier As String, ByVal vmIdentifier As String, ByVal vmName As String, ByVal vmDBIndex As Integer,
                   ByVal virtualEnvironment As VirtualEnvironment, ByVal successEvent As TaskSuccessEvent)
        Me.TaskIdentifier = taskIdentifier
        Me.VMIdentifier = vmIdentifier
        Me.VMName = vmName
        Me.VMDBIndex = vmDBIndex
        Me.VirtualEnvironment = virtualEnvironment
        Me.SuccessEvent = successEvent
    End Sub
End Class

''' <summary>Outcome of a clone or create job.</summary>
Public Class CopyResult
    Public Result As CloneCreateResults
    Public TargetMachine As VirtualMachine
    Public ErrorDescription As String
End Class

Namespace Global.prileno.vVELogic

    ''' <summary>Result of an action of a connector; Successful is the same result as Success.</summary>
    Public Enum VEFunctionsResult
        Success = 0
        Failed
        NoConnection
        OperationNotPossible
        PSScriptsExecutionFailed
        PowerShellNotAvailable
        VMToolsNotAvailable
        Successful = Success
    End Enum

    ''' <summary>State of a task on the server.</summary>
    Public Class TaskItem
        Public TaskIdentifier As String
        Public State As prileno.vVE.TaskStatus = prileno.vVE.TaskStatus.Unknown
        Public Progress As Integer
        ''' <summary>Identifier of the object the task made or acted on.</summary>
        Public EntityIdentifier As String
        Public ErrorMessage As String
    End Class

    ''' <summary>A task with its description, times and owner.</summary>
    Public Class TaskItemComplete
        Inherits TaskItem
        Public TaskDescription As String
        Public StateDescription As String
        Public EntityName As String
        Public ReasonUsername As String
        Public StartTime As DateTime
        Public EndTime As DateTime
    End Class

    ''' <summary>An event of the environment.</summary>
    Public Class VEEvent
    End Class

    ''' <summary>An alarm of the environment.</summary>
    Public Class VEAlarm
    End Class

End Namespace
