Imports prileno.vVELogic

''' <summary>
''' Base of the connectors (ESX/vCenter, SCVMM): connecting, reading machines and acting on them.
''' A connector is bound to one environment; the Event* methods report to the listeners of the
''' shared events. Members that only some connectors offer throw NotSupportedException here.
''' </summary>
Public MustInherit Class VEConnector

    ''' <summary>
    ''' SearchOptions are the keys of the Filter dictionaries that GetTasks, GetEvents and GetAlerts
    ''' take. Each key pairs with a String value, so a count limit or a start time must reach the
    ''' connector as text. How that text is parsed is left to the connector that overrides those
    ''' methods.
    ''' </summary>
    Public Enum SearchOptions
        TaskCountLimit
        TaskStartTime
        TaskTargetObject
    End Enum

    ''' <summary>
    ''' This is set by the environment constructor and afterwards replaced only when
    ''' ConnectEnvironment4Job succeeds. A failed connect to another environment therefore leaves
    ''' the previous one here for the parameterless ConnectEnvironment to reuse.
    ''' </summary>
    Protected m_clsEnvironment As VirtualEnvironment
    ''' <summary>
    ''' A derived connector may fill this list itself. Otherwise it stays Nothing until
    ''' NotSupportedVEFunctions is first read and creates an empty list.
    ''' </summary>
    Protected m_lstNoSupFunctions As List(Of VEFunctions)
    ''' <summary>When set, asynchronous tasks are monitored and their events raised.</summary>
    Protected Shared s_bSendEvents As Boolean

    ''' <summary>Text of the last error a connect or action swallowed.</summary>
    Public Shared Property LastErrorDescription As String
    ''' <summary>Address of the server after a successful connect.</summary>
    Public Property ConnectedAddress As String

    ''' <summary>
    ''' This leaves m_clsEnvironment as Nothing. Until a connect with an explicit environment
    ''' succeeds, the parameterless ConnectEnvironment hands Nothing to CheckEnvironmentSettings.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' This only stores the environment and opens no connection, so ConnectEnvironment must still
    ''' be called before machines can be read.
    ''' </summary>
    Public Sub New(ByVal environment As VirtualEnvironment)
        m_clsEnvironment = environment
    End Sub

#Region "Connect"

    ''' <summary>
    ''' Each connector returns one VirtualEnvironmentType value. Every Microsoft alias of that enum
    ''' equals MicrosoftHyperV (2), so a comparison against any of those aliases gives the same
    ''' result.
    ''' </summary>
    Public MustOverride ReadOnly Property MyType As VirtualEnvironmentType
    ''' <summary>Functions this connector cannot carry out; none unless a connector names them.</summary>
    Public Overridable ReadOnly Property NotSupportedVEFunctions As List(Of VEFunctions)
        Get
            ' Because of this lazy creation the getter never returns Nothing. The same list
            ' instance comes back on each read, so a caller that adds to it changes the
            ' connector's own list.
            If m_lstNoSupFunctions Is Nothing Then m_lstNoSupFunctions = New List(Of VEFunctions)
            Return m_lstNoSupFunctions
        End Get
    End Property
    ''' <summary>True when the environment holds enough data to connect with.</summary>
    Public MustOverride Function CheckEnvironmentSettings(ByVal environment As VirtualEnvironment) As Boolean
    ''' <summary>
    ''' This runs only after CheckEnvironmentSettings has returned True, because of the OrElse in
    ''' ConnectEnvironment4Job. Its False result, or any exception it throws, decides the connect
    ''' result.
    ''' </summary>
    Protected MustOverride Function ConnectTheEnvironment(ByVal environment As VirtualEnvironment) As Boolean
    ''' <summary>
    ''' The base class does not clear m_clsEnvironment here, so after a disconnect the parameterless
    ''' ConnectEnvironment can still reach the environment used last.
    ''' </summary>
    Public MustOverride Sub DisconnectEnvironment()

    ''' <summary>Connects again to the environment of this connector.</summary>
    Public Function ConnectEnvironment() As Boolean
        ' This reuses the stored environment. With the parameterless constructor and no earlier
        ' successful connect, the value passed on is Nothing.
        Return ConnectEnvironment(m_clsEnvironment)
    End Function

    ''' <summary>Connects; a failure gives False and its text in LastErrorDescription.</summary>
    Public Function ConnectEnvironment(ByVal environment As VirtualEnvironment) As Boolean
        ' Any exception, whether from the settings check or from the connector, is turned into
        ' False here, with its message kept. A plain False result with no exception leaves
        ' LastErrorDescription unchanged, so it can still hold the text of an earlier failure.
        Try
            Return ConnectEnvironment4Job(environment)
        Catch ex As Exception
            ' LastErrorDescription is Shared, so a failure in any connector instance overwrites
            ' the text left by another.
            LastErrorDescription = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Connects for a job: the reason of a failed connect is thrown to the job.</summary>
    Public Function ConnectEnvironment4Job(ByVal environment As VirtualEnvironment) As Boolean
        ' OrElse short-circuits. Trace: the settings check returns True and ConnectTheEnvironment
        ' returns False, so the method returns False and m_clsEnvironment keeps its old value. If
        ' the settings check returns False, ConnectTheEnvironment is never called.
        If Not CheckEnvironmentSettings(environment) OrElse Not ConnectTheEnvironment(environment) Then Return False
        ' The environment is stored only after both checks pass, so the parameterless
        ' ConnectEnvironment always retries the last environment that connected.
        m_clsEnvironment = environment
        Return True
    End Function

#End Region

#Region "Virtual machines"

    ''' <summary>All machines and templates of the environment, keyed by identifier; Nothing when the server cannot be read.</summary>
    Public Function GetVirtualMachines(ByVal AllInfos As Boolean) As Dictionary(Of String, VirtualMachine)
        ' A Nothing start object together with AllObjectTypes asks for machines and templates
        ' alike across the whole environment. The reading itself is done by the abstract
        ' three-argument overload.
        Return GetObjectChilds(Nothing, ObjectTypes.AllObjectTypes, AllInfos)
    End Function

    ''' <summary>
    ''' Both overloads are abstract, so each connector supplies the read. Within the base class only
    ''' the three-argument form is called.
    ''' </summary>
    Protected MustOverride Function GetObjectChilds(ByVal StartObject As VEStructureItem, ByVal ChildType As ObjectTypes) As Dictionary(Of String, VirtualMachine)
    Protected MustOverride Function GetObjectChilds(ByVal StartObject As VEStructureItem, ByVal ChildType As ObjectTypes, ByVal AllInfos As Boolean) As Dictionary(Of String, VirtualMachine)
    Public MustOverride Function GetVirtualMachineOrTemplate(ByVal p_VMIdentifier As String, ByVal p_AllProperties As Boolean) As VirtualMachine
    ''' <summary>
    ''' This overload adds p_RefreshFromHost. The two-argument form has no such flag, and what it
    ''' passes on is left to each connector.
    ''' </summary>
    Public MustOverride Function GetVirtualMachineOrTemplate(ByVal p_VMIdentifier As String, ByVal p_AllProperties As Boolean, ByVal p_RefreshFromHost As Boolean) As VirtualMachine
    Public MustOverride Function GetVmAndTemplatesView(ByVal StartObject As VEStructureItem, ByVal AllProperties As Boolean) As VEStructureItem

    Public Overridable Function GetVirtualMachineOrTemplateByName(ByVal p_VMName As String, ByVal p_AllProperties As Boolean) As VirtualMachine
        Throw New NotSupportedException()
    End Function

    Public Overridable Function IsExistsVMOrTemplate(ByVal Name As String) As Boolean
        Throw New NotSupportedException()
    End Function

#End Region

#Region "Power"

    Public MustOverride Function StartVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
    Public MustOverride Function StopVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
    Public MustOverride Function StopVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
    Public MustOverride Function PauseVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
    Public MustOverride Function PauseVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
    Public MustOverride Function ResetVM(ByVal VMObject As VirtualMachine) As VEFunctionsResult
    Public MustOverride Function ResetVM(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
    Public MustOverride Function GuestSystemReboot(ByVal VMObject As VirtualMachine) As VEFunctionsResult
    Public MustOverride Function GuestSystemReboot(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult
    Public MustOverride Function GuestSystemShutdown(ByVal VMObject As VirtualMachine) As VEFunctionsResult
    Public MustOverride Function GuestSystemShutdown(ByVal VMObject As VirtualMachine, ByVal Asynchron As Boolean) As VEFunctionsResult

#End Region

#Region "Structure, tasks and events (not every connector offers them)"

    ''' <summary>
    ''' These throwing defaults are separate from NotSupportedVEFunctions, whose default list is
    ''' empty. A connector whose list names nothing can therefore still throw here.
    ''' </summary>
    Public Overridable Function GetHost(ByVal hostIdentifier As String, ByVal hostType As VEStructureTypes) As VEStructureItem
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetEnvironmentInfrastructure() As SortedList(Of String, VEStructureItem)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetEnvironmentInfrastructure(ByVal startItem As VEStructureItem) As SortedList(Of String, VEStructureItem)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetInfrastructureChilds(ByVal StartObject As VEStructureItem) As VEStructureItem
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetObjectCluster(ByVal ChildObject As VEStructureItem) As VEStructureItem
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetObjectDatacenter(ByVal ChildObject As VEStructureItem) As VEStructureItem
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetVMFolders(ByVal ParentIdentifier As String) As SortedList(Of String, VEStructureItem)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetInventoryPath(ByVal virtualMachine As VirtualMachine) As List(Of VEStructureItem)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetInventoryPath(ByVal host As VEHost) As List(Of VEStructureItem)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetDatastores(ByVal ParentIdentifier As String) As SortedList(Of String, VEStructureItem)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetDatastoreSubFolders(ByVal host As VEStructureItem, ByVal folderPath As String) As List(Of String)
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' The three ByRef parameters let an override hand back a path, a message and an exception
    ''' besides the result. The base throws before assigning any of them.
    ''' </summary>
    Public Overridable Function GetDatastoreFolderPathParts(ByVal hostItem As VEStructureItem, ByVal dataStoreItem As VEStructureItem, ByRef folderPath As String, ByRef errorMessage As String, ByRef ex As Exception) As VEFilePathPart
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetNetworks(ByVal parentItem As VEStructureItem) As SortedList(Of String, VEStructureItem)
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' The base throws before message is set, so a caller's message variable keeps whatever it held
    ''' before the call.
    ''' </summary>
    Public Overridable Function IsExistingItem(ByVal item As VEStructureItem, ByRef message As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overridable Function CanUseStorageDrsRecommendation(ByVal virtualMachines As List(Of VirtualMachine), ByVal datastoreCluster As VEStructureItem) As Boolean
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' Because this is Protected, only a connector's own code can run this permission check.
    ''' </summary>
    Protected Overridable Function CheckEntityPermissions(ByVal PermissionName As String, ByVal Entity As VEStructureItem) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetTaskStatus(ByVal p_TaskIdentifier As String, ByVal p_ObjectIdentifier As String, ByVal p_ObjectType As VEStructureTypes) As TaskItem
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' Results come back as a SortedList, so they are ordered by their Integer key rather than by
    ''' the order the server reports them.
    ''' </summary>
    Public Overridable Function GetTasks(ByVal Filter As Dictionary(Of SearchOptions, String)) As SortedList(Of Integer, TaskItemComplete)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function CancelTask(ByVal TaskIdentifier As String, ByVal TaskOwnerObject As VEStructureItem) As VEFunctionsResult
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetEvents(ByVal Filter As Dictionary(Of SearchOptions, String)) As SortedList(Of Integer, VEEvent)
        Throw New NotSupportedException()
    End Function

    Public Overridable Function GetAlerts(ByVal Filter As Dictionary(Of SearchOptions, String)) As SortedList(Of Integer, VEAlarm)
        Throw New NotSupportedException()
    End Function

    ''' <summary>
    ''' Unlike the members around it, this default does nothing instead of throwing. It can
    ''' therefore be called on any connector without an exception from the base class.
    ''' </summary>
    Public Overridable Sub StopThreads()
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' These events are Shared, so a handler attached once hears every connector instance.
    ''' ObjectChildCount and StepReadObjectChilds carry no environment argument, so a handler cannot
    ''' tell which connector raised them.
    ''' </summary>
    Public Shared Event ObjectChildCount(ByVal count As Integer)
    Public Shared Event StepReadObjectChilds()
    Public Shared Event CloneVMTaskIdentifier(ByVal taskIdentifier As String, ByVal environmentType As VirtualEnvironmentType)
    ''' <summary>
    ''' One event serves several outcomes, and kind tells them apart. EventRefreshVMPowerStatus
    ''' sends GetVMPowerStatus, EventRefreshChildProperties sends ShutDownVM,
    ''' EventCloneVMTaskComplete sends CloneVM, EventCreateVMTaskComplete sends NewVM, and
    ''' EventObjectChildDeleted sends NewVMTemplate.
    ''' </summary>
    Public Shared Event VMTaskCompleted(ByVal kind As TaskSuccessEvent, ByVal virtualMachine As VirtualMachine, ByVal environmentType As VirtualEnvironmentType)
    ''' <summary>
    ''' The kind argument is fixed by the raising helper rather than by the caller. It is Failed (4)
    ''' for task errors, Unknown (0) for monitoring timeouts and Canceled (5) for cancel errors.
    ''' </summary>
    Public Shared Event TaskError(ByVal kind As TaskStatus, ByVal description As String, ByVal errorMessage As String, ByVal vmName As String, ByVal vmDBIndex As Integer,
                                  ByVal vmIdentifier As String, ByVal taskIdentifier As String, ByVal serverAddress As String, ByVal environmentDBIndex As Integer,
                                  ByVal environmentType As VirtualEnvironmentType)

    ''' <summary>Number of objects a read is about to go through (for progress).</summary>
    Protected Shared Sub EventObjectChildCount(ByVal count As Integer)
        ' RaiseEvent does nothing when no handler is attached, so connectors may report progress
        ' without checking for listeners.
        RaiseEvent ObjectChildCount(count)
    End Sub

    Protected Shared Sub EventStepReadObjectChilds()
        RaiseEvent StepReadObjectChilds()
    End Sub

    Protected Shared Sub EventCloneVMTaskIdentifier(ByVal taskIdentifier As String, ByVal environmentType As VirtualEnvironmentType)
        RaiseEvent CloneVMTaskIdentifier(taskIdentifier, environmentType)
    End Sub

    Protected Shared Sub EventRefreshVMPowerStatus(ByVal virtualMachine As VirtualMachine, ByVal environmentType As VirtualEnvironmentType)
        ' Listeners receive kind GetVMPowerStatus together with the machine passed in.
        RaiseEvent VMTaskCompleted(TaskSuccessEvent.GetVMPowerStatus, virtualMachine, environmentType)
    End Sub

    Protected Shared Sub EventRefreshChildProperties(ByVal virtualMachine As VirtualMachine, ByVal environmentType As VirtualEnvironmentType)
        ' Listeners receive kind ShutDownVM, so a handler switching on kind must treat that value
        ' as this refresh.
        RaiseEvent VMTaskCompleted(TaskSuccessEvent.ShutDownVM, virtualMachine, environmentType)
    End Sub

    Protected Shared Sub EventCloneVMTaskComplete(ByVal virtualMachine As VirtualMachine, ByVal environmentType As VirtualEnvironmentType)
        ' Listeners receive kind CloneVM. The clone's task identifier, if needed, comes separately
        ' through CloneVMTaskIdentifier.
        RaiseEvent VMTaskCompleted(TaskSuccessEvent.CloneVM, virtualMachine, environmentType)
    End Sub

    Protected Shared Sub EventCreateVMTaskComplete(ByVal virtualMachine As VirtualMachine, ByVal environmentType As VirtualEnvironmentType)
        ' Listeners receive kind NewVM.
        RaiseEvent VMTaskCompleted(TaskSuccessEvent.NewVM, virtualMachine, environmentType)
    End Sub

    Protected Shared Sub EventObjectChildDeleted(ByVal virtualMachine As VirtualMachine, ByVal environmentType As VirtualEnvironmentType)
        ' Listeners receive kind NewVMTemplate for this call, and a handler switching on kind must
        ' map that value back to it.
        RaiseEvent VMTaskCompleted(TaskSuccessEvent.NewVMTemplate, virtualMachine, environmentType)
    End Sub

    Protected Shared Sub EventTaskErrorOccurred(ByVal description As String, ByVal errorMessage As String, ByVal vmName As String, ByVal vmDBIndex As Integer,
                                                ByVal vmIdentifier As String, ByVal taskIdentifier As String, ByVal serverAddress As String,
                                                ByVal environmentDBIndex As Integer, ByVal environmentType As VirtualEnvironmentType)
        ' Failed equals Errored (4), so a handler testing either spelling matches this report.
        RaiseEvent TaskError(TaskStatus.Failed, description, errorMessage, vmName, vmDBIndex, vmIdentifier, taskIdentifier, serverAddress, environmentDBIndex, environmentType)
    End Sub

    Protected Shared Sub EventTaskMonitoringTimeoutOccurred(ByVal description As String, ByVal errorMessage As String, ByVal vmName As String, ByVal vmDBIndex As Integer,
                                                            ByVal vmIdentifier As String, ByVal taskIdentifier As String, ByVal serverAddress As String,
                                                            ByVal environmentDBIndex As Integer, ByVal environmentType As VirtualEnvironmentType)
        ' A monitoring timeout is sent with TaskStatus.Unknown (0). That kind is how a handler
        ' tells it apart from a failure reported through EventTaskErrorOccurred.
        RaiseEvent TaskError(TaskStatus.Unknown, description, errorMessage, vmName, vmDBIndex, vmIdentifier, taskIdentifier, serverAddress, environmentDBIndex, environmentType)
    End Sub

    Protected Shared Sub EventCancelTaskErrorOccurred(ByVal description As String, ByVal errorMessage As String, ByVal vmName As String, ByVal vmDBIndex As Integer,
                                                      ByVal vmIdentifier As String, ByVal taskIdentifier As String, ByVal serverAddress As String,
                                                      ByVal environmentDBIndex As Integer, ByVal environmentType As VirtualEnvironmentType)
        ' A cancel error is sent with TaskStatus.Canceled, which equals Cancelled (5), so handlers
        ' see the same kind whichever spelling they test.
        RaiseEvent TaskError(TaskStatus.Canceled, description, errorMessage, vmName, vmDBIndex, vmIdentifier, taskIdentifier, serverAddress, environmentDBIndex, environmentType)
    End Sub

#End Region

End Class
