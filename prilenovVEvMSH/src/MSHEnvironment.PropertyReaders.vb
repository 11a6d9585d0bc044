Imports System.Management.Automation

''' <summary>
''' Readers that turn the SCVMM objects inside a VM, template, profile or job into the vMSH model.
''' Each returns Nothing when the object lacks what identifies it.
''' </summary>
Partial Public Class MSHEnvironment
    Inherits VEConnector

    ''' <summary>
    ''' A network is built only when Name is present. ID stays Nothing when the source ID is
    ''' missing, is not a Guid, or is Guid.Empty, so a network can be returned without an ID.
    ''' </summary>
    Private Shared Function SetVMNetworkProperties(vmNetworkPSObject As PSObject, logicalNetworks As List(Of MSHLogicalNetwork)) As MSHVMNetwork
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = vmNetworkPSObject.Properties
        Dim name As String = Nothing
        Dim id As String = Nothing
        SetStringFromPSPropertyInfo(properties("Name"), name)
        ' Both locals start as Nothing and are assigned only when the helpers find a usable value,
        ' so the Name test below also covers a missing Name property.
        SetGuidStringFromPSPropertyInfo(properties("ID"), id)
        If String.IsNullOrEmpty(name) Then Return Nothing

        Dim vmNetwork As New MSHVMNetwork(name, id)
        Dim isolationType As String = Nothing
        SetStringFromPSPropertyInfo(properties("IsolationType"), isolationType)
        ' IsolationType is assigned only for a non-empty string; otherwise this method does not
        ' touch it.
        If Not String.IsNullOrEmpty(isolationType) Then vmNetwork.IsolationType = MSHVMNetwork.GetVmNetworkIsolationType(isolationType)
        ' IsPrivateVLan is assigned only when the source value is an actual Boolean; a string such
        ' as "True" is ignored.
        SetBooleanFromPSPropertyInfo(properties("IsPrivateVlan"), vmNetwork.IsPrivateVLan)
        ' The logical network is taken from the known ones by name, when a list is given.
        If logicalNetworks IsNot Nothing AndAlso properties("LogicalNetwork") IsNot Nothing AndAlso properties("LogicalNetwork").Value IsNot Nothing Then
            ' The value's ToString() is the fallback name, and when the value is a wrapped
            ' PSObject its Name property replaces it; a missing or null Name keeps the fallback.
            ' The match ignores case, so "Corp" finds "CORP". With no match, Find yields Nothing
            ' and LogicalNetwork is set to Nothing.
            Dim logicalNetworkName As String = properties("LogicalNetwork").Value.ToString()
            If TypeOf properties("LogicalNetwork").Value Is PSObject Then SetStringFromPSPropertyInfo(DirectCast(properties("LogicalNetwork").Value, PSObject).Properties("Name"), logicalNetworkName)
            vmNetwork.LogicalNetwork = logicalNetworks.Find(Function(n) String.Equals(n.Name, logicalNetworkName, StringComparison.InvariantCultureIgnoreCase))
        End If
        Return vmNetwork
    End Function

    ''' <summary>
    ''' A disk is identified by its ID alone. A missing, non-Guid or Guid.Empty ID yields Nothing
    ''' even when Name is set. Every other field is optional and keeps its initial value when
    ''' absent.
    ''' </summary>
    Private Shared Function SetVirtualHardDiskProperties(diskPSObject As PSObject) As MSHVirtualHardDisk
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = diskPSObject.Properties
        Dim disk As New MSHVirtualHardDisk()
        SetGuidStringFromPSPropertyInfo(properties("ID"), disk.ID)
        If String.IsNullOrEmpty(disk.ID) Then Return Nothing
        SetStringFromPSPropertyInfo(properties("Name"), disk.Name)
        SetStringFromPSPropertyInfo(properties("HostType"), disk.HostType)
        SetStringFromPSPropertyInfo(properties("HostVolume"), disk.HostVolume)
        SetGuidStringFromPSPropertyInfo(properties("HostVolumeId"), disk.HostVolumeId)
        SetStringFromPSPropertyInfo(properties("LibraryShare"), disk.LibraryShareName)
        SetGuidStringFromPSPropertyInfo(properties("LibraryShareId"), disk.LibraryShareId)
        ' Sizes go through Convert.ToDecimal, so a value that cannot be converted throws out of
        ' this method rather than being skipped.
        SetDecimalFromPSPropertyInfo(properties("MaximumSize"), disk.MaximumSize)
        SetDecimalFromPSPropertyInfo(properties("Size"), disk.Size)
        Return disk
    End Function

    ''' <summary>
    ''' A server without a Name is discarded; FullyQualifiedDomainName is optional.
    ''' </summary>
    Private Shared Function SetVMMServerProperties(serverPSObject As PSObject) As MSHVMMServer
        Dim server As New MSHVMMServer()
        SetStringFromPSPropertyInfo(serverPSObject.Properties("Name"), server.Name)
        SetStringFromPSPropertyInfo(serverPSObject.Properties("FullyQualifiedDomainName"), server.FullyQualifiedDomainName)
        Return If(String.IsNullOrEmpty(server.Name), Nothing, server)
    End Function

    ''' <summary>
    ''' A COM port is identified by PortNumber. It is read into a local Byte? first so that a
    ''' missing number can be told apart from port 0.
    ''' </summary>
    Private Shared Function SetVirtualCOMPortProperties(comPortPSObject As PSObject) As MSHVirtualCOMPort
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = comPortPSObject.Properties
        Dim comPort As New MSHVirtualCOMPort()
        Dim portNumber As Byte? = Nothing
        ' Convert.ToByte throws OverflowException for values outside 0 to 255, such as 300, and
        ' that exception leaves this method.
        SetNullableByteFromPSPropertyInfo(properties("PortNumber"), portNumber)
        If Not portNumber.HasValue Then Return Nothing
        comPort.PortNumber = portNumber.Value
        SetGuidStringFromPSPropertyInfo(properties("ID"), comPort.ID)
        SetStringFromPSPropertyInfo(properties("Name"), comPort.Name)
        SetStringFromPSPropertyInfo(properties("Connection"), comPort.Connection)
        SetStringFromPSPropertyInfo(properties("NamedPipe"), comPort.NamedPipe)
        SetStringFromPSPropertyInfo(properties("TextFile"), comPort.TextFile)
        SetNullableByteFromPSPropertyInfo(properties("HostPort"), comPort.HostPort)
        SetNullableByteFromPSPropertyInfo(properties("VMHostCOMPort"), comPort.VMHostCOMPort)
        SetNullableBooleanFromPSPropertyInfo(properties("WaitForModem"), comPort.WaitForModem)
        Return comPort
    End Function

    ''' <summary>
    ''' An adapter without a usable Guid ID is discarded. Shared stays unassigned unless the source
    ''' holds a Boolean.
    ''' </summary>
    Private Shared Function SetVirtualSCSIAdapterProperties(adapterPSObject As PSObject) As MSHVirtualScsiAdapter
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = adapterPSObject.Properties
        Dim adapter As New MSHVirtualScsiAdapter()
        SetGuidStringFromPSPropertyInfo(properties("ID"), adapter.ID)
        If String.IsNullOrEmpty(adapter.ID) Then Return Nothing
        SetStringFromPSPropertyInfo(properties("Name"), adapter.Name)
        SetStringFromPSPropertyInfo(properties("ScsiControllerType"), adapter.SCSIControllerType)
        SetNullableBooleanFromPSPropertyInfo(properties("Shared"), adapter.Shared)
        Return adapter
    End Function

    ''' <summary>
    ''' A DVD drive is kept only with a usable Guid ID. Bus and Lun are converted with
    ''' Convert.ToInt32, and ISO and ISOId are read independently of each other.
    ''' </summary>
    Private Shared Function SetVirtualDVDDriveProperties(drivePSObject As PSObject) As MSHVirtualDVDDrive
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = drivePSObject.Properties
        Dim drive As New MSHVirtualDVDDrive()
        SetGuidStringFromPSPropertyInfo(properties("ID"), drive.ID)
        If String.IsNullOrEmpty(drive.ID) Then Return Nothing
        SetStringFromPSPropertyInfo(properties("Name"), drive.Name)
        SetNullableIntegerFromPSPropertyInfo(properties("Bus"), drive.Bus)
        SetNullableIntegerFromPSPropertyInfo(properties("Lun"), drive.Lun)
        SetStringFromPSPropertyInfo(properties("Connection"), drive.Connection)
        SetStringFromPSPropertyInfo(properties("HostDrive"), drive.HostDrive)
        SetStringFromPSPropertyInfo(properties("ISO"), drive.ISO)
        SetGuidStringFromPSPropertyInfo(properties("ISOId"), drive.ISOId)
        Return drive
    End Function

    ''' <summary>
    ''' The drive's own ID decides whether anything is returned. The floppy disk is attached
    ''' whenever a disk object is passed, even if that disk has neither ID nor Name.
    ''' </summary>
    Private Shared Function SetVirtualFloppyDriveProperties(drivePSObject As PSObject, diskPSObject As PSObject) As MSHVirtualFloppyDrive
        Dim drive As New MSHVirtualFloppyDrive()
        SetGuidStringFromPSPropertyInfo(drivePSObject.Properties("ID"), drive.ID)
        If String.IsNullOrEmpty(drive.ID) Then Return Nothing
        SetStringFromPSPropertyInfo(drivePSObject.Properties("Name"), drive.Name)
        SetStringFromPSPropertyInfo(drivePSObject.Properties("Connection"), drive.Connection)
        If diskPSObject IsNot Nothing Then
            drive.VirtualFloppyDisk = New MSHVirtualFloppyDisk()
            SetGuidStringFromPSPropertyInfo(diskPSObject.Properties("ID"), drive.VirtualFloppyDisk.ID)
            SetStringFromPSPropertyInfo(diskPSObject.Properties("Name"), drive.VirtualFloppyDisk.Name)
        End If
        Return drive
    End Function

    ''' <summary>
    ''' A feature is identified by Name; DisplayName is optional.
    ''' </summary>
    Private Shared Function SetServerFeatureProperties(featurePSObject As PSObject) As MSHServerFeature
        Dim feature As New MSHServerFeature()
        SetStringFromPSPropertyInfo(featurePSObject.Properties("Name"), feature.Name)
        SetStringFromPSPropertyInfo(featurePSObject.Properties("DisplayName"), feature.DisplayName)
        Return If(String.IsNullOrEmpty(feature.Name), Nothing, feature)
    End Function

    ''' <summary>
    ''' Unlike most readers here, a script is identified by SharePath rather than Name, so a script
    ''' with a Name but no SharePath is dropped.
    ''' </summary>
    Private Shared Function SetScriptProperties(scriptPSObject As PSObject) As MSHScript
        Dim script As New MSHScript()
        SetStringFromPSPropertyInfo(scriptPSObject.Properties("Name"), script.Name)
        SetStringFromPSPropertyInfo(scriptPSObject.Properties("SharePath"), script.SharePath)
        Return If(String.IsNullOrEmpty(script.SharePath), Nothing, script)
    End Function

    ''' <summary>
    ''' Never returns Nothing. Each field stays unassigned when its property is missing, so callers
    ''' may receive an object whose fields are all empty.
    ''' </summary>
    Private Shared Function SetErrorInfoProperties(errorPSObject As PSObject) As MSHErrorInfo
        Dim errorInfo As New MSHErrorInfo()
        SetStringFromPSPropertyInfo(errorPSObject.Properties("DisplayableErrorCode"), errorInfo.ErrorCodeString)
        SetStringFromPSPropertyInfo(errorPSObject.Properties("Problem"), errorInfo.Problem)
        SetStringFromPSPropertyInfo(errorPSObject.Properties("RecommendedAction"), errorInfo.RecommendedAction)
        Return errorInfo
    End Function

    ''' <summary>
    ''' Always returns a step, even one without a Name. ErrorInfo is parsed only when the property
    ''' holds a PSObject; otherwise jobStep.ErrorInfo is left as it was created.
    ''' </summary>
    Private Shared Function SetJobStepProperties(stepPSObject As PSObject) As MSHJobStep
        Dim properties As PSMemberInfoCollection(Of PSPropertyInfo) = stepPSObject.Properties
        Dim jobStep As New MSHJobStep()
        SetStringFromPSPropertyInfo(properties("Name"), jobStep.Name)
        SetStringFromPSPropertyInfo(properties("Description"), jobStep.Description)
        SetStringFromPSPropertyInfo(properties("Status"), jobStep.Status)
        SetNullableIntegerFromPSPropertyInfo(properties("ProgressValue"), jobStep.ProgressValue)
        If properties("ErrorInfo") IsNot Nothing AndAlso TypeOf properties("ErrorInfo").Value Is PSObject Then
            jobStep.ErrorInfo = SetErrorInfoProperties(DirectCast(properties("ErrorInfo").Value, PSObject))
        End If
        Return jobStep
    End Function

End Class
