Namespace GuestCustomization

    ''' <summary>How a credential of the customization is given.</summary>
    Public Enum CredentialUseType
        UseCredentialsOfTemplate
        UsePassword
        UseRunAsAccount
    End Enum

    ''' <summary>Where the computer name of a new machine comes from.</summary>
    Public Enum ComputerNamingMode
        UseSpecifiedComputerName
        UseSpecifiedVirtualMachineName
    End Enum

    ''' <summary>
    ''' Settings that customize the guest system of a machine made from a template (sysprep):
    ''' identity, administrator, domain or workgroup, product key, time zone and first-run commands.
    ''' The *HasValue flags tell that the server holds a secret it does not hand out.
    ''' </summary>
    Public Class GuestCustomizationProperties
        Public ComputerName As String
        Public ComputerNamingMode As ComputerNamingMode
        Public RegisteredOwnerName As String
        Public RegisteredOwnerOrganization As String
        Public OperatingSystem As String
        Public OperatingSystemId As String

        Public Admin As String
        Public AdminPassword As String
        Public AdminPasswordHasValue As Boolean?
        Public AdminCredentialTypeToUse As CredentialUseType
        Public AdminPasswordRunAsAccount As String
        Public AdminPasswordRunAsAccountId As String

        Public AutoLogon As Boolean
        Public AutoLogonNumber As Integer
        Public AutoLogonCredential As String
        Public AutoLogonCredentialId As String

        Public DomainToJoin As String
        Public DomainJoinOrganizationalUnit As String
        Public DomainAdminName As String
        Public DomainAdminPassword As String
        Public DomainAdminPasswordHasValue As Boolean?
        Public JoinDomainCredentialTypeToUse As CredentialUseType
        Public JoinDomainRunAsAccount As String
        Public JoinDomainRunAsAccountId As String
        Public WorkgroupToJoin As String

        Public ProductKey As String
        Public ProductKeyHasValue As Boolean?
        Public UseProductKeySpecifiedInTemplate As Boolean?

        Public TimeZone As TimeZoneSpecification
        Public RunOnceCommands As String()
        Public SysprepScriptSharePath As String
        Public UnattendSettings As Dictionary(Of String, String)
    End Class

End Namespace
