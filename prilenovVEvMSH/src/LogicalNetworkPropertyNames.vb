''' <summary>
''' Lists the property names of a logical network as string constants, each value spelled exactly
''' like its member name. Several members, such as ID, Name, ExternalId and ObjectType, hold the
''' same text as the members of the same name in the logical network definition class. A key written
''' through either class is therefore the same string. The class holds only constants, visible
''' within this assembly, and has no behaviour.
''' </summary>
Friend Class LogicalNetworkPropertyNames
    Public Const DefaultNetworkManagerForVMNetworkCreation = "DefaultNetworkManagerForVMNetworkCreation"
    Public Const Description = "Description"
    Public Const ExternalId = "ExternalId"
    Public Const ExternalSyncTime = "ExternalSyncTime"
    Public Const ID = "ID"
    Public Const IsFullyCached = "IsFullyCached"
    Public Const IsLogicalNetworkDefinitionIsolated = "IsLogicalNetworkDefinitionIsolated"
    Public Const IsPVLAN = "IsPVLAN"
    Public Const IsViewOnly = "IsViewOnly"
    Public Const LastModifiedByNetworkManager = "LastModifiedByNetworkManager"
    Public Const MarkedForDeletion = "MarkedForDeletion"
    Public Const Name = "Name"
    Public Const NetworkVirtualizationEnabled = "NetworkVirtualizationEnabled"
    Public Const ObjectType = "ObjectType"
    Public Const ServerConnection = "ServerConnection"
    Public Const SupportsExternalVMNetworkDefinitionCreationWithoutIPSubnets = "SupportsExternalVMNetworkDefinitionCreationWithoutIPSubnets"
    Public Const SupportsExternalVMNetworkProvisioning = "SupportsExternalVMNetworkProvisioning"
    Public Const SupportsIPSubnetConfigurationOnExternalVMNetworkDefinitions = "SupportsIPSubnetConfigurationOnExternalVMNetworkDefinitions"
    Public Const UseGRE = "UseGRE"

End Class
