Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The VMM PowerShell command templates of the SCVMM connector (Resources.resx).</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("prileno.vVE.vMSH.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property PSSC_DiscardSavedState_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_DiscardSavedState_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_AllHosts_Select_Sort() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_AllHosts_Select_Sort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_AllLibraryServers() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_AllLibraryServers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_AllLibraryShares() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_AllLibraryShares", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_AllOperatingSystems() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_AllOperatingSystems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_AllRunAsAccounts() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_AllRunAsAccounts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_COMPortsOfTemplate_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_COMPortsOfTemplate_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_COMPortsOfVM_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_COMPortsOfVM_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_DVDDrivesOfTemplate_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_DVDDrivesOfTemplate_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_DVDDrivesOfVM_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_DVDDrivesOfVM_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_Host_By_ID_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_Host_By_ID_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_LibraryServer_By_ID() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_LibraryServer_By_ID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_NetworkAdaptersOfTemplate_ByID() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_NetworkAdaptersOfTemplate_ByID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_NetworkAdaptersOfVM_ByID() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_NetworkAdaptersOfVM_ByID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_SCSIAdaptersOfTemplate_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_SCSIAdaptersOfTemplate_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_SCSIAdaptersOfVM_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_SCSIAdaptersOfVM_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_SubFoldersOfLibraryServer() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_SubFoldersOfLibraryServer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_SubFoldersOfVMHost() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_SubFoldersOfVMHost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_Template_ByID_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_Template_ByID_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_Template_ByName_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_Template_ByName_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_Template_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_Template_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VMHostVolume() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VMHostVolume", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VMNetworkItemsAll() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VMNetworkItemsAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VMNetworkItemsOfHost() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VMNetworkItemsOfHost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VM_ByID() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VM_ByID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VM_ByID_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VM_ByID_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VM_ByName() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VM_ByName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VM_ByName_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VM_ByName_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Get_VM_Select() As String
            Get
                Return ResourceManager.GetString("PSSC_Get_VM_Select", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Read_GuestInfo() As String
            Get
                Return ResourceManager.GetString("PSSC_Read_GuestInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Read_SCVirtualMachineByID() As String
            Get
                Return ResourceManager.GetString("PSSC_Read_SCVirtualMachineByID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Reboot_VM_ByID_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Reboot_VM_ByID_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Reboot_VM_ByName_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Reboot_VM_ByName_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Reset_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Reset_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Resume_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Resume_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_SaveState_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_SaveState_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Shutdown_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Shutdown_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Start_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Start_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Stop_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Stop_VM_Asynchron", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PSSC_Suspend_VM_Asynchron() As String
            Get
                Return ResourceManager.GetString("PSSC_Suspend_VM_Asynchron", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
