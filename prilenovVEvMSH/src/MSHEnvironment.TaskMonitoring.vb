Imports System.Threading
Imports System.ComponentModel
Imports prileno.Tools
Imports prileno.Tools.WMI
Imports prileno.Tools.Windows
Imports prileno.Tools.Exceptions
Imports System.Management.Automation
Imports prileno.ServiceConnector
Imports prileno.Tools.Network
Imports System.Text
Imports System.Net.Sockets
Imports System.Resources
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports prileno.Tools.Storage
Imports prileno.Tools.Appliance
Imports prileno.Tools.Deployment.ConfigMgr
Imports prileno.Tools.ActiveDirectory

Partial Public Class MSHEnvironment
    Inherits VEConnector


    ''' <summary>
    ''' Polls every queued job until the shared task list is empty. The stage of each job is sent to
    ''' ProgressChanged as a progress code: 1 is a heartbeat, 10 refreshes a VM's power status, 20
    ''' is a timeout, 30 a failure, 40 a cancel, 50 removes an entry with an optional result, and
    ''' 100 means the worker is done. DoWork is Shared, so it builds its own PowerShell helper
    ''' instead of using m_PowerShellHelper.
    ''' </summary>
    Private Shared Sub m_bgwMonitoringjob_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim vmPShelper As CPowershellHelper = Nothing
        Try
            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)

            Dim taskItem As TaskItemComplete
            Dim virtEnv As VirtualEnvironment
            Dim virtMC As VirtualMachine

            'Loop through all tasks, until task list is empty.
            Do While TaskListCount <> 0
                'Tell the worker we are still alive and working (this has timeout)
                worker.ReportProgress(1)

                'If BW was cancelled, stop working
                If worker.CancellationPending Then Exit Do

                ' The pass runs over a copy, so RemoveTaskEntry and the AddToTasklist calls made
                ' from ProgressChanged can change the real list mid-pass without breaking this For
                ' Each.
                Dim TaskList As List(Of TaskEntry) = CopyTaskList()
                For Each taskEntry As TaskEntry In TaskList
                    worker.ReportProgress(1)
                    ' Null entries are skipped but never removed, so they stay in TaskListCount.
                    If taskEntry Is Nothing Then Continue For

                    'Check if the virtual environment is set. 
                    virtEnv = taskEntry.VirtualEnvironment
                    ' Without a server address no helper can be built. Code 50 with no result only
                    ' refreshes the heartbeat in the handler, so the entry is dropped without a
                    ' separate error event.
                    If virtEnv Is Nothing OrElse String.IsNullOrEmpty(virtEnv.ServerAddress) Then
                        'If the virtual environment is not set, remove the tasklist entry.
                        'Make sure to report progress so the user is notified of this error
                        RemoveTaskEntry(worker, taskEntry, 50, Nothing)
                        If worker.CancellationPending Then Exit Do
                        Continue For
                    End If

                    'Check if the Powershell environment is set correctly. If not, update.
                    If vmPShelper Is Nothing OrElse vmPShelper.ConnectedAddress <> virtEnv.ServerAddress OrElse
                        vmPShelper.Username <> virtEnv.Username OrElse vmPShelper.Password <> virtEnv.Password Then
                        worker.ReportProgress(1) 'Reset the heartbeat in the publisher, just in case. This part is rare and could take a long(er) time to test together
                        If vmPShelper IsNot Nothing Then vmPShelper.Dispose()
                        vmPShelper = New CPowershellHelper(virtEnv)
                        worker.ReportProgress(1) 'Reset the heartbeat in the publisher, just in case. This part is rare and could take a long(er) time to test together
                        vmPShelper.PrepareForSCVMM()
                    End If
                    worker.ReportProgress(1) 'Reset the heartbeat in the publisher, just in case. The previous call should not take this long

                    ' GetTaskStatusViaPSHelper always returns a TaskItemComplete, so this
                    ' DirectCast holds.
                    taskItem = DirectCast(GetTaskStatusViaPSHelper(vmPShelper, _
                                                  taskEntry.TaskIdentifier, _
                                                  taskEntry.VMIdentifier, _
                                                  VEStructureTypes.Undefined), TaskItemComplete)

                    worker.ReportProgress(1)
                    ' The status call leaves TaskIdentifier empty only when the entry's own
                    ' identifier is empty, so such an entry could never be polled successfully.
                    If taskItem Is Nothing OrElse String.IsNullOrEmpty(taskItem.TaskIdentifier) Then
                        'Something went badly wrong!
                        'Well... We can ignore it and try again... and again...
                        'But if the powershell call for GetTaskStatus is broken (Taskitem cannot change to null), this leads to an endless loop!
                        'Seeing this slow down our monitoring, for say issues in our environment or SCVMM server, this could also lead to 
                        'multiple jobs (and multiple jobs groups) running at once, due to switching to another VE, and hence not finding this task in it's own list.
                        'If we remove it from the list, we alert the user (since we updated progress), but no stopping checking for the task later.
                        RemoveTaskEntry(worker, taskEntry, 50, Nothing)
                        If worker.CancellationPending Then Exit Do
                        Continue For
                    End If

                    'Check job's current status and act on it
                    virtMC = Nothing
                    ' Failed and Canceled end monitoring. The error event (30 or 40) is reported
                    ' before the entry is removed with its result (50).
                    If taskItem.State = TaskStatus.Failed OrElse taskItem.State = TaskStatus.Canceled Then
                        'First make sure to update the VM ID
                        'When we add a task, we might not have the VM ID. 
                        'This is the case for ex: clone vm task with a find on the descriptor. 
                        'In some cases, PolicyCheck returns a single descriptor, the others are processed through
                        'interfaceSCVMM.CheckPolicy, and we specify the target VM ID. 
                        'However, in somes cases, in PolicyCheck we return multiple descriptors and here a task will 
                        'be added without the target VM ID.
                        If String.IsNullOrEmpty(taskEntry.VMIdentifier) Then
                            taskEntry.VMIdentifier = taskItem.EntityIdentifier
                        End If

                        ' The layout is fixed: index 0 is the TaskItemComplete, index 1 is the
                        ' TaskEntry. ProgressChanged checks for Length = 2 and casts in this
                        ' order.
                        Dim holder(1) As Object
                        holder(0) = taskItem
                        holder(1) = taskEntry
                        If taskItem.State = TaskStatus.Failed Then
                            worker.ReportProgress(30, holder)
                        ElseIf taskItem.State = TaskStatus.Canceled Then
                            worker.ReportProgress(40, holder)
                        End If

                        worker.ReportProgress(1)

                        ' The job's ResultObjectID is preferred over the stored VM identifier,
                        ' which may be empty or stale.
                        If Not String.IsNullOrEmpty(taskItem.EntityIdentifier) Then
                            virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskItem.EntityIdentifier, True, False)
                        Else
                            virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskEntry.VMIdentifier, True, False)
                        End If

                        If virtMC Is Nothing Then
                            ' Fallback built from the entry, so the result event still carries a
                            ' name and identifier when the lookup finds nothing.
                            virtMC = New VirtualMachine(taskEntry.VMName, False)
                            virtMC.Identifier = taskEntry.VMIdentifier
                        End If
                        ' The database index always comes from the entry, even when the machine
                        ' was found on the server.
                        virtMC.DBIndex = taskEntry.VMDBIndex

                        'For CloneVM the first event will be re-ran if there is a follow up job
                        If taskEntry.SuccessEvent = TaskSuccessEvent.CloneVMFollowUpJob Then
                            e.Result = New KeyValuePair(Of TaskSuccessEvent, VirtualMachine)(TaskSuccessEvent.CloneVM, virtMC)
                        Else
                            e.Result = New KeyValuePair(Of TaskSuccessEvent, VirtualMachine)(taskEntry.SuccessEvent, virtMC)
                        End If

                        ' The result goes out as code 50. Because a CloneVMFollowUpJob was turned
                        ' into CloneVM above, the handler raises the clone event and queues no
                        ' further follow-up jobs.
                        RemoveTaskEntry(worker, taskEntry, 50, e.Result)
                        If worker.CancellationPending Then Exit Do
                        Continue For
                    End If

                    ' A job that is not found is not treated as failed right away. The server may
                    ' not list it yet, or may already have purged it.
                    If taskItem.State = TaskStatus.NotFound Then
                        'The job no longer exists, it will be removed from tasklist once it has timed out
                        If taskEntry.TimeStamp = 0 Then taskEntry.TimeStamp = Environment.TickCount
                        If taskEntry.TimeStamp > 0 AndAlso taskEntry.TimeStamp < (Environment.TickCount - 600000) Then
                            ' 600000 ms is 10 minutes. For example, with TimeStamp = 2,000,000 the
                            ' error and removal happen on the first pass after tick 2,600,000. A job
                            ' never seen running is stamped on its first missing pass, so it times out too.
                            EventTaskErrorOccurred(taskEntry.VMName, _
                                                   DirectCast(taskItem, TaskItem).ErrorMessage, _
                                                   taskEntry.VMName, _
                                                   taskEntry.VMDBIndex, _
                                                   taskEntry.VMIdentifier, _
                                                   Nothing, _
                                                   taskEntry.VirtualEnvironment.ServerAddress, _
                                                   taskEntry.VirtualEnvironment.DBIndex, _
                                                   VirtualEnvironmentType.MSH)
                            RemoveTaskEntry(worker, taskEntry, 50, Nothing)
                            If worker.CancellationPending Then Exit Do
                            Continue For
                        End If
                        worker.ReportProgress(1)
                        If worker.CancellationPending Then Exit Do
                        Continue For
                    End If

                    ' Each success event needs a different kind of object lookup before the result
                    ' is handed to ProgressChanged.
                    If taskItem.State = TaskStatus.Completed Then
                        'Job completed
                        Select Case taskEntry.SuccessEvent
                            Case TaskSuccessEvent.CloneVM, TaskSuccessEvent.NewVM, TaskSuccessEvent.CloneVMFollowUpJob
                                ' With no result object ID, the lookup falls back to the name,
                                ' which is the only key a clone or new VM has before it exists.
                                If taskItem.EntityIdentifier IsNot Nothing Then
                                    virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskItem.EntityIdentifier, True, False)
                                Else
                                    virtMC = GetVirtualMachineOrTemplateByNameViaPSHelper(vmPShelper, taskEntry.VMName, True)
                                End If
                            Case TaskSuccessEvent.StartVMTemplate
                                virtMC = GetVirtualMachineOrTemplateByNameViaPSHelper(vmPShelper, taskEntry.VMName, True)
                            Case TaskSuccessEvent.NewVMTemplate
                                ' No identifier comes from the job here; the entry's identifier is
                                ' used as is.
                                virtMC = New VirtualMachine(taskEntry.VMName, False) 'Pass false so we don't try to query it from SCVMM
                                virtMC.Identifier = taskEntry.VMIdentifier
                            Case Else
                                virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskEntry.VMIdentifier, True, False)
                        End Select

                        If virtMC IsNot Nothing Then
                            virtMC.DBIndex = taskEntry.VMDBIndex
                            ' The handler reads VMVirtualEnvironment for StartVMTemplate and for
                            ' follow-up jobs, so it must be set before the result is reported.
                            virtMC.VMVirtualEnvironment = virtEnv
                        End If

                        ' virtMC may still be Nothing. The handler skips a Nothing value, so the
                        ' entry is removed with no success event.
                        e.Result = New KeyValuePair(Of TaskSuccessEvent, VirtualMachine)(taskEntry.SuccessEvent, virtMC)
                        RemoveTaskEntry(worker, taskEntry, 50, e.Result)
                        If worker.CancellationPending Then Exit Do
                        Continue For
                    End If

                    ' TimeStamp 0 marks the first pass that sees the job running, unless a pass that
                    ' did not find the job has already stamped it.
                    If taskEntry.TimeStamp = 0 Then
                        'If Timestamp is 0, we are just starting monitoring this job
                        taskEntry.TimeStamp = Environment.TickCount
                        ' Progress is reset so the comparison below starts from 0. Any real
                        ' progress then restamps the entry on this same pass.
                        taskEntry.Progress = 0

                        'Update the screen, start a clone VM task does not paint the VM as pending status on the screen
                        If Not String.IsNullOrEmpty(taskEntry.VMIdentifier) Then
                            virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskEntry.VMIdentifier, True, False)
                            If virtMC IsNot Nothing Then
                                ' Code 10 makes the handler refresh the machine's power status, so
                                ' the screen shows the pending state while the job runs.
                                worker.ReportProgress(10, virtMC)
                            End If
                        End If
                    End If

                    ' Only a change in progress resets the clock. Running, Canceling and Unknown
                    ' jobs all reach this check.
                    If taskItem.Progress <> taskEntry.Progress Then
                        'If Progress status is different, update Timestamp
                        taskEntry.Progress = taskItem.Progress
                        taskEntry.TimeStamp = Environment.TickCount
                    ElseIf taskEntry.TimeStamp < (Environment.TickCount - 3600000) Then
                        'Progress hasn't changed for 60 minutes
                        Dim holder(1) As Object
                        holder(0) = taskItem
                        holder(1) = taskEntry

                        'Give a user readable timeout message
                        CType(taskItem, TaskItem).ErrorMessage = "The task with id " & taskEntry.TaskIdentifier & " has not changed progress in 60 minutes."

                        ' The message is set first because the handler reads ErrorMessage from
                        ' holder(0).
                        worker.ReportProgress(20, holder)
                        worker.ReportProgress(1)

                        If Not String.IsNullOrEmpty(taskItem.EntityIdentifier) Then
                            virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskItem.EntityIdentifier, True, False)
                        Else
                            virtMC = GetVirtualMachineOrTemplateViaPSHelper(vmPShelper, taskEntry.VMIdentifier, True, False)
                        End If

                        If virtMC Is Nothing Then
                            virtMC = New VirtualMachine(taskEntry.VMName, False)
                        End If
                        virtMC.DBIndex = taskEntry.VMDBIndex

                        'For CloneVM the first event will be re-ran if there is a follow up job
                        If taskEntry.SuccessEvent = TaskSuccessEvent.CloneVMFollowUpJob Then
                            e.Result = New KeyValuePair(Of TaskSuccessEvent, VirtualMachine)(TaskSuccessEvent.CloneVM, virtMC)
                        Else
                            e.Result = New KeyValuePair(Of TaskSuccessEvent, VirtualMachine)(taskEntry.SuccessEvent, virtMC)
                        End If
                        RemoveTaskEntry(worker, taskEntry, 50, e.Result)
                        If worker.CancellationPending Then Exit Do
                        Continue For
                    End If

                    worker.ReportProgress(1)
                    If worker.CancellationPending Then Exit Do
                Next

                'Sleep 5 seconds
                worker.ReportProgress(1)
                ' The heartbeat is not refreshed during this 5 second sleep. Any timeout that
                ' watches m_Heartbeat must allow for the sleep plus the longest single step.
                Thread.Sleep(5000)
            Loop

            ' Report worker is done now
            worker.ReportProgress(100)
        Finally
            If vmPShelper IsNot Nothing Then vmPShelper.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The entry leaves the list before the report. When the handler runs, the entry is already
    ''' gone, and the handler may add follow-up entries for the same VM.
    ''' </summary>
    Private Shared Sub RemoveTaskEntry(ByVal worker As BackgroundWorker, ByVal taskEntry As TaskEntry, _
                                       ByVal progress As Integer, ByVal userState As Object)
        RemoveFromTaskList(taskEntry)
        worker.ReportProgress(progress, userState)
    End Sub

    ''' <summary>
    ''' Runs for every ReportProgress call. It refreshes the heartbeat first, then turns the
    ''' progress codes into events. Exceptions are swallowed, so one bad message does not stop later
    ''' ones.
    ''' </summary>
    Private Shared Sub m_bgwMonitoringJob_ProgressChanged(ByVal sender As Object, _
                                                          ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            'Set the heartbeat to now because m_bgwMonitoringJob or a child has just reported progress
            m_Heartbeat = DateTime.Now

            ' UserState must be a VirtualMachine. Anything else is ignored.
            If e.ProgressPercentage = 10 Then
                'A check has been made to refresh a power status for any task, this update is done in the publisher because otherwise we have to push a virtual environment object
                'with any event message, which is not always desired
                If TypeOf e.UserState Is VirtualMachine Then
                    EventRefreshVMPowerStatus(DirectCast(e.UserState, VirtualMachine), VirtualEnvironmentType.MSH)
                End If

            ElseIf e.ProgressPercentage = 20 Then
                'A task has timed out and an eventTaskMonitoringTimeoutOccurred is raised for the task
                'Raise an error specific for this monitoring issue
                If TypeOf e.UserState Is Object() Then
                    ' Codes 20, 30 and 40 need the two-element holder built in DoWork. Any other
                    ' shape raises no event.
                    Dim holder() As Object = DirectCast(e.UserState, Object())
                    If holder.Length = 2 Then
                        Dim taskItem As TaskItemComplete = DirectCast(holder(0), TaskItemComplete)
                        Dim taskEntry As TaskEntry = DirectCast(holder(1), TaskEntry)
                        EventTaskMonitoringTimeoutOccurred(String.Format(MSHResources.GetString("TaskErrorDescription"), taskItem.TaskDescription, taskItem.EntityName), _
                                                           DirectCast(taskItem, TaskItem).ErrorMessage, _
                                                           taskEntry.VMName, _
                                                           taskEntry.VMDBIndex, _
                                                           DirectCast(taskItem, TaskItem).EntityIdentifier, _
                                                           taskEntry.TaskIdentifier, _
                                                           taskEntry.VirtualEnvironment.ServerAddress, _
                                                           taskEntry.VirtualEnvironment.DBIndex, _
                                                           VirtualEnvironmentType.MSH)
                    End If
                End If
            ElseIf e.ProgressPercentage = 30 Then
                'A task has failed
                'Raise the task error event
                If TypeOf e.UserState Is Object() Then
                    Dim holder() As Object = DirectCast(e.UserState, Object())
                    If holder.Length = 2 Then
                        Dim taskItem As TaskItemComplete = DirectCast(holder(0), TaskItemComplete)
                        Dim taskEntry As TaskEntry = DirectCast(holder(1), TaskEntry)
                        EventTaskErrorOccurred(String.Format(MSHResources.GetString("TaskErrorDescription"), taskItem.TaskDescription, taskItem.EntityName), _
                                               DirectCast(taskItem, TaskItem).ErrorMessage, _
                                               taskEntry.VMName, _
                                               taskEntry.VMDBIndex, _
                                               taskEntry.VMIdentifier, _
                                               taskEntry.TaskIdentifier, _
                                               taskEntry.VirtualEnvironment.ServerAddress, _
                                               taskEntry.VirtualEnvironment.DBIndex, _
                                               VirtualEnvironmentType.MSH)
                    End If
                End If
            ElseIf e.ProgressPercentage = 40 Then
                'A task has been cancelled
                'Raise the task error event
                If TypeOf e.UserState Is Object() Then
                    Dim holder() As Object = DirectCast(e.UserState, Object())
                    If holder.Length = 2 Then
                        Dim taskItem As TaskItemComplete = DirectCast(holder(0), TaskItemComplete)
                        Dim taskEntry As TaskEntry = DirectCast(holder(1), TaskEntry)
                        EventCancelTaskErrorOccurred(String.Format(MSHResources.GetString("TaskCancelDescription"), taskItem.TaskDescription, taskItem.EntityName), _
                                                       DirectCast(taskItem, TaskItem).ErrorMessage, _
                                                       taskEntry.VMName, _
                                                       taskEntry.VMDBIndex, _
                                                       taskEntry.VMIdentifier, _
                                                       taskEntry.TaskIdentifier, _
                                                       taskEntry.VirtualEnvironment.ServerAddress, _
                                                       taskEntry.VirtualEnvironment.DBIndex, _
                                                       VirtualEnvironmentType.MSH)
                    End If
                End If
            ElseIf e.ProgressPercentage <> 50 Then
                'Not set return to avoid dequeue and actions take place in true worker thread
                Exit Sub
            End If

            'CR 1744: If there is a UserState for a changed Percentage the user should have a result, 
            'if this is not the case the main methods should be contacted to stop working on this status and fix it main thread side. 
            If e.UserState IsNot Nothing AndAlso TypeOf e.UserState Is KeyValuePair(Of TaskSuccessEvent, VirtualMachine) Then
                ' A result with a Nothing machine, or a code 50 with no UserState, raises nothing.
                Dim keyPair As KeyValuePair(Of TaskSuccessEvent, VirtualMachine) = DirectCast(e.UserState, KeyValuePair(Of TaskSuccessEvent, VirtualMachine))

                If keyPair.Value IsNot Nothing Then
                    Dim virtMC As VirtualMachine = keyPair.Value.Copy()
                    Select Case keyPair.Key
                        ' Runs the next command of a clone follow-up chain and queues its job for
                        ' monitoring.
                        Case TaskSuccessEvent.CloneVMFollowUpJob
                            Dim nFollowUpJob As String = Nothing

                            Dim sFollowUpJobArray As String = Nothing

                            Dim cJobList As List(Of String) = Nothing

                            Dim msg_taskid As String = Nothing

                            Dim nEventToFollowup As TaskSuccessEvent = TaskSuccessEvent.CloneVM

                            ' If the stored list cannot be parsed, an error is reported and
                            ' cJobList stays Nothing, so the check below ends the chain.
                            If Not String.IsNullOrEmpty(sFollowUpJobArray) Then
                                Try
                                    cJobList = VELogicHelperClass.StringToList(Of String)(sFollowUpJobArray)
                                Catch ex As Exception
                                    Dim msg As String = String.Format(MSHResources.GetString("ErrorRetrievingFollowUpJob"), ex.Message)
                                    'Here we lost the GroupID, but we will not be needing it for MSH anyway
                                    EventTaskErrorOccurred(virtMC.Name, _
                                                           msg, _
                                                           virtMC.Name, _
                                                           virtMC.DBIndex, _
                                                           virtMC.Identifier, _
                                                           nFollowUpJob, _
                                                           virtMC.VMVirtualEnvironment.ServerAddress, _
                                                           virtMC.VMVirtualEnvironment.DBIndex, _
                                                           VirtualEnvironmentType.MSH)
                                End Try

                            End If

                            ' With no commands left, only the pending follow-up job, if any, is
                            ' queued, tagged with the final event.
                            If cJobList Is Nothing OrElse cJobList.Count = 0 Then
                                If Not String.IsNullOrEmpty(nFollowUpJob) Then
                                    AddToTasklist(New TaskEntry(nFollowUpJob, _
                                                                virtMC.Identifier, _
                                                                virtMC.Name, _
                                                                virtMC.DBIndex, _
                                                                virtMC.VMVirtualEnvironment, _
                                                                nEventToFollowup))
                                End If
                                Exit Select
                            End If

                            ' The command needs a real VM identifier for its {0} placeholder, so
                            ' it waits while the VM is still being created.
                            If virtMC.PowerStatus = PowerState.PendingCreation OrElse _
                                String.IsNullOrEmpty(virtMC.Identifier) Then

                                If Not String.IsNullOrEmpty(nFollowUpJob) Then
                                    AddToTasklist(New TaskEntry(nFollowUpJob, _
                                                                virtMC.Identifier, _
                                                                virtMC.Name, _
                                                                virtMC.DBIndex, _
                                                                virtMC.VMVirtualEnvironment, _
                                                                nEventToFollowup))
                                End If
                                Exit Select

                            End If

                            Dim p_col As ObjectModel.Collection(Of PSObject) = Nothing

                            Try
                                ' Each stored command is a format string with {0} for the VM
                                ' identifier. It is taken off the list before running, so the rest
                                ' becomes the next chain. A failed command is not retried.
                                Dim sCommand As String = String.Format(cJobList(0), virtMC.Identifier)
                                cJobList.RemoveAt(0)
                                ' A fresh helper is built for each command and disposed after it,
                                ' separate from the worker's helper.
                                Using vmPShelper As CPowershellHelper = New CPowershellHelper(virtMC.VMVirtualEnvironment)
                                    vmPShelper.PrepareForSCVMM()
                                    p_col = vmPShelper.ExecuteCommand(sCommand, False)
                                End Using

                            Catch ex As MSHPowerShellInvocationException
                                'Here we lost the GroupID, but we will not be needing it for MSH anyway
                                EventTaskErrorOccurred(virtMC.Name, _
                                                       ex.Message, _
                                                       virtMC.Name, _
                                                       virtMC.DBIndex, _
                                                       virtMC.Identifier, _
                                                       Nothing, _
                                                       virtMC.VMVirtualEnvironment.ServerAddress, _
                                                       virtMC.VMVirtualEnvironment.DBIndex, _
                                                       VirtualEnvironmentType.MSH)

                            Catch ex As Exception
                                'Here we lost the GroupID, but we will not be needing it for MSH anyway
                                EventTaskErrorOccurred(virtMC.Name, _
                                                       GetReadableSCVMMError(ex.Message), _
                                                       virtMC.Name, _
                                                       virtMC.DBIndex, _
                                                       virtMC.Identifier, _
                                                       Nothing, _
                                                       virtMC.VMVirtualEnvironment.ServerAddress, _
                                                       virtMC.VMVirtualEnvironment.DBIndex, _
                                                       VirtualEnvironmentType.MSH)

                            End Try

                            ' An empty result means no job to follow. The chain ends here and the
                            ' remaining commands are dropped.
                            If p_col Is Nothing OrElse p_col.Count <= 0 Then
                                Exit Select
                            End If

                            Try
                                Dim sTaskDescription As String = String.Empty
                                For Each p_Job As PSObject In p_col
                                    Dim sObjectType As String = Nothing
                                    SetStringFromPSPropertyInfo(p_Job.Properties("ObjectType"), sObjectType)
                                    ' If several Job objects are returned, the last one's ID and
                                    ' description win.
                                    If String.Equals(sObjectType, "Job", StringComparison.InvariantCultureIgnoreCase) Then
                                        SetGuidStringFromPSPropertyInfo(p_Job.Properties("ID"), msg_taskid)

                                        SetStringFromPSPropertyInfo(p_Job.Properties("Description"), sTaskDescription)

                                        If String.IsNullOrEmpty(sTaskDescription) Then
                                            SetStringFromPSPropertyInfo(p_Job.Properties("Name"), sTaskDescription)
                                        End If

                                    End If
                                Next

                                ' Fallback to the ID property of the last returned object. If that
                                ' property is missing, the exception goes to the error event
                                ' below.
                                If String.IsNullOrEmpty(msg_taskid) Then
                                    msg_taskid = p_col.Item(p_col.Count - 1).Properties("ID").Value.ToString()
                                End If

                                If Not String.IsNullOrEmpty(msg_taskid) Then
                                    Dim nEvent As TaskSuccessEvent
                                    ' While commands remain, the new entry keeps the
                                    ' CloneVMFollowUpJob tag so this branch runs again when its
                                    ' job completes.
                                    If cJobList IsNot Nothing AndAlso cJobList.Count > 0 Then

                                        Dim sCommandArray As String = VELogicHelperClass.ListToString(Of String)(cJobList)

                                        nEvent = TaskSuccessEvent.CloneVMFollowUpJob
                                    Else
                                        Dim sCommandArray As String = String.Empty
                                        nEvent = nEventToFollowup
                                    End If

                                    'Raise an event to pick up the progress of the cloned VM
                                    EventCloneVMTaskIdentifier(msg_taskid, VirtualEnvironmentType.MSH)

                                    ' The new entry starts with TimeStamp 0, so DoWork treats it
                                    ' as newly seen on its next pass.
                                    AddToTasklist(New TaskEntry(msg_taskid, _
                                                                virtMC.Identifier, _
                                                                virtMC.Name, _
                                                                virtMC.DBIndex, _
                                                                virtMC.VMVirtualEnvironment, _
                                                                nEvent))
                                End If

                            Catch ex As Exception
                                EventTaskErrorOccurred(virtMC.Name, _
                                                         ex.Message, _
                                                         virtMC.Name, _
                                                         virtMC.DBIndex, _
                                                         virtMC.Identifier, _
                                                         msg_taskid, _
                                                         virtMC.VMVirtualEnvironment.ServerAddress, _
                                                         virtMC.VMVirtualEnvironment.DBIndex, _
                                                         VirtualEnvironmentType.MSH)
                            End Try

                        Case TaskSuccessEvent.CloneVM
                            EventCloneVMTaskComplete(virtMC, VirtualEnvironmentType.MSH)

                        Case TaskSuccessEvent.NewVM
                            EventCreateVMTaskComplete(virtMC, VirtualEnvironmentType.MSH)

                        Case TaskSuccessEvent.StartVMTemplate
                            ' Starting a VM needs a connection, so a helper is built from the
                            ' machine's environment and disposed after the start.
                            Using vmPShelper As CPowershellHelper = New CPowershellHelper(virtMC.VMVirtualEnvironment)
                                vmPShelper.PrepareForSCVMM()
                                StartVMViaPSHelper(vmPShelper, virtMC, True)
                            End Using

                        Case TaskSuccessEvent.GetVMPowerStatus
                            EventRefreshVMPowerStatus(virtMC, VirtualEnvironmentType.MSH)

                        Case TaskSuccessEvent.ShutDownVM
                            EventRefreshChildProperties(virtMC, VirtualEnvironmentType.MSH)

                        Case TaskSuccessEvent.NewVMTemplate
                            EventObjectChildDeleted(virtMC, VirtualEnvironmentType.MSH)

                    End Select
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Shared Sub m_bgwMonitoringjob_RunWorkerCompleted(ByVal sender As Object, _
                                                             ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        ' The worker is restarted only while tasks remain, and either it failed or it ended
        ' without being cancelled. A cancelled worker with tasks left stays stopped, because
        ' cancellation is used to shut the environment down.
        If TaskListCount > 0 Then
            If e.Error IsNot Nothing Then
                'Worker did not cancel successfully (Cancellation is used to shutdown the VE)
                'Try again
                StartMonitoringJob(Nothing)
            ElseIf e.Cancelled = False Then
                'Worker was not cancelled, this is not normal (unless done from the code)
                'Reset the worker
                StartMonitoringJob(Nothing)
            End If
        End If
        'Worker is dead after this is done.
    End Sub

    ''' <summary>
    ''' Get the current status of a task
    ''' </summary>
    ''' <param name="p_TaskIdentifier">The Identifier of the task</param>
    ''' <param name="p_ObjectIdentifier">The Identifier of an object (VM or template) the task operates on, it can be used if the task identifier is no longer valid</param>
    ''' <param name="p_ObjectType">The type of object identified by the Object Identifier.</param>
    ''' <returns>The status of the task and an explanation when available</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetTaskStatus(ByVal p_TaskIdentifier As String, _
                                            ByVal p_ObjectIdentifier As String, _
                                            ByVal p_ObjectType As VEStructureTypes) As TaskItem
        ' Public single-job status query. It reconnects if needed and returns an item instead of
        ' throwing.
        Dim p_TaskItem As New TaskItemComplete

        If String.IsNullOrEmpty(p_TaskIdentifier) Then
            ' An empty identifier returns an item with no TaskIdentifier and no state set.
            Return p_TaskItem
        Else
            p_TaskItem.TaskIdentifier = p_TaskIdentifier
        End If

        ' A connection failure is reported as Failed with a message, not as NotFound.
        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then
                p_TaskItem.ErrorMessage = String.Format(MainResources.GetString("ErrorConnectEnvironment"), MyType.ToString(), m_clsEnvironment.ServerAddress)
                p_TaskItem.State = TaskStatus.Failed
                Return p_TaskItem
            End If
        End If

        Return GetTaskStatusViaPSHelper(m_PowerShellHelper, p_TaskIdentifier, p_ObjectIdentifier, p_ObjectType)

    End Function

    ''' <summary>
    ''' Builds a TaskItemComplete from Get-SCJob. Any exception, including a broken connection,
    ''' becomes Failed with the exception message, which the worker handles as a failed job.
    ''' </summary>
    Private Shared Function GetTaskStatusViaPSHelper(ByVal p_PowershellHelper As CPowershellHelper, _
                                                     ByVal p_TaskIdentifier As String, _
                                                     ByVal p_ObjectIdentifier As String, _
                                                     ByVal p_ObjectType As VEStructureTypes) As TaskItem
        Dim p_TaskItem As New TaskItemComplete

        If String.IsNullOrEmpty(p_TaskIdentifier) Then
            Return p_TaskItem
        End If

        Dim psCommand As New StringBuilder

        Try
            p_TaskItem.TaskIdentifier = p_TaskIdentifier

            ' The ID is escaped for a single-quoted PowerShell string, so a quote in it cannot end
            ' the literal. The property list is inserted verbatim after -Property.
            psCommand.AppendFormat("Get-SCJob -ID '{0}' | Select-Object -Property {1}", _
                                   System.Management.Automation.Language.CodeGeneration.EscapeSingleQuotedStringContent(p_TaskIdentifier), _
                                   c_JobPropertyNamesExtended)

            ' Same outcome as a connection failure, but without an address in the message.
            If p_PowershellHelper Is Nothing Then
                p_TaskItem.ErrorMessage = String.Format(MainResources.GetString("ErrorConnectEnvironment"), String.Empty)
                p_TaskItem.State = TaskStatus.Failed
                Return p_TaskItem
            End If

            Dim p_col As ObjectModel.Collection(Of PSObject) = p_PowershellHelper.ExecuteCommand(psCommand.ToString, False)

            ' An empty result, or a null last element, means the job is gone.
            If p_col Is Nothing OrElse p_col.Count = 0 OrElse p_col.Item(p_col.Count - 1) Is Nothing Then
                'The job no longer exists
                p_TaskItem.State = TaskStatus.NotFound
            Else
                ' Each returned object overwrites the fields it sets, so with several objects the
                ' last non-empty value wins.
                For Each item As PSObject In p_col
                    Dim p_Job As MSHJob = SetJobProperties(item)
                    If p_Job IsNot Nothing Then
                        If p_Job.StartTime.HasValue Then
                            p_TaskItem.StartTime = p_Job.StartTime.Value
                        End If

                        If p_Job.EndTime.HasValue Then
                            p_TaskItem.EndTime = p_Job.EndTime.Value
                        End If

                        If Not String.IsNullOrEmpty(p_Job.Name) Then
                            p_TaskItem.TaskDescription = p_Job.Name
                        End If
                        ' Description takes precedence over Name when both are set.
                        If Not String.IsNullOrEmpty(p_Job.Description) Then
                            p_TaskItem.TaskDescription = p_Job.Description
                        End If

                        If Not String.IsNullOrEmpty(p_Job.ResultName) Then
                            p_TaskItem.EntityName = p_Job.ResultName
                        End If

                        If Not String.IsNullOrEmpty(p_Job.ResultObjectID) Then
                            p_TaskItem.EntityIdentifier = p_Job.ResultObjectID
                        End If
                        If Not String.IsNullOrEmpty(p_Job.Owner) Then
                            p_TaskItem.ReasonUsername = p_Job.Owner
                        End If

                        ' With an empty Status, State keeps the default of a new TaskItemComplete.
                        If Not String.IsNullOrEmpty(p_Job.Status) Then
                            'Rules for mapping the SCVMM Job Result to our translation
                            Select Case p_Job.Status
                                ' SucceedWithInfo counts as success, so a job that completes with
                                ' warnings still raises its success event.
                                Case "Completed", "SucceedWithInfo"
                                    p_TaskItem.State = TaskStatus.Completed
                                Case "Failed"
                                    p_TaskItem.State = TaskStatus.Failed
                                Case "Running"
                                    p_TaskItem.State = TaskStatus.Running
                                Case "Canceled"
                                    p_TaskItem.State = TaskStatus.Canceled
                                Case "Canceling"
                                    p_TaskItem.State = TaskStatus.Canceling

                                ' Unmapped statuses become Unknown, which the worker treats like a
                                ' running job, subject to the 60-minute timeout.
                                Case Else
                                    p_TaskItem.State = TaskStatus.Unknown
                            End Select
                        End If

                        If p_Job.ProgressValue.HasValue Then
                            p_TaskItem.Progress = p_Job.ProgressValue.Value
                        End If

                        If p_Job.ErrorInfo IsNot Nothing Then
                            Dim sErrorMsg As String = String.Empty

                            ' The "status (code): " prefix is added only when both parts exist.
                            ' For example, StatusString "Failed", code "801", Problem "P" and
                            ' action "A" give "Failed (801): P", a blank line, then "A".
                            If Not String.IsNullOrEmpty(p_Job.StatusString) AndAlso _
                                Not String.IsNullOrEmpty(p_Job.ErrorInfo.ErrorCodeString) Then
                                sErrorMsg = String.Format("{0} ({1}): ", p_Job.StatusString, p_Job.ErrorInfo.ErrorCodeString)
                            End If

                            If Not String.IsNullOrEmpty(p_Job.ErrorInfo.Problem) Then
                                sErrorMsg &= p_Job.ErrorInfo.Problem
                            End If

                            If Not String.IsNullOrEmpty(p_Job.ErrorInfo.RecommendedAction) Then
                                sErrorMsg &= String.Format("{0}{0}{1}", Environment.NewLine, p_Job.ErrorInfo.RecommendedAction)
                            End If
                            p_TaskItem.ErrorMessage = sErrorMsg
                        End If

                        If Not String.IsNullOrEmpty(p_Job.StatusString) Then
                            p_TaskItem.StateDescription = p_Job.StatusString
                        End If

                    End If
                Next
            End If
        Catch ex As Exception
            ' The worker removes a Failed item with a failure event, so a failed query ends
            ' monitoring of that job.
            p_TaskItem.ErrorMessage = ex.Message
            p_TaskItem.State = TaskStatus.Failed
        End Try

        Return p_TaskItem
    End Function

    ''' <summary>
    ''' Gets all environment structure information from the MCVE.
    ''' </summary>
    ''' <returns>Environment structure in a sorted list of VEStructureItem objects.</returns>
    Public Overrides Function GetEnvironmentInfrastructure() As SortedList(Of String, VEStructureItem)
        Return GetEnvironmentInfrastructure(Nothing)
    End Function
End Class
