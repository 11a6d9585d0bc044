' Serves host lookups, job listing, job cancellation and copy-job waiting by building PowerShell
' command strings and running them through m_PowerShellHelper. The returned PSObjects are then
' mapped into VEStructureItem and TaskItemComplete objects by the class's Set...Properties
' helpers. GetHost, GetTasks and CancelTask first call the base ConnectEnvironment when the helper
' is missing or reports PowerShell unavailable. If that call fails they return early with an empty
' or failure result. Events and alerts come back as empty lists, and permission checks return
' False.
Imports System.Management.Automation
Imports System.Management.Automation.Language
Imports System.Text.RegularExpressions

Partial Public Class MSHEnvironment
    Inherits VEConnector

#Region "Constants"


#End Region

#Region "Get-Structure"

    ''' <summary>
    ''' Returns Nothing when reconnecting fails, when hostIdentifier is empty, when hostType is
    ''' neither Host nor LibraryServer, or when the query finds nothing. For a Host only the first
    ''' matching PSObject is used, and its networks are then queried by the resolved host
    ''' Identifier. For a LibraryServer the first item built from the result is returned. The guest
    ''' operating system list is loaded on every path past the connection check, even when no host
    ''' is found.
    ''' </summary>
    Public Overrides Function GetHost(ByVal hostIdentifier As String, ByVal hostType As VEStructureTypes) As VEStructureItem

        If Me.m_PowerShellHelper Is Nothing OrElse Not Me.m_PowerShellHelper.IsPowerShellAvailable Then
            If Not MyBase.ConnectEnvironment() Then
                Return Nothing
            End If
        End If

        Dim psObjectReturn As PSObject = Nothing
        Dim psObjectReturnLS As Collections.ObjectModel.Collection(Of PSObject) = Nothing

        If Not String.IsNullOrEmpty(hostIdentifier) Then
            If hostType = VEStructureTypes.Host Then
                Dim collResultPS As Collections.ObjectModel.Collection(Of PSObject) = Me.m_PowerShellHelper.ExecuteCommand(
                    String.Format(My.Resources.PSSC_Get_Host_By_ID_Select, CodeGeneration.EscapeSingleQuotedStringContent(hostIdentifier), c_HostPropertyNamesBase), False)
                If collResultPS IsNot Nothing AndAlso collResultPS.Count > 0 Then
                    psObjectReturn = collResultPS.Item(0)
                End If
            ElseIf hostType = VEStructureTypes.LibraryServer Then
                psObjectReturnLS = Me.m_PowerShellHelper.ExecuteCommand(String.Format(My.Resources.PSSC_Get_LibraryServer_By_ID, CodeGeneration.EscapeSingleQuotedStringContent(hostIdentifier)), False)
            End If
        End If

        Dim myHost As VEStructureItem = Nothing

        If psObjectReturn IsNot Nothing Then
            myHost = SetHostProperties(psObjectReturn)
            If myHost IsNot Nothing Then
                Dim lstNWItems As List(Of VEStructureItem) = SetHostNetworkProperties(Me.m_PowerShellHelper.ExecuteCommand(
                     String.Format(My.Resources.PSSC_Get_VMNetworkItemsOfHost, myHost.Identifier), False))
                ' The network list is rebuilt here, so any networks already set on the item are
                ' replaced. It is keyed by network Identifier, and a repeated Identifier keeps the
                ' first item seen.
                myHost.Networks = New SortedList(Of String, VEStructureItem)
                For Each objNW As VEStructureItem In lstNWItems
                    If Not myHost.Networks.ContainsKey(objNW.Identifier) Then
                        myHost.Networks.Add(objNW.Identifier, objNW)
                    End If
                Next
            End If
        ElseIf psObjectReturnLS IsNot Nothing Then
            Dim lstResult As List(Of VEStructureItem) = SetLibraryServerProperties(psObjectReturnLS)
            If lstResult IsNot Nothing AndAlso lstResult.Count > 0 Then
                myHost = lstResult.Item(0)
            End If
        End If

        'load guest operating system
        GetGuestOperatingSystems()

        Return myHost

    End Function

#End Region

#Region "JOBS"

    ''' <summary>
    ''' Filter must contain TaskCountLimit and TaskStartTime, because Dictionary.Item throws for a
    ''' missing key. TaskTargetObject is optional and narrows the jobs to that target object ID.
    ''' Tasks are keyed 1, 2, 3... in the order the query returns them.
    ''' </summary>
    Public Overrides Function GetTasks(Filter As Dictionary(Of VEConnector.SearchOptions, String)) As SortedList(Of Integer, vVELogic.TaskItemComplete)
        Dim lstTasks As New SortedList(Of Integer, TaskItemComplete)

        If Me.m_PowerShellHelper Is Nothing OrElse Not Me.m_PowerShellHelper.IsPowerShellAvailable Then
            If Not MyBase.ConnectEnvironment() Then
                Return lstTasks
            End If
        End If

        ' Only the codes 20, 21 and 22 set a cap, of 20, 50 and 200 tasks. Any other value leaves
        ' intLimitCount at 0, and since y starts at 1 the cap check never matches.
        Dim intLimitCount As Integer
        Select Case Convert.ToInt32(Filter.Item(SearchOptions.TaskCountLimit))
            Case 22
                intLimitCount = 200
            Case 21
                intLimitCount = 50
            Case 20
                intLimitCount = 20
        End Select

        ' TaskStartTime carries a Windows file time as a decimal string. Only its date part sizes
        ' the fetch below, while the full time is used in the filter.
        Dim minDateTime As DateTime = DateTime.FromFileTime(Convert.ToInt64(Filter.Item(SearchOptions.TaskStartTime)))

        ' Fetches 24 jobs per calendar day from the start date to today, counting both ends. A
        ' start date three days ago gives Days = 3, so -newest (24*4) asks for the 96 newest jobs
        ' before the time filter runs.
        Dim strGetScJob As String = "get-scjob -newest (24*" & CStr(DateTime.Today.Subtract(minDateTime.Date).Days + 1) & ") "

        If Filter.ContainsKey(SearchOptions.TaskTargetObject) AndAlso Not String.IsNullOrEmpty(Filter.Item(SearchOptions.TaskTargetObject)) _
                Then
            ' The start time enters the script as DateTime.ToString() text for get-date to parse.
            ' The target ID is escaped because it sits in single quotes.
            strGetScJob = strGetScJob & String.Format("|where-object{{$_.starttime -gt (get-date ""{0}"") -and $_.TargetObjectID -eq '{1}'}}",
                                                      minDateTime.ToString(), CodeGeneration.EscapeSingleQuotedStringContent(Filter.Item(SearchOptions.TaskTargetObject)))
        Else
            strGetScJob = strGetScJob & String.Format("|where-object{{$_.starttime -gt (get-date ""{0}"")}}", minDateTime.ToString())
        End If

        strGetScJob = strGetScJob & String.Format("| Select-Object -Property {0}", c_JobPropertyNamesBase)
        Dim collResult As Collections.ObjectModel.Collection(Of PSObject) = Me.m_PowerShellHelper.ExecuteCommand(strGetScJob, False)

        Dim y As Integer = 1

        If collResult IsNot Nothing AndAlso collResult.Count > 0 Then
            For Each objJob As PSObject In collResult
                Dim msJob As MSHJob = SetJobProperties(objJob)
                Dim newTask As New TaskItemComplete
                If msJob IsNot Nothing Then
                    If Not String.IsNullOrEmpty(msJob.ID) Then
                        newTask.TaskIdentifier = msJob.ID
                    End If
                    If msJob.StartTime.HasValue Then
                        newTask.StartTime = msJob.StartTime.Value
                    End If
                    If msJob.EndTime.HasValue Then
                        newTask.EndTime = msJob.EndTime.Value
                    End If
                    ' Description, when present, overwrites Name, so Name is only a fallback.
                    If Not String.IsNullOrEmpty(msJob.Name) Then
                        newTask.TaskDescription = msJob.Name
                    End If
                    If Not String.IsNullOrEmpty(msJob.Description) Then
                        newTask.TaskDescription = msJob.Description
                    End If
                    If Not String.IsNullOrEmpty(msJob.ResultName) Then
                        newTask.EntityName = msJob.ResultName
                    End If
                    If Not String.IsNullOrEmpty(msJob.ResultObjectID) Then
                        newTask.EntityIdentifier = msJob.ResultObjectID
                    End If
                    If Not String.IsNullOrEmpty(msJob.Owner) Then
                        newTask.ReasonUsername = msJob.Owner
                    End If
                    If Not String.IsNullOrEmpty(msJob.Status) Then
                        ' Completed and SucceedWithInfo both count as completed, and any other
                        ' non-empty status maps to Unknown. An empty status leaves State at its
                        ' default.
                        Select Case msJob.Status
                            Case "Completed", "SucceedWithInfo"
                                newTask.State = TaskStatus.Completed
                            Case "Failed"
                                newTask.State = TaskStatus.Errored
                            Case "Running"
                                newTask.State = TaskStatus.Running
                            Case "Canceled"
                                newTask.State = TaskStatus.Cancelled
                            Case "Canceling"
                                newTask.State = TaskStatus.Cancelling
                            Case Else
                                newTask.State = TaskStatus.Unknown
                        End Select
                    End If
                    If msJob.ProgressValue.HasValue Then
                        newTask.Progress = msJob.ProgressValue.Value
                    End If
                    If msJob.ErrorInfo IsNot Nothing Then
                        Dim strMessage As String = String.Empty
                        ' The prefix is added only when a status string exists and the error code
                        ' is non-empty and not "0". For example, status Failed with code 1234
                        ' gives "Failed (1234): ", followed by Problem and then the resource label
                        ' and recommended action.
                        If Not String.IsNullOrEmpty(msJob.StatusString) _
                                AndAlso Not String.IsNullOrEmpty(msJob.ErrorInfo.ErrorCodeString) AndAlso Not msJob.ErrorInfo.ErrorCodeString.Equals("0") Then
                            strMessage = String.Format("{0} ({1}): ", msJob.StatusString, msJob.ErrorInfo.ErrorCodeString)
                        End If
                        If Not String.IsNullOrEmpty(msJob.ErrorInfo.Problem) Then
                            strMessage = strMessage & msJob.ErrorInfo.Problem
                        End If
                        If Not String.IsNullOrEmpty(msJob.ErrorInfo.RecommendedAction) Then
                            strMessage = strMessage & " " & MSHResources.GetString("JobErrorRecommendedAction") & ": " & msJob.ErrorInfo.RecommendedAction
                        End If
                        newTask.ErrorMessage = strMessage
                    End If
                    If Not String.IsNullOrEmpty(msJob.StatusString) Then newTask.StateDescription = msJob.StatusString
                End If
                ' Jobs without a description are dropped and use up no key. The cap check runs
                ' after the add, so with a cap of 20 the loop stops right after key 20 is stored.
                If Not String.IsNullOrEmpty(newTask.TaskDescription) Then
                    lstTasks.Add(y, newTask)
                    If y = intLimitCount Then
                        Exit For
                    End If
                    y = y + 1
                End If
            Next
        End If

        Return lstTasks

    End Function

#End Region

#Region "EVENTS"

    ''' <summary>
    ''' Returns a new empty list on every call and ignores Filter.
    ''' </summary>
    Public Overrides Function GetEvents(Filter As Dictionary(Of VEConnector.SearchOptions, String)) As SortedList(Of Integer, vVELogic.VEEvent)
        'no events available
        Return New SortedList(Of Integer, VEEvent)
    End Function

#End Region

#Region "ALERTS"

    Public Overrides Function GetAlerts(Filter As Dictionary(Of VEConnector.SearchOptions, String)) As SortedList(Of Integer, vVELogic.VEAlarm)
        'no alarms available
        Return New SortedList(Of Integer, VEAlarm)
    End Function

#End Region

#Region "Permissions"

    ''' <summary>
    ''' Reports every permission as not granted.
    ''' </summary>
    Protected Overrides Function CheckEntityPermissions(PermissionName As String, Entity As VEStructureItem) As Boolean
        'no permissions possible
        Return False
    End Function

#End Region

#Region "Task"

    ''' <summary>
    ''' A Nothing TaskIdentifier becomes an empty string before escaping. The command's output is
    ''' not inspected, so Successful is returned once the command has been issued, and NoConnection
    ''' is the only other result.
    ''' </summary>
    Public Overrides Function CancelTask(TaskIdentifier As String, TaskOwnerObject As VEStructureItem) As vVELogic.VEFunctionsResult
        Dim eReturn As VEFunctionsResult = VEFunctionsResult.Failed
        Dim lstTasksCanceled As New SortedList(Of Integer, TaskItemComplete)

        If Me.m_PowerShellHelper Is Nothing OrElse Not Me.m_PowerShellHelper.IsPowerShellAvailable Then
            If Not MyBase.ConnectEnvironment() Then
                Return VEFunctionsResult.NoConnection
            End If
        End If

        Dim strCmd As String = String.Format("Get-SCJob -id '{0}' |Stop-SCJob ", CodeGeneration.EscapeSingleQuotedStringContent(If(TaskIdentifier, String.Empty)))
        Me.m_PowerShellHelper.ExecuteCommand(strCmd, False)
        eReturn = VEFunctionsResult.Successful

        Return eReturn
    End Function

#End Region

#Region "Close"

    Public Overrides Sub StopThreads()

    End Sub

#End Region

    ''' <summary>
    ''' Returns True for every item and never sets message. Reading item.MyType cannot change the
    ''' result, because any exception there is swallowed.
    ''' </summary>
    Public Overrides Function IsExistingItem(ByVal item As VEStructureItem, ByRef message As String) As Boolean
        Try
            Dim tmp As VirtualEnvironmentType = item.MyType
        Catch ex As Exception

        End Try

        Return True
    End Function

    Public Overrides Function CanUseStorageDrsRecommendation(virtualMachines As List(Of VirtualMachine), datastoreCluster As VEStructureItem) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Blocks the calling thread until the job reaches a final state. On Completed the target
    ''' machine is looked up by the job's EntityIdentifier, and on Errored or Cancelled the job's
    ''' error message is copied. A Nothing status ends the wait at once and leaves clsResult
    ''' unchanged.
    ''' </summary>
    Public Sub WaitForCopyJob(ByVal strJobID As String, ByVal clsResult As CopyResult)
        Dim bolExit As Boolean
        Dim jobStatus As TaskItemComplete

        ' Polls once a second. Only Completed, Errored or Cancelled end the wait. Any other
        ' state keeps polling.
        Do Until bolExit
            jobStatus = GetTaskStatus(strJobID, Nothing, Nothing)
            If jobStatus Is Nothing Then
                'vom Job wird nichts als Status zurueckgeliefert, keine Warteschleife
                bolExit = True
            Else
                Select Case jobStatus.State
                    Case TaskStatus.Completed
                        clsResult.Result = CloneCreateResults.Sucessful
                        clsResult.TargetMachine = GetVirtualMachineOrTemplate(jobStatus.EntityIdentifier, True)
                        bolExit = True
                    Case TaskStatus.Errored, TaskStatus.Cancelled
                        clsResult.ErrorDescription = jobStatus.ErrorMessage
                        bolExit = True
                        clsResult.Result = CloneCreateResults.Failed
                End Select
                ' The sleep also runs after a final state is seen, so the method returns about one
                ' second after the job finishes.
                Threading.Thread.Sleep(1000)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Takes the text between the last '(' and the last ')' as a code and looks up the resource
    ''' "_SCVMMErrorCode_" plus that code, so "Copy failed (2912)" gives the key
    ''' "_SCVMMErrorCode_2912". Without a non-empty code in parentheses the input itself is kept and
    ''' cleaned. If the lookup yields Nothing, or anything throws (including for a Nothing
    ''' argument), the input is returned unchanged.
    ''' </summary>
    Public Shared Function GetReadableSCVMMError(ByVal p_CodedError As String) As String
        Try
            Dim strReadable As String = p_CodedError
            Dim strCode As String
            Dim intOpen As Integer = p_CodedError.LastIndexOf("("c)
            Dim intClose As Integer = p_CodedError.LastIndexOf(")"c)
            If intOpen > -1 AndAlso intClose > -1 AndAlso intClose > intOpen + 1 AndAlso p_CodedError.Length > intClose Then
                strCode = p_CodedError.Substring(intOpen + 1, intClose - intOpen - 1)
                strReadable = MSHResources.GetString("_SCVMMErrorCode_" & strCode)
            End If
            If strReadable IsNot Nothing Then
                Try
                    ' Removes tokens of the form %Name; (a percent sign, then letters, digits or
                    ' underscores, then a semicolon), so "VM %VMName; failed" becomes "VM
                    ' failed".
                    Dim rgxPlaceholder As New Regex("%[a-zA-Z0-9_]+;")
                    strReadable = rgxPlaceholder.Replace(strReadable, String.Empty)
                Catch ex As Exception

                End Try
                Return strReadable
            End If
            Return p_CodedError
        Catch ex As Exception
            Return p_CodedError
        End Try
    End Function

#Region "Types"

    ''' <summary>
    ''' Each constant's value is identical to its name, so the names serve directly as key strings.
    ''' </summary>
    Private Class GuestInfoKeys

        Public Const CSDVersion As String = "CSDVersion"
        Public Const FullyQualifiedDomainName As String = "FullyQualifiedDomainName"
        Public Const IntegrationServicesVersion As String = "IntegrationServicesVersion"
        Public Const NetworkAddressIPv4 As String = "NetworkAddressIPv4"
        Public Const NetworkAddressIPv6 As String = "NetworkAddressIPv6"
        Public Const OSBuildNumber As String = "OSBuildNumber"
        Public Const OSEditionId As String = "OSEditionId"
        Public Const OSMajorVersion As String = "OSMajorVersion"
        Public Const OSMinorVersion As String = "OSMinorVersion"
        Public Const OSName As String = "OSName"
        Public Const OSPlatformId As String = "OSPlatformId"
        Public Const OSSignature As String = "OSSignature"
        Public Const OSVendor As String = "OSVendor"
        Public Const OSVersion As String = "OSVersion"
        Public Const ProcessorArchitecture As String = "ProcessorArchitecture"
        Public Const ProductType As String = "ProductType"
        Public Const RDPAddressIPv4 As String = "RDPAddressIPv4"
        Public Const RDPAddressIPv6 As String = "RDPAddressIPv6"
        Public Const ServicePackMajor As String = "ServicePackMajor"
        Public Const ServicePackMinor As String = "ServicePackMinor"
        Public Const SuiteMask As String = "SuiteMask"

    End Class

    ''' <summary>
    ''' Byte-backed, with values in two ranges, 0 to 4 and 100 to 111.
    ''' </summary>
    Private Enum SummaryInformations As Byte
        Name = 0
        ElementName = 1
        CreationTime = 2
        Notes = 3
        NumberOfProcessors = 4
        EnabledState = 100
        ProcessorLoad = 101
        ProcessorLoadHistory = 102
        MemoryUsage = 103
        HeartBeat = 104
        UpTime = 105
        GuestOperatingSystem = 106
        Snapshots = 107
        AsynchronousTasks = 108
        HealthState = 109
        OperationalStatus = 110
        StatusDescriptions = 111
    End Enum

    Private Enum VMRequestedStateChange As Integer
        ShutdownVM = 0
        PowerOnVM = 1
        PowerOffVM = 2
        PauseVM = 3
        ResumeVM = 4
        ResetVM = 5
        RebootVM = 6
        SaveStateVM = 7
        DiscardSavedStateVM = 8
    End Enum

#End Region

End Class
