Imports System.Collections.ObjectModel
Imports System.Management.Automation
Imports System.Management.Automation.Language

Partial Public Class MSHEnvironment
    Inherits VEConnector

    ''' <summary>
    ''' Every Set...FromPSPropertyInfo helper follows one rule: the ByRef target is assigned only
    ''' when the property exists and holds a value of the accepted kind, and otherwise it keeps what
    ''' it held. This lets readers pre-set defaults and test for Nothing afterwards. This helper
    ''' accepts any non-null value and stores its ToString(), so an integer 5 becomes "5".
    ''' </summary>
    Private Shared Sub SetStringFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef stringToSet As String)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then stringToSet = propertyInfo.Value.ToString()
    End Sub
    ''' <summary>
    ''' Only an actual Boolean is accepted and no conversion is tried, so a string "true" or an
    ''' integer 1 leaves the target unchanged.
    ''' </summary>
    Private Shared Sub SetBooleanFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef booleanToSet As Boolean)
        If propertyInfo IsNot Nothing AndAlso TypeOf propertyInfo.Value Is Boolean Then booleanToSet = CType(propertyInfo.Value, Boolean)
    End Sub
    ''' <summary>
    ''' Only a Guid value is accepted, and Guid.Empty is skipped as well, so the target keeps its
    ''' previous value. The stored text is Guid.ToString() in its default hyphenated form.
    ''' </summary>
    Private Shared Sub SetGuidStringFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef guidStringToSet As String)
        If propertyInfo IsNot Nothing AndAlso TypeOf propertyInfo.Value Is Guid Then
            Dim cGuid As Guid = CType(propertyInfo.Value, Guid)
            If Not cGuid = Guid.Empty Then guidStringToSet = cGuid.ToString()
        End If
    End Sub
    ''' <summary>
    ''' The numeric helpers from here on use Convert. Unlike the Boolean, Guid and DateTime helpers,
    ''' they accept strings and other numeric types. They throw on unparsable or out-of-range values
    ''' instead of skipping them; for example, a Long 3000000000 fails Convert.ToInt32 with
    ''' OverflowException.
    ''' </summary>
    Private Shared Sub SetIntegerFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef integerToSet As Integer)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then integerToSet = Convert.ToInt32(propertyInfo.Value)
    End Sub
    Private Shared Sub SetLongFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef longToSet As Long)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then longToSet = Convert.ToInt64(propertyInfo.Value)
    End Sub
    Private Shared Sub SetULongFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef ulongToSet As ULong)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then ulongToSet = Convert.ToUInt64(propertyInfo.Value)
    End Sub
    Private Shared Sub SetUIntegerFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef ulongToSet As UInteger)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then ulongToSet = Convert.ToUInt32(propertyInfo.Value)
    End Sub
    Private Shared Sub SetDecimalFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef decimalToSet As Decimal)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then decimalToSet = Convert.ToDecimal(propertyInfo.Value)
    End Sub
    Private Shared Sub SetDoubleFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef doubleToSet As Double)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then doubleToSet = Convert.ToDouble(propertyInfo.Value)
    End Sub
    ''' <summary>
    ''' Assigning the converted Byte gives the Byte? a value. When the property is absent the target
    ''' is not touched and can still be Nothing, which SetVirtualCOMPortProperties relies on.
    ''' </summary>
    Private Shared Sub SetNullableByteFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef byteToSet As Byte?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then byteToSet = Convert.ToByte(propertyInfo.Value)
    End Sub
    ''' <summary>
    ''' The same exact-type rule as the plain Boolean helper applies; a non-Boolean leaves the
    ''' Boolean? unchanged rather than setting it to Nothing.
    ''' </summary>
    Private Shared Sub SetNullableBooleanFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef booleanToSet As Boolean?)
        If propertyInfo IsNot Nothing AndAlso TypeOf propertyInfo.Value Is Boolean Then booleanToSet = CType(propertyInfo.Value, Boolean)
    End Sub
    Private Shared Sub SetNullableLongFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef longToSet As Long?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then longToSet = Convert.ToInt64(propertyInfo.Value)
    End Sub
    Private Shared Sub SetNullableIntegerFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef integerToSet As Integer?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then integerToSet = Convert.ToInt32(propertyInfo.Value)
    End Sub
    Private Shared Sub SetNullableSingleFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef singleToSet As Single?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then singleToSet = Convert.ToSingle(propertyInfo.Value)
    End Sub
    Private Shared Sub SetNullableUShortFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef ushortToSet As UShort?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then ushortToSet = Convert.ToUInt16(propertyInfo.Value)
    End Sub
    Private Shared Sub SetNullableUIntegerFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef uintegerToSet As UInteger?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then uintegerToSet = Convert.ToUInt32(propertyInfo.Value)
    End Sub
    Private Shared Sub SetNullableULongFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef ulongToSet As ULong?)
        If propertyInfo IsNot Nothing AndAlso propertyInfo.Value IsNot Nothing Then ulongToSet = Convert.ToUInt64(propertyInfo.Value)
    End Sub
    ''' <summary>
    ''' Only a DateTime value is accepted; date strings are not parsed.
    ''' </summary>
    Private Shared Sub SetNullableDateTimeFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef dateTimeToSet As DateTime?)
        If propertyInfo IsNot Nothing AndAlso TypeOf propertyInfo.Value Is DateTime Then dateTimeToSet = CType(propertyInfo.Value, DateTime)
    End Sub
    ''' <summary>
    ''' The array is filled only when the value is a PSObject whose BaseObject is an ArrayList with
    ''' at least one item. Each item becomes its ToString() in the same order, so {1, "a"} gives
    ''' {"1", "a"}. An empty list or any other collection type leaves the target unchanged, so it
    ''' can stay Nothing rather than become an empty array.
    ''' </summary>
    Private Shared Sub SetStringArrayFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef stringArrayToSet As String())
        If propertyInfo IsNot Nothing AndAlso TypeOf propertyInfo.Value Is PSObject Then
            Dim objBase As Object = DirectCast(propertyInfo.Value, PSObject).BaseObject
            If TypeOf objBase Is ArrayList Then
                Dim psArrayList As ArrayList = CType(objBase, ArrayList)
                If psArrayList.Count > 0 Then
                    ' VB array bounds are upper indexes, so Count - 1 sizes the array to exactly
                    ' Count elements.
                    Dim tmpArray(psArrayList.Count - 1) As String
                    For iPos As Integer = 0 To psArrayList.Count - 1 Step 1
                        tmpArray(iPos) = psArrayList(iPos).ToString()
                    Next
                    stringArrayToSet = tmpArray
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The target is replaced with a new dictionary only for a PSObject wrapping a non-empty
    ''' Hashtable. Values are stored as ToString(). Entries with a null value are skipped, so a
    ''' table holding only null values yields an empty dictionary rather than Nothing.
    ''' </summary>
    Private Shared Sub SetHashtableFromPSPropertyInfo(propertyInfo As PSPropertyInfo, ByRef dictionaryToSet As Dictionary(Of String, String))
        If propertyInfo IsNot Nothing AndAlso TypeOf propertyInfo.Value Is PSObject Then
            Dim objBase As Object = DirectCast(propertyInfo.Value, PSObject).BaseObject
            If TypeOf objBase Is Hashtable Then
                Dim psHashtable As Hashtable = CType(objBase, Hashtable)
                If psHashtable.Count > 0 Then
                    dictionaryToSet = New Dictionary(Of String, String)()
                    For Each strKey As String In psHashtable.Keys
                        If psHashtable(strKey) IsNot Nothing Then dictionaryToSet.Add(strKey, psHashtable(strKey).ToString())
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the specified virtual machine. To get the current state of an asynchron task execution, check the current machine state for the specified VM.
    ''' </summary>
    ''' <param name="VMObject">A VirtualMachine object which represents the machine which should be started</param>
    ''' <param name="Asynchron">Specify if the task should run asynchron without waiting for the new power state</param>
    ''' <returns>VEFunctionsResult.Success if the power state is changed / VEFunctionsResult.OperationNotPossible if the current power state doesn't allow the change / VEFunctionsResult.Failed if the VM is not present or inaccessible</returns>
    Public Overrides Function StartVM(VMObject As VirtualMachine, Asynchron As Boolean) As VEFunctionsResult
        ' PowerOnVM also covers a paused VM, which RequestStateChangeViaPSHelper resumes instead
        ' of starting.
        Return RequestStateChange(VMObject, VMRequestedStateChange.PowerOnVM, Asynchron)
    End Function

    ''' <summary>
    ''' Uses the given helper directly and never reconnects; a Nothing helper yields
    ''' PowerShellNotAvailable.
    ''' </summary>
    Private Shared Function StartVMViaPSHelper(p_PowershellHelper As CPowershellHelper, VMObject As VirtualMachine, Asynchron As Boolean) As VEFunctionsResult
        Return RequestStateChangeViaPSHelper(p_PowershellHelper, VMObject, VMRequestedStateChange.PowerOnVM, Asynchron)
    End Function

    ''' <summary>
    ''' Turns off the specified functioning virtual machine asynchron.
    ''' </summary>
    ''' <param name="VMObject">A VirtualMachine object which represents the machine which should be stopped</param>
    ''' <returns>VEFunctionsResult.Success if the power state change is requested / VEFunctionsResult.OperationNotPossible if the current power state doesn't allow the change</returns>
    Public Overrides Function StopVM(VMObject As VirtualMachine) As VEFunctionsResult
        ' The optional Asynchron parameter of RequestStateChange defaults to True, so this
        ' overload returns as soon as the request is submitted.
        Return RequestStateChange(VMObject, VMRequestedStateChange.PowerOffVM)
    End Function

    ''' <summary>
    ''' Turns off the specified functioning virtual machine.
    ''' </summary>
    ''' <param name="VMObject">A VirtualMachine object which represents the machine which should be stopped</param>
    ''' <param name="Asynchron">Specify if the task should run asynchron without waiting for the new power state</param>
    ''' <returns>VEFunctionsResult.Success if the power state is changed / VEFunctionsResult.OperationNotPossible if the current power state doesn't allow the change / VEFunctionsResult.Failed if the VM is not present or inaccessible</returns>
    Public Overrides Function StopVM(VMObject As VirtualMachine, Asynchron As Boolean) As VEFunctionsResult
        Return RequestStateChange(VMObject, VMRequestedStateChange.PowerOffVM, Asynchron)
    End Function

    ''' <summary>
    ''' When there is no helper or PowerShell is not available, one ConnectEnvironment attempt is
    ''' made. This returns PowerShellNotAvailable only if that attempt reports failure; otherwise
    ''' the current m_PowerShellHelper is passed on.
    ''' </summary>
    Private Function RequestStateChange(VMObject As VirtualMachine, RequestedChange As VMRequestedStateChange, Optional Asynchron As Boolean = True) As VEFunctionsResult
        If m_PowerShellHelper Is Nothing OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not MyBase.ConnectEnvironment() Then Return VEFunctionsResult.PowerShellNotAvailable
        End If
        Return RequestStateChangeViaPSHelper(m_PowerShellHelper, VMObject, RequestedChange, Asynchron)
    End Function

    ''' <summary>
    ''' Works in four stages. First it builds the lookup and reboot commands from the VM's identity,
    ''' then checks guest tools for shutdown and reboot. Next it checks the power state and picks
    ''' the commands. Finally it runs them and either registers a monitoring task when asynchronous
    ''' or polls until the VM reaches the expected power state.
    ''' </summary>
    Private Shared Function RequestStateChangeViaPSHelper(p_PowershellHelper As CPowershellHelper, VMObject As VirtualMachine, RequestedChange As VMRequestedStateChange, Optional Asynchron As Boolean = True) As VEFunctionsResult
        If p_PowershellHelper Is Nothing Then Return VEFunctionsResult.PowerShellNotAvailable
        Dim strPSCommands() As String
        Dim strPSCommand_Object_By_Params As String
        Dim strPSCommand_Reboot_VM_Asynchron As String
        ' Select Case True takes the first true branch, so Identifier wins over Name; only the
        ' name is escaped for a single-quoted PowerShell string. The reboot text uses Replace,
        ' which substitutes just the literal {0} and leaves other braces alone, whereas
        ' String.Format would treat every brace pair as a format item.
        Select Case True
            Case Not String.IsNullOrEmpty(VMObject.Identifier)
                Dim strID As String = VMObject.Identifier
                strPSCommand_Object_By_Params = String.Format(My.Resources.PSSC_Get_VM_ByID, VMObject.Identifier)
                strPSCommand_Reboot_VM_Asynchron = My.Resources.PSSC_Reboot_VM_ByID_Asynchron.Replace("{0}", VMObject.Identifier)
            Case Not String.IsNullOrEmpty(VMObject.Name)
                Dim strName As String = VMObject.Name
                strPSCommand_Object_By_Params = String.Format(My.Resources.PSSC_Get_VM_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMObject.Name))
                strPSCommand_Reboot_VM_Asynchron = My.Resources.PSSC_Reboot_VM_ByName_Asynchron.Replace("{0}", CodeGeneration.EscapeSingleQuotedStringContent(VMObject.Name))
            Case Else
                Return VEFunctionsResult.Failed
        End Select
        Select Case RequestedChange
            ' Shutdown and reboot need the guest to cooperate, so the VM is fetched again to read
            ' its tools status, which is also copied onto the caller's object. Current,
            ' NotInstalled and Unknown let the request continue. Any other status returns
            ' VMToolsNotAvailable, and a VM that cannot be fetched returns Failed.
            Case VMRequestedStateChange.ShutdownVM, VMRequestedStateChange.RebootVM
                Dim objVM As VirtualMachine
                If Not String.IsNullOrEmpty(VMObject.Identifier) Then
                    objVM = GetVirtualMachineOrTemplateViaPSHelper(p_PowershellHelper, VMObject.Identifier, True, False)
                Else
                    objVM = GetVirtualMachineOrTemplateByNameViaPSHelper(p_PowershellHelper, VMObject.Name, True)
                End If
                If objVM IsNot Nothing Then
                    VMObject.ToolsStatus = objVM.ToolsStatus
                    Select Case objVM.ToolsStatus
                        Case VMToolsStatus.VMToolsCurrent, VMToolsStatus.VMToolsNotInstalled, VMToolsStatus.VMToolsUnknown
                        Case Else
                            Return VEFunctionsResult.VMToolsNotAvailable
                    End Select
                Else
                    Return VEFunctionsResult.Failed
                End If
        End Select
        ' These checks use the PowerStatus already on the caller's object, not a fresh read. Each
        ' case pairs the lookup command with an action and records the state that synchronous
        ' polling waits for. For example, PowerOnVM on a Paused VM sends the resume command and
        ' expects PoweredOn, while on a PoweredOn VM it returns OperationNotPossible.
        Dim EndPowerState As PowerState
        Select Case RequestedChange
            Case VMRequestedStateChange.RebootVM
                If VMObject.PowerStatus <> PowerState.PoweredOn Then
                    Return VEFunctionsResult.OperationNotPossible
                End If
                ' The reboot command already carries the identifier or name, so it is sent alone
                ' without the lookup command.
                strPSCommands = New String() {strPSCommand_Reboot_VM_Asynchron}
                EndPowerState = PowerState.PoweredOn
            Case VMRequestedStateChange.ShutdownVM
                If VMObject.PowerStatus <> PowerState.PoweredOn Then
                    Return VEFunctionsResult.OperationNotPossible
                End If
                strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_Shutdown_VM_Asynchron}
                EndPowerState = PowerState.PoweredOff
            Case VMRequestedStateChange.PowerOnVM, VMRequestedStateChange.ResumeVM
                Select Case VMObject.PowerStatus
                    Case PowerState.PoweredOff, PowerState.Suspended
                        strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_Start_VM_Asynchron}
                    Case PowerState.Paused
                        strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_Resume_VM_Asynchron}
                    Case Else
                        Return VEFunctionsResult.OperationNotPossible
                End Select
                EndPowerState = PowerState.PoweredOn
            Case VMRequestedStateChange.PowerOffVM
                If VMObject.PowerStatus <> PowerState.PoweredOn Then
                    Return VEFunctionsResult.OperationNotPossible
                End If
                strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_Stop_VM_Asynchron}
                EndPowerState = PowerState.PoweredOff
            Case VMRequestedStateChange.PauseVM
                If VMObject.PowerStatus <> PowerState.PoweredOn Then
                    Return VEFunctionsResult.OperationNotPossible
                End If
                strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_Suspend_VM_Asynchron}
                EndPowerState = PowerState.Paused
            Case VMRequestedStateChange.ResetVM
                If VMObject.PowerStatus <> PowerState.PoweredOn Then
                    Return VEFunctionsResult.OperationNotPossible
                End If
                strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_Reset_VM_Asynchron}
                EndPowerState = PowerState.PoweredOn
            Case VMRequestedStateChange.SaveStateVM
                If VMObject.PowerStatus <> PowerState.PoweredOn Then
                    Return VEFunctionsResult.OperationNotPossible
                End If
                strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_SaveState_VM_Asynchron}
                EndPowerState = PowerState.Suspended
            ' DiscardSavedStateVM is the only change without a power-state check.
            Case VMRequestedStateChange.DiscardSavedStateVM
                strPSCommands = New String() {strPSCommand_Object_By_Params, My.Resources.PSSC_DiscardSavedState_VM_Asynchron}
                EndPowerState = PowerState.PoweredOff
        End Select
        Dim psResults As Collection(Of PSObject)
        Try
            If strPSCommands IsNot Nothing Then
                psResults = p_PowershellHelper.ExecuteCommands(strPSCommands)
            End If
            ' In asynchronous mode, the ID property of the last returned object is taken as the
            ' task identifier. When s_bSendEvents is set, the identifier is announced through
            ' EventCloneVMTaskIdentifier and a TaskEntry for the VM is handed to
            ' StartMonitoringJob.
            If Asynchron AndAlso psResults IsNot Nothing AndAlso psResults.Count > 0 Then
                Dim strTaskIdentifier As String = psResults(psResults.Count - 1).Properties("ID").Value.ToString()
                If Not String.IsNullOrEmpty(strTaskIdentifier) AndAlso s_bSendEvents Then
                    EventCloneVMTaskIdentifier(strTaskIdentifier, VirtualEnvironmentType.Microsoft)
                    StartMonitoringJob(New TaskEntry(strTaskIdentifier, VMObject.Identifier, VMObject.Name, VMObject.DBIndex, p_PowershellHelper.VirtualEnvironment, TaskSuccessEvent.VMStateEventTask))
                End If
            End If
        Catch ex As Exception
            ' A failure while running the commands or reading the task ID is kept in
            ' LastErrorDescription for the caller.
            LastErrorDescription = ex.Message
            Return VEFunctionsResult.PSScriptsExecutionFailed
        End Try
        ' Asynchronous callers get Success once the commands are submitted; the outcome has to be
        ' read later from the VM's state or the monitored task.
        If Asynchron Then
            Return VEFunctionsResult.Success
        End If
        ' Synchronous mode re-reads the VM once per second until its power state equals
        ' EndPowerState. The counter rises after each unmatched read, and the loop gives up once
        ' it exceeds 30, that is after 31 reads and about 31 seconds. An exception on any read
        ' ends with Failed at once, without setting LastErrorDescription.
        Dim iRetryCounter As Integer = 0
        While True
            Try
                Dim objResult As VirtualMachine
                If Not String.IsNullOrEmpty(VMObject.Identifier) Then
                    objResult = GetVirtualMachineOrTemplateViaPSHelper(p_PowershellHelper, VMObject.Identifier, True, False)
                Else
                    objResult = GetVirtualMachineOrTemplateByNameViaPSHelper(p_PowershellHelper, VMObject.Name, True)
                End If
                If objResult IsNot Nothing AndAlso objResult.PowerStatus = EndPowerState Then
                    Return VEFunctionsResult.Success
                Else
                    System.Threading.Thread.Sleep(1000)
                End If
                iRetryCounter += 1
                If iRetryCounter > 30 Then Return VEFunctionsResult.Failed
            Catch ex As Exception
                Return VEFunctionsResult.Failed
            End Try
        End While
    End Function
    ''' <summary>
    ''' Creates the shared list lazily under the lock and adds the task only if no listed task has
    ''' the same TaskIdentifier, compared case-sensitively with ordinal rules; a duplicate is
    ''' silently ignored.
    ''' </summary>
    Private Shared Sub AddToTasklist(task As TaskEntry)
        If task Is Nothing Then Exit Sub
        SyncLock m_lstTasksSyncObject
            If m_lstTasks Is Nothing Then m_lstTasks = New List(Of TaskEntry)()
            Dim bAddTask As Boolean = True
            For Each ListedTask As TaskEntry In m_lstTasks
                If String.Equals(ListedTask.TaskIdentifier, task.TaskIdentifier) Then bAddTask = False
            Next
            If bAddTask Then m_lstTasks.Add(task)
        End SyncLock
    End Sub

    ''' <summary>
    ''' List.Remove drops only the first entry it finds equal to the given task; nothing happens if
    ''' the list was never created or the task is not in it.
    ''' </summary>
    Private Shared Sub RemoveFromTaskList(task As TaskEntry)
        If task Is Nothing Then Exit Sub
        SyncLock m_lstTasksSyncObject
            If m_lstTasks IsNot Nothing Then m_lstTasks.Remove(task)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns a snapshot so callers can iterate without holding the lock while other threads add
    ''' or remove tasks. The list is new, but the TaskEntry objects are shared with the live list.
    ''' </summary>
    Private Shared Function CopyTaskList() As List(Of TaskEntry)
        SyncLock m_lstTasksSyncObject
            If m_lstTasks Is Nothing Then m_lstTasks = New List(Of TaskEntry)()
            Return New List(Of TaskEntry)(m_lstTasks)
        End SyncLock
    End Function

    ''' <summary>
    ''' The unlocked Nothing test skips locking when no list exists yet, and the test is repeated
    ''' inside the lock. Returns 0 while no list has been created.
    ''' </summary>
    Public Shared ReadOnly Property TaskListCount As Integer
        Get
            If m_lstTasks IsNot Nothing Then
                SyncLock m_lstTasksSyncObject
                    If m_lstTasks IsNot Nothing Then Return m_lstTasks.Count
                End SyncLock
            End If
            Return 0
        End Get
    End Property

End Class
