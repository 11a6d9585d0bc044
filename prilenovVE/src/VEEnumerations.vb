''' <summary>
''' Power state of a machine. The names without prefix are the same states as their powerState_
''' counterparts, so checks written with either name agree.
''' </summary>
Public Enum PowerState
    powerState_Unknown = 0
    powerState_On
    powerState_Off
    powerState_Suspended
    powerState_Paused
    powerState_Stored
    powerState_Resuming
    powerState_Migrating
    powerState_createCheckpoint
    powerState_DeleteVM
    powerState_DeleteCheckpoint
    powerState_DiscardingVM
    powerState_DiscardSavedState
    powerState_Pausing
    powerState_PoweringOff
    powerState_RecoveringCheckpoint
    powerState_Reset
    powerState_Restoring
    powerState_Saving
    powerState_Starting
    powerState_UNDERCREATION
    powerState_Underlivecloning
    powerState_UNDERREPLACEMENT
    powerState_UNDERTEMPLATECREATION
    powerState_UNDERUPDATE
    powerState_FAILED
    Powerstate_FinishingCheckpointOperation
    Powerstate_Initializingcheckpointoperation
    Powerstate_MergingDrives
    PendingCreation
    PoweredOn = powerState_On
    PoweredOff = powerState_Off
    Suspended = powerState_Suspended
    Paused = powerState_Paused
End Enum

''' <summary>State of the guest tools; the tools* names are the same states as their VMTools* names.</summary>
Public Enum VMToolsStatus
    VMToolsUnknown = 0
    VMToolsCurrent
    VMToolsNotInstalled
    toolsOk = VMToolsCurrent
    toolStatusNotInstalled = VMToolsNotInstalled
End Enum

''' <summary>State of a task on the server; the two spellings of a state have one value.</summary>
Public Enum TaskStatus
    Unknown = 0
    Running
    Completed
    NotFound
    Failed
    Canceled
    Canceling
    Errored = Failed
    Cancelled = Canceled
    Cancelling = Canceling
End Enum

''' <summary>Kind of an item of the environment's structure.</summary>
Public Enum VEStructureTypes
    Undefined = 0
    [Unknown]
    Host
    LibraryServer
    Datacenter
    Datastore
    HostDetails
    NetworkLogicalNetwork
    NetworkVMNetwork
    NetworkVMSubnet
    VMNetwork
    Folder_Vms_and_Templates
    Folder_Hosts_and_Clusters
    Datasets
    ComputeResource
    VMHost = Host
    VEHost = Host
    L_Server = LibraryServer
End Enum

''' <summary>Kind of virtual environment; every Microsoft name is the one Hyper-V/SCVMM platform.</summary>
Public Enum VirtualEnvironmentType
    VMware = 1
    MicrosoftHyperV = 2
    HyperV = MicrosoftHyperV
    Microsoft = MicrosoftHyperV
    MSH = MicrosoftHyperV
    VirtualMachineManager = MicrosoftHyperV
End Enum

Public Enum ObjectTypes
    AllObjectTypes = 0
    VirtualMachine
    VirtualMachineTemplate
    Template = VirtualMachineTemplate
End Enum

''' <summary>Functions a connector may not support (see VEConnector.NotSupportedVEFunctions).</summary>
Public Enum VEFunctions
    Bla
    ChangeName
    ChangeDescription
    ChangeState
    LoadOrSaveVmConfigFile
    GetPerformance
    ChangeCpu
    SaveAsTemplate
    HostRating
End Enum

''' <summary>What follows when a monitored task succeeds.</summary>
Public Enum TaskSuccessEvent
    VMStateEventTask
    StartFollowUp
    CloneVM
    CloneVMFollowUpJob
    NewVM
    StartVMTemplate
    NewVMTemplate
    GetVMPowerStatus
    ShutDownVM
End Enum

Public Enum CloneCreateResults
    Sucessful
    Failed
End Enum

Public Enum VEFilePathPartType
    Folder
    VmHostDisk
    vMshLibraryShare
    [Error]
End Enum

Public Enum VirtualHardwareVersion
    VirtualHardwareVersionUnknown = 0
    DefaultHVVMGeneration1
    DefaultHVVMGeneration2
End Enum

Public Enum NetworkIsolationTypes
    ExternallySwitchOnPremisesNetwork
    VLanNetwork
    PVLanNetwork
End Enum
