' Reads guest key/value data from a VM through a PowerShell script, maps guest power actions onto
' RequestStateChange, and drives a shared BackgroundWorker that processes queued TaskEntry items.
' Each power action has a one-argument overload that passes True for the asynchronous flag, and an
' overload that forwards the caller's flag. StartMonitoringJob queues a task, then reuses,
' replaces or creates the shared worker. The worker and the m_Heartbeat timestamp are Shared, so
' every instance of the connector uses the same worker.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Management
Imports System.Management.Automation
Imports System.Management.Automation.Language
Imports System.Runtime.Remoting.Messaging
Imports System.Text
Imports System.Threading
Imports prileno.VEPowershellHelper
Imports prileno.vVE


Partial Public Class MSHEnvironment
    Inherits vVE.VEConnector

#Region "Members"

#End Region

#Region "Additional functions"

    ''' <summary>
    ''' Builds a PowerShell hashtable literal that maps each requested key to $null. It puts that
    ''' literal into the PSSC_Read_GuestInfo template along with the escaped VM name, runs the
    ''' script, and copies the entries of each returned KvpMap hashtable into the dictionary. For
    ''' example, keys {"a","b"} become @{"a"=$null;"b"=$null}. An empty VM name or an empty key
    ''' array returns an empty dictionary without running anything.
    ''' </summary>
    Private Shared Function ReadGuestInfo(ByVal p_PowerShellHelper As CPowershellHelper, ByVal vmName As String, ByVal keys As String()) As Dictionary(Of String, String)
        Dim outstr As String

        Dim MshCommand As String

        Dim ReadGuestInfoCmdletResults As Collection(Of PSObject)

        Dim myGuestInfo As New Dictionary(Of String, String)

        If Not String.IsNullOrEmpty(vmName) AndAlso keys IsNot Nothing AndAlso keys.Length > 0 Then
            outstr = String.Empty
            For Each key As String In keys
                ' The first key starts the list, and each later key is preceded by a semicolon, so
                ' the literal never gets a leading or trailing separator.
                If String.IsNullOrEmpty(outstr) Then
                    outstr = """" & key & """" & "=" & "$null"
                Else
                    outstr = outstr & ";" & """" & key & """" & "=" & "$null"
                End If
            Next
            outstr = "@{" & outstr & "}"

            MshCommand = String.Format(My.Resources.PSSC_Read_GuestInfo, CodeGeneration.EscapeSingleQuotedStringContent(vmName), outstr)
            ReadGuestInfoCmdletResults = p_PowerShellHelper.ExecuteCommand(MshCommand, False)
            For Each mshObject As PSObject In ReadGuestInfoCmdletResults
                ' A result contributes only when its KvpMap property wraps a Hashtable; any other
                ' shape is skipped without error. If several results hold the same key, the later
                ' value overwrites the earlier one.
                If Not mshObject.Properties("KvpMap") Is Nothing AndAlso TypeOf mshObject.Properties("KvpMap").Value Is PSObject Then
                    Dim tmpObj As Object = CType(mshObject.Properties("KvpMap").Value, PSObject).BaseObject
                    Dim objtyp = tmpObj.GetType
                    If TypeOf tmpObj Is System.Collections.Hashtable Then
                        Dim customObject As System.Collections.Hashtable = CType(tmpObj, System.Collections.Hashtable)

                        For Each hashKey As Object In customObject.Keys
                            If customObject.Item(hashKey) IsNot Nothing Then
                                myGuestInfo(hashKey.ToString) = customObject.Item(hashKey).ToString
                            Else
                                ' A null guest value is still stored as Nothing, so callers can
                                ' tell "key returned but unset" apart from "key absent".
                                myGuestInfo(hashKey.ToString) = Nothing
                            End If
                        Next
                    End If
                End If
            Next
        End If

        Return myGuestInfo
    End Function

#End Region

#Region "VM state functions"

    ''' <summary>
    ''' Power actions differ only in the requested state passed to RequestStateChange. Without the
    ''' flag, the request runs asynchronously.
    ''' </summary>
    Public Overrides Function GuestSystemReboot(ByVal VMObject As VirtualMachine) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.RebootVM, True)
    End Function

    Public Overrides Function GuestSystemReboot(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.RebootVM, Asynchron)
    End Function

    Public Overrides Function GuestSystemShutdown(ByVal VMObject As VirtualMachine) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.ShutdownVM, True)
    End Function

    Public Overrides Function GuestSystemShutdown(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.ShutdownVM, Asynchron)
    End Function

    Public Overrides Function IsExistsVMOrTemplate(ByVal Name As String) As Boolean
        ' Existence means only that the name lookup returns something other than Nothing.
        Return GetVirtualMachineOrTemplateByName(Name, False) IsNot Nothing
    End Function

    Public Overrides Function PauseVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.PauseVM, True)
    End Function

    Public Overrides Function PauseVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.PauseVM, Asynchron)
    End Function

    Public Overrides Function ResetVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.ResetVM, True)
    End Function

    Public Overrides Function ResetVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
        Return RequestStateChange(VMObject, MSHEnvironment.VMRequestedStateChange.ResetVM, Asynchron)
    End Function

#End Region

#Region "Monitoring job"

    ''' <summary>
    ''' Works on a copy from CopyTaskList rather than on the live task list. It returns Nothing when
    ''' there are no tasks. Only StartFollowUp tasks add a line, so a non-empty list of other task
    ''' kinds yields an empty builder rather than Nothing.
    ''' </summary>
    Public Shared Function GetTaskListReadable() As StringBuilder
        Dim taskList As List(Of TaskEntry) = CopyTaskList()
        Dim taskText As StringBuilder

        If taskList Is Nothing OrElse taskList.Count = 0 Then
            GetTaskListReadable = Nothing
        Else
            taskText = New StringBuilder()
            For Each task As TaskEntry In taskList
                Select Case task.SuccessEvent
                    Case TaskSuccessEvent.StartFollowUp
                        taskText.AppendLine(task.VMName & ": " & MSHResources.GetString("TaskDescriptionStartFollowUp"))
                End Select
            Next
            GetTaskListReadable = taskText
        End If
    End Function

    Public Shared Sub StartMonitoringJob(ByVal TaskItem As TaskEntry)
        ' A Nothing TaskItem queues nothing but still lets the method restart the worker for tasks
        ' already in the list.
        If TaskItem IsNot Nothing Then
            AddToTasklist(TaskItem)
        End If

        Dim taskCount As Integer = TaskListCount
        ' Calls from a background thread, such as from inside the worker, only enqueue. The worker
        ' is created or restarted only from a foreground thread and only while tasks exist.
        If Not Thread.CurrentThread.IsBackground AndAlso taskCount <> 0 Then
            Dim now As DateTime
            Dim sinceHeartbeat As TimeSpan

            If m_bgwMonitoringJob IsNot Nothing AndAlso m_bgwMonitoringJob.IsBusy Then
                now = DateTime.Now
                sinceHeartbeat = now.Subtract(m_Heartbeat)
                ' A busy worker whose heartbeat is more than 30 seconds old is treated as stalled.
                ' CancelAsync only requests a stop, so the handlers are detached and the reference
                ' is dropped; the old worker's later events then no longer reach the shared
                ' handlers. A heartbeat taken 31 seconds ago triggers this, while one taken
                ' exactly 30 seconds ago does not.
                If sinceHeartbeat.TotalSeconds > 30 Then
                    m_bgwMonitoringJob.CancelAsync()
                    RemoveHandler m_bgwMonitoringJob.DoWork, AddressOf m_bgwMonitoringjob_DoWork
                    RemoveHandler m_bgwMonitoringJob.ProgressChanged, AddressOf m_bgwMonitoringJob_ProgressChanged
                    RemoveHandler m_bgwMonitoringJob.RunWorkerCompleted, AddressOf m_bgwMonitoringjob_RunWorkerCompleted
                    m_bgwMonitoringJob = Nothing
                End If
            End If

            ' A new worker is created, and its handlers attached, only when there is none or the
            ' stalled one was just discarded.
            If m_bgwMonitoringJob Is Nothing Then
                m_bgwMonitoringJob = New BackgroundWorker()
                m_bgwMonitoringJob.WorkerReportsProgress = True
                m_bgwMonitoringJob.WorkerSupportsCancellation = True
                AddHandler m_bgwMonitoringJob.DoWork, AddressOf m_bgwMonitoringjob_DoWork
                AddHandler m_bgwMonitoringJob.ProgressChanged, AddressOf m_bgwMonitoringJob_ProgressChanged
                AddHandler m_bgwMonitoringJob.RunWorkerCompleted, AddressOf m_bgwMonitoringjob_RunWorkerCompleted
            End If

            With m_bgwMonitoringJob
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                ' The IsBusy check avoids calling RunWorkerAsync on a running worker, which would
                ' throw. The heartbeat is reset first so the fresh run is not judged stalled on
                ' the next call.
                If Not .IsBusy Then
                    m_Heartbeat = DateTime.Now
                    .RunWorkerAsync()
                End If
            End With
        End If
    End Sub

#End Region

End Class
