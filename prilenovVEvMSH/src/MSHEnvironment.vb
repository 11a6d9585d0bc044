Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Management
Imports System.Management.Automation
Imports System.Management.Automation.Language
Imports System.Reflection
Imports System.Resources
Imports System.Text
Imports prileno.vVE
Imports prileno.vVE.vMSH.MSHEnvironment

''' <summary>
''' This class is used to handle operations to the MSH environment.
''' All queries from vVE.MSHLogic are executed here.
''' </summary>
''' <remarks>
''' Connector to connect to and collect objects from MSH Environment.
''' </remarks>
Partial Public Class MSHEnvironment
    Inherits VEConnector

    '
    ' Inherits from the abstract base class VEConnector:
    ' * NotSupportedVEFunctions           list of vVE functions that cannot be supported
    ' * [MSHEnvironment]                  class constructor
    ' * ChangeSpec                        changes the hardware configuration of a VM  / VM template
    ' * CheckEnvironmentSettings          check if all necessary data stored in vVE and Metadata is provided
    ' * ConnectTheEnvironment             try to connect to SCVMM server
    ' * GetVirtualMachine                 collects a VM / template including all objects down in the structures (computer systems, images, ...)
    ' * GetVirtualMachineByName           collects a VM / template including all objects down in the structures (computer systems, images, ...)
    ' * ExecuteVMAction                   executes a vVE VMAction on a VM / template
    ' * GetHosts                          gets the vHosts sorted in the MSHEnvironment provided hierarchy
    ' * SetVMOwner                        set VMM/CustomProperty1 to owner name
    ' * GetVMOwner                        get owner from VMM/CustomProperty1
    ' * ChangeMemSettings                 changes the memory configuration of a VM
    ' * GetHostPerformanceInfos           read and store performance infos (CPU cores, ...) of all hosts in the MSHEnv
    ' * GetVMPerformanceInfos             read the performance infos like CPU and disks into the VMs
    ' * SetVMNetworkSettings              change network settings of VM/Template
    ' * GetVirtualMachineOrTemplate       get a VM object via SCVMM server ID
    ' * GetChildsOfObjects                returns the child objects to the Object specified as parameter
    ' * GetSettings                       returns all entered settings to the related connection (conn. info)

#Region "constants and private members"

    Private Const HOST_IDENTIFIER As String = "MICROSOFT HOSTING COMPUTER SYSTEM"
    Private Const DEBUG_VERBOSE_LOCAL As Boolean = False
    Private Const IGNORE_CASE As Boolean = True

    Private Const c_VmPropertyNamesBase As String = "ComputerName,CPUCount,Description,Generation,HasVMAdditions,HostId,HostName,HostType,ID,Location,Memory,Name,ObjectType,OperatingSystem,PerfCPUUtilization,PerfMemory,Status,StatusString,TotalSize,Owner,VirtualNetworkAdapters,VMAddition,VMId"
    Private Const c_VmPropertyNamesExtended As String = "ComputerName,CPUCount,Description,Generation,HasVMAdditions,HostId,HostName,HostType,ID,Location,Memory,Name,ObjectType,OperatingSystem,PerfCPUUtilization,PerfMemory,Status,StatusString,TotalSize,Owner,VirtualNetworkAdapters,VMAddition,VMId,@{Name=""VMNetwork""; Expression = {$_.VirtualNetworkAdapters.VMNetwork}},VirtualHardDisks,@{Name=""VMMServer""; Expression = {$_.ServerConnection.Name}},BootOrder,CapabilityProfile,CPUMax,CPUPerVirtualNumaNodeMaximum,CPUReserve,CPUType,DiskIO,DynamicMemoryBufferPercentage,DynamicMemoryEnabled,DynamicMemoryMaximumMB,DynamicMemoryMinimumMB,ExpectedCPUUtilization,FirstBootDevice,HAVMPriority,IsDRProtectionRequired,IsHighlyAvailable,LimitCPUForMigration,LimitCPUFunctionality,MemoryPerVirtualNumaNodeMaximumMB,MemoryWeight,MonitorMaximumCount,MonitorResolutionMaximum,NetworkUtilization,NumaIsolationRequired,NumLockEnabled,RecoveryPointObjective,RelativeWeight,SecureBootEnabled,ServerConnection,UserRole,UserRoleID,VirtualNumaNodesPerSocketMaximum,VirtualVideoAdapterEnabled"
    Private Const c_VMTemplatePropertyNamesBase As String = "ComputerName,CPUCount,Description,Generation,HasVMAdditions,ID,IsCustomizable,Memory,Name,ObjectType,OperatingSystem,Status,VirtualNetworkAdapters,VMAddition"
    Private Const c_VMTemplatePropertyNamesExtended As String = "ComputerName,CPUCount,Description,Generation,HasVMAdditions,ID,IsCustomizable,Memory,Name,ObjectType,OperatingSystem,Status,VirtualNetworkAdapters,VMAddition,@{Name=""VMNetwork""; Expression = {$_.VirtualNetworkAdapters.VMNetwork}},VirtualHardDisks,VirtualDiskDrives,VirtualCOMPorts,VirtualSCSIAdapters,VirtualDVDDrives,VirtualFloppyDrive,@{Name=""VirtualFloppyDisk""; Expression = {$_.VirtualFloppyDrive.VirtualFloppyDisk}},@{Name=""VMMServer""; Expression = {$_.ServerConnection.Name}},Admin,AdminPasswordHasValue,AdminPasswordRunAsAccount,AutoLogonCount,AutoLogonCredential,DNSDomainName,DomainAdmin,DomainAdminPasswordHasValue,DomainJoinOrganizationalUnit,FullName,GuiRunOnceCommands,JoinDomain,JoinDomainRunAsAccount,JoinWorkgroup,KeyFile,KeyString,MergeAnswerFile,OrgName,OSType,ProductKey,ProductKeyHasValue,ServerFeatures,SysprepScript,TimeZone,UnattendSettings,BootOrder,CapabilityProfile,CPUMax,CPUPerVirtualNumaNodeMaximum,CPUReserve,CPUType,DiskIO,DynamicMemoryBufferPercentage,DynamicMemoryEnabled,DynamicMemoryMaximumMB,DynamicMemoryMinimumMB,ExpectedCPUUtilization,FirstBootDevice,IsDRProtectionRequired,IsHighlyAvailable,MemoryPerVirtualNumaNodeMaximumMB,MemoryWeight,MonitorMaximumCount,MonitorResolutionMaximum,NetworkUtilization,NumaIsolationRequired,NumLockEnabled,RecoveryPointObjective,RelativeWeight,SecureBootEnabled,ServerConnection,VirtualNumaNodesPerSocketMaximum,VirtualVideoAdapterEnabled"
    Private Const c_HostPropertyNamesBase As String = "OverallState,Name,FullyQualifiedDomainName,ComputerName,VMPaths,VirtualizationPlatform,SupportsLiveMigration,VMHostGroup,HostCluster,VMs,DiskVolumes,RemoteStorageTotalCapacity,RemoteStorageAvailableCapacity,LocalStorageTotalCapacity,LocalStorageAvailableCapacity,TotalStorageCapacity,AvailableStorageCapacity,UsedStorageCapacity,ID,ObjectType,VirtualServerState,MinimumMemoryPerVM,MaximumMemoryPerVM,SuggestedMaximumMemoryPerVM"
    Private Const c_HostPropertyNamesSort As String = "VirtualizationPlatform,Name"
    Private Const c_JobPropertyNamesBase As String = "CmdletName,CurrentStep,Description,EndTime,ErrorInfo,ID,Name,ObjectType,Owner,OwnerIdentifier,Progress,ProgressValue,ResultName,ResultObjectID,ResultObjectType,ResultObjectTypeName,StartTime,Status,StatusString,Target,TargetObjectID,TargetObjectType"
    Private Const c_JobPropertyNamesExtended As String = "CmdletName,CurrentStep,Description,EndTime,ErrorInfo,ID,Name,ObjectType,Owner,OwnerIdentifier,Progress,ProgressValue,ResultName,ResultObjectID,ResultObjectType,ResultObjectTypeName,StartTime,Status,StatusString,Target,TargetObjectID,TargetObjectType,AdditionalMessages,IsCompleted,IsFullyCached,IsRestartable,IsStoppable,IsViewOnly,IsVisible,MarkedForDeletion,RootStep,ServerConnection,SessionOwner,Source,Steps,StepsLoaded,WasNotifiedOfCancel"
    Private Const c_HostGroupPropertyNamesAll As String = "AllChildGroups,AllChildHosts,AllowUnencryptedTransfers,ChildGroups,CreationDate,Creator,Description,Hosts,ID,InheritNetworkSettings,IsFullyCached,IsRoot,MarkedForDeletion,ModificationDate,ModifiedBy,Name,ObjectType,ParentHostGroup,Path,ServerConnection"
    Private Const c_HostRatingPropertyNamesAll As String = "CapabilityProfile,Cloud,DeploymentErrorList,DeploymentPreference,Description,EstimatedHostDiskSpaceRemaining,EstimatedHostMemoryRemaining,EstimatedHostPerf,HasQueriedFabricInformation,ID,InfoReasonList,IsFullyCached,IsNicOptimizationAvailable,IsViewOnly,Name,ObjectType,PreferredStorage,PreferredVolume,Rating,SANErrorDescriptionList,ServerConnection,TransferType,VMHost,WarningReasonList,ZeroRatingReasonList"

    Private Shared m_bgwMonitoringJob As BackgroundWorker
    Private Shared m_Heartbeat As DateTime
    Private Shared m_resMSH As ResourceManager
    Private Shared m_resMain As ResourceManager
    Private m_objScope As ManagementScope
    Private m_objSearcher As ManagementObjectSearcher
    Private Shared m_lstTasks As List(Of TaskEntry)
    Private Shared m_lstTasksSyncObject As Object = New Object()
    Private m_PowerShellHelper As CPowershellHelper

#End Region

    ''' <summary>
    ''' id of class
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property MyType() As VirtualEnvironmentType
        Get
            Return VirtualEnvironmentType.MicrosoftHyperV
        End Get
    End Property

#Region "public members"

    ''' <summary>
    ''' RM of this Class made Global
    ''' </summary>
    ''' <remarks>Mainly uses the vVEConnectors.MSH.xx.resx</remarks>
    Public Shared Property MSHResources() As ResourceManager
        Get
            If m_resMSH Is Nothing Then
                m_resMSH = New ResourceManager("prileno.vVEResources.MSHStringResources", Assembly.Load("vVEResources"))
            End If
            Return m_resMSH
        End Get
        Set(ByVal Value As ResourceManager)
            m_resMSH = Value
        End Set
    End Property

    Friend Shared Property MainResources() As ResourceManager
        Get
            If m_resMain Is Nothing Then
                m_resMain = New ResourceManager("prileno.vVEResources.MainStringResources", Assembly.Load("vVEResources"))
            End If
            Return m_resMain
        End Get
        Set(ByVal Value As ResourceManager)
            m_resMain = Value
        End Set
    End Property

    ''' <summary>
    ''' List of functions which are not supported by VMM/PowerShell (Host Rating).
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property NotSupportedVEFunctions() As List(Of VEFunctions)
        Get
            If m_lstNoSupFunctions Is Nothing Then
                m_lstNoSupFunctions = New List(Of VEFunctions)
                m_lstNoSupFunctions.Add(VEFunctions.Bla)
                m_lstNoSupFunctions.Add(VEFunctions.ChangeName)
                m_lstNoSupFunctions.Add(VEFunctions.ChangeDescription)
                m_lstNoSupFunctions.Add(VEFunctions.ChangeState)
                m_lstNoSupFunctions.Add(VEFunctions.LoadOrSaveVmConfigFile)
                m_lstNoSupFunctions.Add(VEFunctions.GetPerformance)
                m_lstNoSupFunctions.Add(VEFunctions.ChangeCpu)
                m_lstNoSupFunctions.Add(VEFunctions.SaveAsTemplate)
                m_lstNoSupFunctions.Add(VEFunctions.HostRating)
            End If
            Return m_lstNoSupFunctions
        End Get
    End Property

#End Region

#Region "initialize and connect"

    ''' <summary>
    ''' needed for run-time creation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' An instance of this class should be bound to exactly one server to
    ''' exclude dependencies between the virtual machines and different servers.
    ''' </summary>
    ''' <param name="HostClass">The environment whose membership is to be managed.</param>
    Public Sub New(ByVal HostClass As VirtualEnvironment)
        MyBase.New(HostClass)
    End Sub

    ''' <summary>
    ''' This function checks whether the MSHEnvironment has enough data to connect with.
    ''' If so, the PowerShell runspace pool is opened when it is not yet available.
    ''' </summary>
    ''' <param name="environment">MSHEnvironment properties storage. </param>
    ''' <returns>True if at least ServerAddress and Username is set, else false.</returns>
    Public Overrides Function CheckEnvironmentSettings(ByVal environment As VirtualEnvironment) As Boolean

        If environment Is Nothing OrElse String.IsNullOrEmpty(environment.ServerAddress) OrElse _
             String.IsNullOrEmpty(environment.Username) Then
            Return False
        End If

        Dim blnPowerShellAvailable As Boolean = False
        Dim blnTestAgain As Boolean = False
        If m_clsEnvironment Is Nothing OrElse m_clsEnvironment.ServerAddress <> environment.ServerAddress OrElse _
             m_clsEnvironment.Username <> environment.Username OrElse m_clsEnvironment.Password <> environment.Password OrElse _
             m_clsEnvironment.Port <> environment.Port Then
            blnTestAgain = True
        End If

        If m_PowerShellHelper Is Nothing Then
            m_PowerShellHelper = New CPowershellHelper(environment)
        Else
            If blnTestAgain Then
                m_PowerShellHelper.Init(environment)
            End If
            If m_PowerShellHelper.IsPowerShellAvailable() Then
                blnPowerShellAvailable = True
            End If
        End If

        If Not blnPowerShellAvailable Then
            m_PowerShellHelper.OpenRunspacePool()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Connects to the MSHEnvironment (via PowerShell)
    ''' </summary>
    ''' <param name="environment">MSHEnvironment properties storage. </param>
    ''' <returns>a boolean value indicating success.</returns>
    Protected Overrides Function ConnectTheEnvironment(ByVal environment As VirtualEnvironment) As Boolean

        If environment Is Nothing OrElse String.IsNullOrEmpty(environment.ServerAddress) OrElse _
             String.IsNullOrEmpty(environment.Username) Then
            Return False
        End If

        Dim blnTestAgain As Boolean = False
        If m_clsEnvironment Is Nothing OrElse m_clsEnvironment.ServerAddress <> environment.ServerAddress OrElse _
             m_clsEnvironment.Username <> environment.Username OrElse m_clsEnvironment.Password <> environment.Password OrElse _
             m_clsEnvironment.Port <> environment.Port Then
            ' Try to connect.
            blnTestAgain = True
        End If

        If m_PowerShellHelper Is Nothing Then
            m_PowerShellHelper = New CPowershellHelper(environment)
        ElseIf blnTestAgain Then
            m_PowerShellHelper.Init(environment)
        End If

        ' If the PS interpreter isn't available, the environment is disconnected!
        Try
            ' if SCMVM 2012 it is very time consuming to create the runspace pool therefore we split this step into a seperate function, here it is done
            If Not m_PowerShellHelper.PrepareForSCVMM() Then
                Throw New Exception(String.Format(MSHResources.GetString("ErrorPowerShellConnect"), environment.ServerAddress))
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' If PS-Helper is OK, set the VirtualEnvironmentServer:
        Try
            ConnectedAddress = environment.ServerAddress
        Catch
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Logoff and deallocate allocated ressources.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub DisconnectEnvironment()

    End Sub

#End Region

#Region "read objects of VMM"

    ''' <summary>
    ''' Returns a separated enumeration of the names of a given enumeration.
    ''' </summary>
    ''' <param name="p_Enum"></param>
    ''' <param name="p_Seperator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEnumNamesAsOneString(ByVal p_Enum As Type, ByVal p_Seperator As Char) As String
        Return String.Join(p_Seperator, System.Enum.GetNames(p_Enum))
    End Function

    ''' <summary>
    ''' This routine gets the child items of a given object from MSH.
    ''' Obsolete because overridden.
    ''' </summary>
    ''' <param name="StartObject">The VEStructureItem object whose child objects are to be read</param>
    ''' <param name="ChildType">all or a specific type (page, host, ...) can be passed here</param>
    ''' <remarks></remarks>
    Protected Overrides Function GetObjectChilds(ByVal StartObject As VEStructureItem, ByVal ChildType As ObjectTypes) _
            As Dictionary(Of String, VirtualMachine)
        Return GetObjectChilds(StartObject, ChildType, False)
    End Function

    ''' <summary>
    ''' This routine gets the child items of a given object from MSH.
    ''' </summary>
    ''' <param name="StartObject">The VEStructureItem object whose child objects are to be read</param>
    ''' <param name="ChildType">all or a specific type (page, host, ...) can be passed here</param>
    ''' <params name="AllInfos">Used to decide whether to get a lot of additional informatino or not.</params>
    ''' <remarks></remarks>
    Protected Overrides Function GetObjectChilds(ByVal StartObject As VEStructureItem, ByVal ChildType As ObjectTypes, ByVal AllInfos As Boolean) _
            As Dictionary(Of String, VirtualMachine)

        Dim VirtualMachineList As New Dictionary(Of String, VirtualMachine)
        Dim vVMs As Collection(Of PSObject) = Nothing
        Dim vTemplates As Collection(Of PSObject) = Nothing

        If (m_PowerShellHelper Is Nothing) OrElse Not m_PowerShellHelper.IsPowerShellAvailable() Then
            If Not ConnectEnvironment() Then
                Return VirtualMachineList
            End If
        End If

        '
        '   B E G I N   r e a d   V M   i n f o s   f r o m   V M M  - - - - - - - - - - - - - - - - - --
        '
        Dim strCommandstring As String

        If ChildType = ObjectTypes.AllObjectTypes Or ChildType = ObjectTypes.VirtualMachine Then
            If AllInfos Then
                strCommandstring = String.Format(My.Resources.PSSC_Get_VM_Select, c_VmPropertyNamesExtended)
            Else
                strCommandstring = String.Format(My.Resources.PSSC_Get_VM_Select, c_VmPropertyNamesBase)
            End If
            vVMs = m_PowerShellHelper.ExecuteCommand(strCommandstring, False)
        End If

        '
        '   B E G I N   r e a d   T e m p l a t e   i n f o s   f r o m   V M M  - - - - - - - - - - - - - - - - - --
        '
        If ChildType = ObjectTypes.AllObjectTypes Or ChildType = ObjectTypes.VirtualMachineTemplate Then
            If AllInfos Then
                strCommandstring = String.Format(My.Resources.PSSC_Get_Template_Select, c_VMTemplatePropertyNamesExtended)
            Else
                strCommandstring = String.Format(My.Resources.PSSC_Get_Template_Select, c_VMTemplatePropertyNamesBase)
            End If
            vTemplates = m_PowerShellHelper.ExecuteCommand(strCommandstring, False)
        End If

        '
        '   B E G I N   set the total steps for the read action (objects for progress calculation)   - - - - - - - - - - - - - - - - - --
        '
        Dim lngTotalSteps As Integer
        If (vVMs IsNot Nothing AndAlso vVMs.Count > 0 AndAlso vTemplates IsNot Nothing AndAlso vTemplates.Count > 0) = True Then
            lngTotalSteps = vVMs.Count + vTemplates.Count
        ElseIf (vVMs IsNot Nothing AndAlso vVMs.Count > 0) = True Then
            lngTotalSteps = vVMs.Count  ' vVMs 1st or only source
        ElseIf (vTemplates IsNot Nothing AndAlso vTemplates.Count > 0) = True Then
            lngTotalSteps = vTemplates.Count  ' vTemplates only source
        Else
            ' We've nothing to read
            Return Nothing
        End If

        Try
            EventObjectChildCount(lngTotalSteps)
        Catch
        End Try

        '
        '   B E G I N   process the VMs  - - - - - - - - - - - - - - - - - - - - - - - - - -
        '
        If vVMs IsNot Nothing AndAlso vVMs.Count > 0 Then
            Dim objVM As PSObject
            For Each objVM In vVMs
                EventStepReadObjectChilds()
                Dim TempVM As VirtualMachine = SetVMProperties(objVM, ObjectTypes.VirtualMachine, m_PowerShellHelper, AllInfos)
                If Not TempVM Is Nothing Then
                    VirtualMachineList.Add(TempVM.Identifier, TempVM)
                End If
            Next
        End If

        '
        '   B E G I N   process the Templates  - - - - - - - - - - - - - - - - - - - - - - - - - -
        '
        If vTemplates IsNot Nothing AndAlso vTemplates.Count > 0 Then
            Dim objTemplate As PSObject
            For Each objTemplate In vTemplates
                EventStepReadObjectChilds()
                Dim TempTemplate As VirtualMachine = SetVMProperties(objTemplate, ObjectTypes.VirtualMachineTemplate, m_PowerShellHelper, AllInfos)
                If Not TempTemplate Is Nothing Then
                    VirtualMachineList.Add(TempTemplate.Identifier, TempTemplate)
                End If
            Next
        End If

        Return VirtualMachineList

    End Function

    ''' <summary>
    ''' Run the given command and return the first hit as PSObject.
    ''' </summary>
    ''' <params name="p_PowerShellHelperPrepared">A PowershellHelper object to use.</params>
    Private Shared Function GetFirstPSObject(ByVal Commandstring As String, ByRef p_PowerShellHelperPrepared As CPowershellHelper) As PSObject
        If p_PowerShellHelperPrepared Is Nothing OrElse Not p_PowerShellHelperPrepared.IsPowerShellAvailable() Then
            Return Nothing
        End If

        Dim objReadObj As Collection(Of PSObject)
        objReadObj = p_PowerShellHelperPrepared.ExecuteCommand(Commandstring, False)
        If objReadObj IsNot Nothing AndAlso objReadObj.Count > 0 Then
            Try
                EventObjectChildCount(objReadObj.Count)
            Catch
            End Try

            Dim objHost As PSObject
            For Each objHost In objReadObj
                Return objHost
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>Returns the VM or template with all or without all the properties requested</summary>
    Public Overrides Function GetVirtualMachineOrTemplate(ByVal p_VMIdentifier As String, ByVal p_AllProperties As Boolean) As VirtualMachine
        Return GetVirtualMachineOrTemplate(p_VMIdentifier, p_AllProperties, False)
    End Function

    ''' <summary>Returns the VM or template with all or without all the properties requested, refreshed optionally</summary>
    Public Overrides Function GetVirtualMachineOrTemplate(ByVal p_VMIdentifier As String, ByVal p_AllProperties As Boolean, ByVal p_RefreshFromHost As Boolean) As VirtualMachine
        Return GetVirtualMachineOrTemplateViaPSHelper(m_PowerShellHelper, p_VMIdentifier, p_AllProperties, p_RefreshFromHost)
    End Function

    ''' <summary>Returns the VM or template of the given ID using the given PowerShellHelper Object.
    ''' </summary>
    Private Shared Function GetVirtualMachineOrTemplateViaPSHelper(ByVal p_PowershellHelper As CPowershellHelper, ByVal p_VMIdentifier As String, _
                                        ByVal p_AllProperties As Boolean, ByVal p_RefreshFromHost As Boolean) As VirtualMachine
        Dim VM As PSObject = Nothing
        Dim commandstring As String
        Dim vmResult As VirtualMachine

        If p_AllProperties Then
            commandstring = String.Format(My.Resources.PSSC_Get_VM_ByID_Select, p_VMIdentifier, c_VmPropertyNamesExtended)
        Else
            commandstring = String.Format(My.Resources.PSSC_Get_VM_ByID_Select, p_VMIdentifier, c_VmPropertyNamesBase)
        End If

        Try
            VM = GetFirstPSObject(commandstring, p_PowershellHelper)
        Catch ex As MSHPowerShellInvocationException
            ' We catch InvalidCastException as warning, because MSH may return an error 2915
            ' when tags are assigned to objects - at least SCVMM SP1 will do.
            If ex.InnerException IsNot Nothing Then
                If TypeOf ex.InnerException Is System.Management.Automation.RemoteException Then
                    Dim serr As System.Management.Automation.RemoteException = DirectCast(ex.InnerException, System.Management.Automation.RemoteException)
                    If Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("System.InvalidCastException") AndAlso _
                       Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("2915") Then Throw
                End If
            Else
                Throw
            End If
        Catch ex As System.Management.Automation.RemoteException
            If ex.ErrorRecord.FullyQualifiedErrorId.Contains("System.InvalidCastException") OrElse _
               ex.ErrorRecord.FullyQualifiedErrorId.Contains("2915") Then
            Else
                Throw
            End If
        End Try
        If Not VM Is Nothing Then
            vmResult = SetVMProperties(VM, ObjectTypes.VirtualMachine, p_PowershellHelper, p_AllProperties)
            If p_RefreshFromHost Then
                If p_AllProperties Then
                    commandstring = String.Format(My.Resources.PSSC_Read_SCVirtualMachineByID, p_VMIdentifier, c_VmPropertyNamesExtended)
                Else
                    commandstring = String.Format(My.Resources.PSSC_Read_SCVirtualMachineByID, p_VMIdentifier, c_VmPropertyNamesBase)
                End If
                VM = GetFirstPSObject(commandstring, p_PowershellHelper)
                If Not VM Is Nothing Then
                    vmResult = SetVMProperties(VM, ObjectTypes.VirtualMachine, p_PowershellHelper, p_AllProperties)
                End If
            End If
            Return vmResult
        Else
            If p_AllProperties Then
                commandstring = String.Format(My.Resources.PSSC_Get_Template_ByID_Select, p_VMIdentifier, c_VMTemplatePropertyNamesExtended)
            Else
                commandstring = String.Format(My.Resources.PSSC_Get_Template_ByID_Select, p_VMIdentifier, c_VMTemplatePropertyNamesBase)
            End If
            Try
                VM = GetFirstPSObject(commandstring, p_PowershellHelper)
            Catch ex As MSHPowerShellInvocationException
                ' We tolerate the errors 2915 and 801, because MSH may return an error 2915
                ' when tags are assigned to objects - at least SCVMM SP1 will do.
                If ex.InnerException IsNot Nothing Then
                    If TypeOf ex.InnerException Is System.Management.Automation.RemoteException Then
                        Dim serr As System.Management.Automation.RemoteException = DirectCast(ex.InnerException, System.Management.Automation.RemoteException)
                        If serr.ErrorRecord.FullyQualifiedErrorId.Contains("System.InvalidCastException") Then
                            Throw
                        ElseIf Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("2915") AndAlso _
                                   Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("801") Then
                            Throw
                        End If
                    End If
                Else
                    Throw
                End If
            Catch ex As System.Management.Automation.RemoteException
                If ex.ErrorRecord.FullyQualifiedErrorId.Contains("System.InvalidCastException") Then
                    Throw
                ElseIf ex.ErrorRecord.FullyQualifiedErrorId.Contains("2915") OrElse _
                       ex.ErrorRecord.FullyQualifiedErrorId.Contains("801") Then
                Else
                    Throw
                End If
            End Try
            If Not VM Is Nothing Then
                Return SetVMProperties(VM, ObjectTypes.VirtualMachineTemplate, p_PowershellHelper, p_AllProperties)
            Else
                Return Nothing
            End If
        End If

    End Function

    ''' <summary>Returns the VM or template with given name including all requested properties</summary>
    Public Overrides Function GetVirtualMachineOrTemplateByName(ByVal p_VMName As String, ByVal p_AllProperties As Boolean) As VirtualMachine
        Return GetVirtualMachineOrTemplateByNameViaPSHelper(m_PowerShellHelper, p_VMName, p_AllProperties)
    End Function

    ''' <summary>Returns the VM or template with given name including all requested properties</summary>
    Public Shared Function GetVirtualMachineOrTemplateByNameViaPSHelper(ByVal p_PowershellHelper As CPowershellHelper, _
                                    ByVal VMName As String, _
                                    ByVal AllProperties As Boolean) As VirtualMachine
        Try
            'Basic specs of the VM are set here.
            Dim VM As PSObject = Nothing
            Dim commandstring As String

            If AllProperties Then
                commandstring = String.Format(My.Resources.PSSC_Get_VM_ByName_Select, CodeGeneration.EscapeSingleQuotedStringContent(VMName), c_VmPropertyNamesExtended)
            Else
                commandstring = String.Format(My.Resources.PSSC_Get_VM_ByName_Select, CodeGeneration.EscapeSingleQuotedStringContent(VMName), c_VmPropertyNamesBase)
            End If
            Try
                VM = GetFirstPSObject(commandstring, p_PowershellHelper)
            Catch ex As MSHPowerShellInvocationException
                ' We catch InvalidCastException as warning, because MSH may return an error 2915
                ' when tags are assigned to objects - at least SCVMM SP1 will do.
                If ex.InnerException IsNot Nothing Then
                    If TypeOf ex.InnerException Is System.Management.Automation.RemoteException Then
                        Dim serr As System.Management.Automation.RemoteException = DirectCast(ex.InnerException, System.Management.Automation.RemoteException)
                        If Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("System.InvalidCastException") AndAlso _
                           Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("2915") Then Throw
                    End If
                End If
            End Try

            If Not VM Is Nothing Then
                Return SetVMProperties(VM, ObjectTypes.VirtualMachine, p_PowershellHelper, AllProperties)
            Else
                If AllProperties Then
                    commandstring = String.Format(My.Resources.PSSC_Get_Template_ByName_Select, CodeGeneration.EscapeSingleQuotedStringContent(VMName), c_VMTemplatePropertyNamesExtended)
                Else
                    commandstring = String.Format(My.Resources.PSSC_Get_Template_ByName_Select, CodeGeneration.EscapeSingleQuotedStringContent(VMName), c_VMTemplatePropertyNamesBase)
                End If
                Try
                    VM = GetFirstPSObject(commandstring, p_PowershellHelper)
                Catch ex As MSHPowerShellInvocationException
                    ' We tolerate the errors 2915 and 801, because MSH may return an error 2915
                    ' when tags are assigned to objects - at least SCVMM SP1 will do.
                    If ex.InnerException IsNot Nothing Then
                        If TypeOf ex.InnerException Is System.Management.Automation.RemoteException Then
                            Dim serr As System.Management.Automation.RemoteException = DirectCast(ex.InnerException, System.Management.Automation.RemoteException)
                            If serr.ErrorRecord.FullyQualifiedErrorId.Contains("System.InvalidCastException") Then
                                Throw
                            ElseIf Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("2915") AndAlso _
                                       Not serr.ErrorRecord.FullyQualifiedErrorId.Contains("801") Then
                                Throw
                            End If
                        End If
                    Else
                        Throw
                    End If
                End Try
                If Not VM Is Nothing Then
                    Return SetVMProperties(VM, ObjectTypes.VirtualMachineTemplate, p_PowershellHelper, AllProperties)
                Else
                    Return Nothing
                End If
            End If

        Catch
            Throw
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the VNAs of the VM to the VM ID given as parameter.
    ''' </summary>
    ''' <param name="p_PowerShellHelper">Powershellhelper pool to use to get the data</param>
    ''' <param name="VMorTemplateID">ID of the VM</param>
    ''' <returns>Collection of network adapters.</returns>
    Private Shared Function GetVirtualNetworkAdaptersByID(ByVal p_PowerShellHelper As CPowershellHelper, ByVal VMorTemplateID As String, ByVal IsTemplate As Boolean) As Collection(Of PSObject)
        Dim commandstring As String

        If IsTemplate Then
            commandstring = String.Format(My.Resources.PSSC_Get_NetworkAdaptersOfTemplate_ByID, VMorTemplateID)
        Else
            commandstring = String.Format(My.Resources.PSSC_Get_NetworkAdaptersOfVM_ByID, VMorTemplateID)
        End If


        Return p_PowerShellHelper.ExecuteCommand(commandstring, False)

    End Function

    ''' <summary>
    ''' Returns the SCSI adapters of the VM or template to the name given as parameter.
    ''' </summary>
    ''' <param name="VMorTemplateName">Name of the VM or template</param>
    ''' <returns>Collection of SCSI Adapters.</returns>
    Private Function GetVirtualSCSIAdaptersByVMName(ByVal VMorTemplateName As String, ByVal IsTemplate As Boolean) As Collection(Of PSObject)

        Dim commandstring As String
        If IsTemplate Then
            commandstring = String.Format(My.Resources.PSSC_Get_SCSIAdaptersOfTemplate_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMorTemplateName))
        Else
            commandstring = String.Format(My.Resources.PSSC_Get_SCSIAdaptersOfVM_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMorTemplateName))
        End If

        Return m_PowerShellHelper.ExecuteCommand(commandstring, False)

    End Function

    ''' <summary>
    ''' Returns the DVD Drives of the VM or template to the name given as parameter.
    ''' </summary>
    ''' <param name="VMorTemplateName">Name of the VM or template</param>
    ''' <returns>Collection of DVD drives.</returns>
    Private Function GetVirtualDVDDrivesByVMName(ByVal VMorTemplateName As String, ByVal IsTemplate As Boolean) As Collection(Of PSObject)

        Dim commandstring As String
        If IsTemplate Then
            commandstring = String.Format(My.Resources.PSSC_Get_DVDDrivesOfTemplate_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMorTemplateName))
        Else
            commandstring = String.Format(My.Resources.PSSC_Get_DVDDrivesOfVM_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMorTemplateName))
        End If

        Return m_PowerShellHelper.ExecuteCommand(commandstring, False)

    End Function

    ''' <summary>
    ''' Returns the COM Ports of the VM or template to the name given as parameter.
    ''' </summary>
    ''' <param name="VMorTemplateName">Name of the VM or template</param>
    ''' <returns>Collection of COM ports.</returns>
    Private Function GetVirtualCOMPortsByVMName(ByVal VMorTemplateName As String, ByVal IsTemplate As Boolean) As Collection(Of PSObject)
        Dim commandstring As String
        If IsTemplate Then
            commandstring = String.Format(My.Resources.PSSC_Get_COMPortsOfTemplate_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMorTemplateName))
        Else
            commandstring = String.Format(My.Resources.PSSC_Get_COMPortsOfVM_ByName, CodeGeneration.EscapeSingleQuotedStringContent(VMorTemplateName))
        End If

        Return m_PowerShellHelper.ExecuteCommand(commandstring, False)

    End Function

#End Region

End Class
