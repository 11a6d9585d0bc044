''' <summary>
''' Holds the property names of a logical network definition as string constants, each value spelled
''' exactly like its own member name. Code can use these members in place of repeated literals for
''' the same keys. The class has no state and no methods, and its constants are visible only inside
''' this assembly. Editing a value changes the key text wherever that constant is used, so keep each
''' value equal to its name.
''' </summary>
Friend Class LogicalNetworkDefinitionPropertyNames
    Public Const ExternalId = "ExternalId"
    Public Const ExternalSyncTime = "ExternalSyncTime"
    Public Const HostGroups = "HostGroups"
    Public Const ID = "ID"
    Public Const IsFullyCached = "IsFullyCached"
    Public Const IsolationType = "IsolationType"
    Public Const IsViewOnly = "IsViewOnly"
    Public Const LastModifiedByNetworkManager = "LastModifiedByNetworkManager"
    Public Const LogicalNetwork = "LogicalNetwork"
    Public Const MarkedForDeletion = "MarkedForDeletion"
    Public Const MaximumVMNetworkDefinitionsPerVMNetwork = "MaximumVMNetworkDefinitionsPerVMNetwork"
    Public Const Name = "Name"
    Public Const NetworkEntityAccessType = "NetworkEntityAccessType"
    Public Const NetworkManagerSynchronizationErrors = "NetworkManagerSynchronizationErrors"
    Public Const ObjectType = "ObjectType"
    Public Const ServerConnection = "ServerConnection"
    Public Const SubnetVLans = "SubnetVLans"
    Public Const SupportsExternalVMNetworkProvisioning = "SupportsExternalVMNetworkProvisioning"
    Public Const SupportsIPSubnetConfigurationOnExternalVMNetworkDefinitions = "SupportsIPSubnetConfigurationOnExternalVMNetworkDefinitions"
    Public Const SynchronizationErrors = "SynchronizationErrors"
    Public Const VirtualMachineManagerSynchronizationErrors = "VirtualMachineManagerSynchronizationErrors"
    Public Const VirtualSwitchExtensionManager = "VirtualSwitchExtensionManager"

End Class
