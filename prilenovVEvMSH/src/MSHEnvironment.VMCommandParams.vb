#Region " Imports "

Imports prileno.vVE.GuestCustomization
Imports System.Management.Automation
Imports System.Security

#End Region

Partial Public Class MSHEnvironment
    Inherits VEConnector

#Region " Private Methods "

#Region " Reference: System_Center_Virtual_Machine_Manager_2008_R2_Cmdlet_Reference.doc "

    ''' <summary>
    ''' Generates the PS params NewSCVMTemplate (PowerShell New-SCVMTemplate cmdlet "Creates a new virtual machine (VM) template in the VMM library.").
    ''' </summary>
    ''' <param name="sourceTemplate">the VmTemplate object to use as source.</param>
    ''' <param name="newHardwareProfileName">the name of the hw profile to use.</param>
    ''' <param name="guestOSProperties">the properties to use for guest OS customization.</param>
    ''' <param name="newTemplateName">the name of the template to create.</param>
    ''' <param name="newTemplateDescription">the description of the template to create.</param>
    ''' <param name="newVirtualMachineName">the name of the comp to set via guest OS customization.</param>
    ''' <param name="jobGroup">the job group.</param>
    ''' <param name="vmmServer">the VMM server.</param>
    ''' <param name="getPrerequisiteCmds">prerequisite cmdlet(s) to set prior calling the original one and append additional params.</param>
    ''' <param name="powerShellCredentials">prerequisite PowerShell PSCredential objects to set prior calling the original cmdlet and append additional params.</param>
    ''' <returns>a string representing the PowerShell PSParams for calling the original cmdlet.</returns>
    Private Shared Function GeneratePSParams_NewSCVMTemplate(ByVal sourceTemplate As VirtualMachine, ByVal newHardwareProfileName As String, ByVal guestOSProperties As GuestCustomizationProperties, ByVal newTemplateName As String, ByVal newTemplateDescription As String, ByVal newVirtualMachineName As String, ByVal jobGroup As String, ByVal vmmServer As String, ByRef getPrerequisiteCmds As System.Collections.Generic.List(Of String), ByRef powerShellCredentials As System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, PSCredential))) As String

        ' The prerequisite list is always replaced with a fresh one, even when the function
        ' then returns Nothing, so anything the caller put in it beforehand is lost.
        ' powerShellCredentials, by contrast, is only appended to and is created on first use.
        getPrerequisiteCmds = New System.Collections.Generic.List(Of String)

        If (String.IsNullOrEmpty(newTemplateName)) Then

            ' An empty template name yields Nothing, and the prerequisite list is left empty.
            Return Nothing

        End If

        Dim psParams As String = String.Empty

        'mandatory.
        If (Not String.IsNullOrEmpty(jobGroup)) Then
            ' jobGroup is inserted without quotes or escaping, so it must already be a single
            ' PowerShell token such as a GUID or a variable reference.
            psParams &= String.Format(" -{0} {1}", "JobGroup", jobGroup)
        End If
        psParams &= String.Format(" -{0} ""{1}""", "Name", EscapePSDoubleQuoted(newTemplateName))
        If (Not String.IsNullOrEmpty(newTemplateDescription)) Then
            psParams &= String.Format(" -{0} ""{1}""", "Description", EscapePSDoubleQuoted(newTemplateDescription))
        End If

        'mandatory: param VMTemplate.
        Dim mshOsProfile As MSHGuestOSProfile = Nothing
        If sourceTemplate IsNot Nothing Then
            ' The template's profile is read even when the template has no identifier. Later
            ' steps use it for credentials, answer file, unattend settings and organizational
            ' unit. The matching values in guestOSProperties are only consulted where this
            ' stays Nothing.
            If TypeOf sourceTemplate.GuestOSProfile Is MSHGuestOSProfile Then
                mshOsProfile = CType(sourceTemplate.GuestOSProfile, MSHGuestOSProfile)
            End If
            If Not String.IsNullOrEmpty(sourceTemplate.Identifier) Then
                ' Each prerequisite command assigns a PowerShell variable that psParams then
                ' refers to by name ($sourceTemplate, $newHardwareProfile,
                ' $localAdministratorCredential and so on). The caller must run the
                ' prerequisites in list order, in the same session, before the cmdlet itself.
                ' Renaming a variable here means renaming its reference in psParams too.
                Dim getSourceTemplateCmd As String = "$sourceTemplate = Get-SCVMTemplate"
                If Not String.IsNullOrEmpty(vmmServer) Then
                    getSourceTemplateCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                End If
                getSourceTemplateCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(sourceTemplate.Identifier))
                If Not String.IsNullOrEmpty(sourceTemplate.Name) Then
                    ' The name filter runs on the result of the ID lookup, so a name that does
                    ' not match leaves $sourceTemplate empty even when the ID exists.
                    getSourceTemplateCmd &= String.Format(" | Where-Object {{$_.Name -eq ""{0}""}}", EscapePSDoubleQuoted(sourceTemplate.Name))
                End If
                getPrerequisiteCmds.Add(getSourceTemplateCmd)
                psParams &= String.Format(" -{0} $sourceTemplate", "VMTemplate")
            End If
        End If

        'optional: param HardwareProfile.
        If Not String.IsNullOrEmpty(newHardwareProfileName) Then
            Dim getHardProfCmd As String = "$newHardwareProfile = Get-SCHardwareProfile"
            If Not String.IsNullOrEmpty(vmmServer) Then
                getHardProfCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
            End If
            ' The hardware profile is matched by name only. Several profiles with the same
            ' name leave an array in $newHardwareProfile.
            getHardProfCmd &= String.Format(" | Where-Object {{$_.Name -eq ""{0}""}}", EscapePSDoubleQuoted(newHardwareProfileName))
            getPrerequisiteCmds.Add(getHardProfCmd)
            psParams &= String.Format(" -{0} $newHardwareProfile", "HardwareProfile")
        End If

        'optional: guest OS customization settings.
        If guestOSProperties IsNot Nothing Then
            If Not String.IsNullOrEmpty(newTemplateName) Then

                'param LocalAdministratorCredential.
                If guestOSProperties.AdminCredentialTypeToUse = CredentialUseType.UseCredentialsOfTemplate Then
                    ' With UseCredentialsOfTemplate the credential comes only from the source
                    ' template's run-as account. If that profile or its account ID is missing,
                    ' no LocalAdministratorCredential is emitted at all.
                    If (mshOsProfile IsNot Nothing) AndAlso (mshOsProfile.AdminPasswordRunAsAccount IsNot Nothing) AndAlso Not String.IsNullOrEmpty(mshOsProfile.AdminPasswordRunAsAccount.ID) Then
                        Dim sourceRunAsAccount As MSHRunAsAccount = mshOsProfile.AdminPasswordRunAsAccount
                        Dim getLocAdmInfoCmd As String = "$localAdministratorCredential = Get-SCRunAsAccount"
                        If Not String.IsNullOrEmpty(vmmServer) Then
                            getLocAdmInfoCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                        End If
                        If Not String.IsNullOrEmpty(sourceRunAsAccount.Name) Then
                            getLocAdmInfoCmd &= String.Format(" -Name ""{0}""", EscapePSDoubleQuoted(sourceRunAsAccount.Name))
                        End If
                        getLocAdmInfoCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(sourceRunAsAccount.ID))
                        getPrerequisiteCmds.Add(getLocAdmInfoCmd)
                        psParams &= String.Format(" -{0} $localAdministratorCredential", "LocalAdministratorCredential")
                    End If
                ElseIf guestOSProperties.AdminCredentialTypeToUse = CredentialUseType.UsePassword Then
                    If Not String.IsNullOrEmpty(guestOSProperties.Admin) Then
                        Dim securePassword As New SecureString()
                        ' An empty or missing password still produces a credential holding an
                        ' empty SecureString. Only an empty admin name leaves the parameter
                        ' out.
                        If Not String.IsNullOrEmpty(guestOSProperties.AdminPassword) Then
                            For Each c As Char In guestOSProperties.AdminPassword
                                securePassword.AppendChar(c)
                            Next
                        End If
                        ' Made read-only so the SecureString cannot be changed once it is
                        ' wrapped in the credential.
                        securePassword.MakeReadOnly()
                        Dim cred As New PSCredential(guestOSProperties.Admin, securePassword)
                        ' Created only when a password credential is actually built, so a
                        ' caller passing Nothing may get Nothing back.
                        If powerShellCredentials Is Nothing Then
                            powerShellCredentials = New System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, PSCredential))
                        End If
                        ' The key is the variable name, without the dollar sign, that psParams
                        ' refers to, so the caller can bind the credential to
                        ' $localAdministratorCredential. The password itself never appears in
                        ' the script text.
                        powerShellCredentials.Add(New System.Collections.Generic.KeyValuePair(Of String, PSCredential)("localAdministratorCredential", cred))
                        psParams &= String.Format(" -{0} $localAdministratorCredential", "LocalAdministratorCredential")
                    End If
                ElseIf guestOSProperties.AdminCredentialTypeToUse = CredentialUseType.UseRunAsAccount Then
                    ' The run-as account ID is required. The name is only added as an extra
                    ' filter when present.
                    If Not String.IsNullOrEmpty(guestOSProperties.AdminPasswordRunAsAccountId) Then
                        Dim getLocAdmInfoCmd As String = "$localAdministratorCredential = Get-SCRunAsAccount"
                        If Not String.IsNullOrEmpty(vmmServer) Then
                            getLocAdmInfoCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                        End If
                        If Not String.IsNullOrEmpty(guestOSProperties.AdminPasswordRunAsAccount) Then
                            getLocAdmInfoCmd &= String.Format(" -Name ""{0}""", EscapePSDoubleQuoted(guestOSProperties.AdminPasswordRunAsAccount))
                        End If
                        getLocAdmInfoCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(guestOSProperties.AdminPasswordRunAsAccountId))
                        getPrerequisiteCmds.Add(getLocAdmInfoCmd)
                        psParams &= String.Format(" -{0} $localAdministratorCredential", "LocalAdministratorCredential")
                    End If
                End If

                'param AutoLogonCredential, param AutoLogonCount.
                If guestOSProperties.AutoLogon AndAlso Not String.IsNullOrEmpty(guestOSProperties.AutoLogonCredentialId) AndAlso guestOSProperties.AutoLogonNumber > 0 Then
                    Dim getAutoLogRunAsCmd As String = "$autologonRunAs = Get-SCRunAsAccount"
                    If Not String.IsNullOrEmpty(vmmServer) Then
                        getAutoLogRunAsCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                    End If
                    If Not String.IsNullOrEmpty(guestOSProperties.AutoLogonCredential) Then
                        getAutoLogRunAsCmd &= String.Format(" -Name ""{0}""", EscapePSDoubleQuoted(guestOSProperties.AutoLogonCredential))
                    End If
                    getAutoLogRunAsCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(guestOSProperties.AutoLogonCredentialId))
                    getPrerequisiteCmds.Add(getAutoLogRunAsCmd)
                    psParams &= String.Format(" -{0} $autologonRunAs", "AutoLogonCredential")
                    psParams &= String.Format(" -{0} {1}", "AutoLogonCount", guestOSProperties.AutoLogonNumber)
                End If

                'param Domain, param DomainJoinCredential.
                If Not String.IsNullOrEmpty(guestOSProperties.WorkgroupToJoin) Then
                    psParams &= String.Format(" -{0} ""{1}""", "Workgroup", EscapePSDoubleQuoted(guestOSProperties.WorkgroupToJoin))
                ElseIf Not String.IsNullOrEmpty(guestOSProperties.DomainToJoin) Then
                    If guestOSProperties.JoinDomainCredentialTypeToUse = CredentialUseType.UseCredentialsOfTemplate Then
                        If (mshOsProfile IsNot Nothing) AndAlso (mshOsProfile.JoinDomainRunAsAccount IsNot Nothing) AndAlso Not String.IsNullOrEmpty(mshOsProfile.JoinDomainRunAsAccount.ID) Then
                            Dim sourceRunAsAccount As MSHRunAsAccount = mshOsProfile.JoinDomainRunAsAccount
                            Dim getDomainJoinCreadentialCmd As String = "$domainJoinCredential = Get-SCRunAsAccount"
                            If Not String.IsNullOrEmpty(vmmServer) Then
                                getDomainJoinCreadentialCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                            End If
                            If Not String.IsNullOrEmpty(sourceRunAsAccount.Name) Then
                                getDomainJoinCreadentialCmd &= String.Format(" -Name ""{0}""", EscapePSDoubleQuoted(sourceRunAsAccount.Name))
                            End If
                            getDomainJoinCreadentialCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(sourceRunAsAccount.ID))
                            getPrerequisiteCmds.Add(getDomainJoinCreadentialCmd)
                            ' Domain is emitted only together with a resolved credential, so a
                            ' domain with no usable credential leaves both parameters out. The
                            ' same holds in the other two credential branches.
                            psParams &= String.Format(" -{0} ""{1}""", "Domain", EscapePSDoubleQuoted(guestOSProperties.DomainToJoin))
                            psParams &= String.Format(" -{0} $domainJoinCredential", "DomainJoinCredential")
                        End If
                    ElseIf guestOSProperties.JoinDomainCredentialTypeToUse = CredentialUseType.UsePassword Then
                        If Not String.IsNullOrEmpty(guestOSProperties.DomainAdminName) Then
                            Dim securePassword As New SecureString()
                            If Not String.IsNullOrEmpty(guestOSProperties.DomainAdminPassword) Then
                                For Each c As Char In guestOSProperties.DomainAdminPassword
                                    securePassword.AppendChar(c)
                                Next
                            End If
                            securePassword.MakeReadOnly()
                            Dim cred As New PSCredential(guestOSProperties.DomainAdminName, securePassword)
                            If powerShellCredentials Is Nothing Then
                                powerShellCredentials = New System.Collections.Generic.List(Of System.Collections.Generic.KeyValuePair(Of String, PSCredential))
                            End If
                            powerShellCredentials.Add(New System.Collections.Generic.KeyValuePair(Of String, PSCredential)("domainJoinCredential", cred))
                            psParams &= String.Format(" -{0} ""{1}""", "Domain", EscapePSDoubleQuoted(guestOSProperties.DomainToJoin))
                            psParams &= String.Format(" -{0} $domainJoinCredential", "DomainJoinCredential")
                        End If
                    ElseIf guestOSProperties.JoinDomainCredentialTypeToUse = CredentialUseType.UseRunAsAccount Then
                        If Not String.IsNullOrEmpty(guestOSProperties.JoinDomainRunAsAccountId) Then
                            Dim getDomainJoinCreadentialCmd As String = "$domainJoinCredential = Get-SCRunAsAccount"
                            If Not String.IsNullOrEmpty(vmmServer) Then
                                getDomainJoinCreadentialCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                            End If
                            If Not String.IsNullOrEmpty(guestOSProperties.JoinDomainRunAsAccount) Then
                                getDomainJoinCreadentialCmd &= String.Format(" -Name ""{0}""", EscapePSDoubleQuoted(guestOSProperties.JoinDomainRunAsAccount))
                            End If
                            getDomainJoinCreadentialCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(guestOSProperties.JoinDomainRunAsAccountId))
                            getPrerequisiteCmds.Add(getDomainJoinCreadentialCmd)
                            psParams &= String.Format(" -{0} ""{1}""", "Domain", EscapePSDoubleQuoted(guestOSProperties.DomainToJoin))
                            psParams &= String.Format(" -{0} $domainJoinCredential", "DomainJoinCredential")
                        End If
                    End If
                End If

                'param AnswerFile, param MergeAnswerFile.
                If (mshOsProfile IsNot Nothing) Then
                    ' The template's own answer file takes precedence.
                    ' guestOSProperties.SysprepScriptSharePath is only read when there is no
                    ' template profile at all.
                    If (mshOsProfile.SysprepScript IsNot Nothing) AndAlso Not String.IsNullOrEmpty(mshOsProfile.SysprepScript.SharePath) Then
                        Dim getAnswerFileCmd As String = "$answerFile = Get-Script"
                        If Not String.IsNullOrEmpty(vmmServer) Then
                            getAnswerFileCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                        End If
                        getAnswerFileCmd &= String.Format(" | Where-Object {{$_.SharePath -eq ""{0}""}}", EscapePSDoubleQuoted(mshOsProfile.SysprepScript.SharePath))
                        getPrerequisiteCmds.Add(getAnswerFileCmd)
                        psParams &= String.Format(" -{0} $answerFile", "AnswerFile")
                        If mshOsProfile.MergeAnswerFile.HasValue Then
                            ' Boolean.ToString gives True or False, so this emits $True or
                            ' $False, which PowerShell reads as its boolean constants, e.g.
                            ' -MergeAnswerFile $True.
                            psParams &= String.Format(" -{0} ${1}", "MergeAnswerFile", mshOsProfile.MergeAnswerFile.Value)
                        End If
                    Else
                        ' When the template profile has no answer file, AnswerFile is passed
                        ' explicitly as $null rather than left out.
                        psParams &= String.Format(" -{0} $null", "AnswerFile")
                    End If
                ElseIf Not String.IsNullOrEmpty(guestOSProperties.SysprepScriptSharePath) Then
                    Dim getAnswerFileCmd As String = "$answerFile = Get-Script"
                    If Not String.IsNullOrEmpty(vmmServer) Then
                        getAnswerFileCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                    End If
                    getAnswerFileCmd &= String.Format(" | Where-Object {{$_.SharePath -eq ""{0}""}}", EscapePSDoubleQuoted(guestOSProperties.SysprepScriptSharePath))
                    getPrerequisiteCmds.Add(getAnswerFileCmd)
                    psParams &= String.Format(" -{0} $answerFile", "AnswerFile")
                End If

                'param UnattendSettings.
                If (mshOsProfile IsNot Nothing) Then
                    ' Unlike the answer file, an empty settings list on the template profile
                    ' emits nothing and does not fall back to
                    ' guestOSProperties.UnattendSettings.
                    If (mshOsProfile.UnattendSettings IsNot Nothing) AndAlso (mshOsProfile.UnattendSettings.Count > 0) Then
                        ' Dictionary.Add in the generated script fails on a repeated key, so
                        ' each key may appear only once. This dictionary compares keys
                        ' case-sensitively.
                        getPrerequisiteCmds.Add("$unattendSettings = New-Object 'System.Collections.Generic.Dictionary[String,String]'")
                        For Each unattendSetting As System.Collections.Generic.KeyValuePair(Of String, String) In mshOsProfile.UnattendSettings
                            getPrerequisiteCmds.Add(String.Format("$unattendSettings.Add(""{0}"", ""{1}"")", EscapePSDoubleQuoted(unattendSetting.Key), EscapePSDoubleQuoted(unattendSetting.Value)))
                        Next
                        psParams &= String.Format(" -{0} $unattendSettings", "UnattendSettings")
                    End If
                ElseIf (guestOSProperties.UnattendSettings IsNot Nothing) AndAlso (guestOSProperties.UnattendSettings.Count > 0) Then
                    getPrerequisiteCmds.Add("$unattendSettings = New-Object 'System.Collections.Generic.Dictionary[String,String]'")
                    For Each unattendSetting As System.Collections.Generic.KeyValuePair(Of String, String) In guestOSProperties.UnattendSettings
                        getPrerequisiteCmds.Add(String.Format("$unattendSettings.Add(""{0}"", ""{1}"")", EscapePSDoubleQuoted(unattendSetting.Key), EscapePSDoubleQuoted(unattendSetting.Value)))
                    Next
                    psParams &= String.Format(" -{0} $unattendSettings", "UnattendSettings")
                End If

                'param OperatingSystem.
                If Not String.IsNullOrEmpty(guestOSProperties.OperatingSystemId) Then
                    Dim getOperatingSystemCmd As String = "$operatingSystem = Get-SCOperatingSystem"
                    If Not String.IsNullOrEmpty(vmmServer) Then
                        getOperatingSystemCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
                    End If
                    getOperatingSystemCmd &= String.Format(" -ID ""{0}""", EscapePSDoubleQuoted(guestOSProperties.OperatingSystemId))
                    ' When a name is given, $operatingSystem is set only when both the ID and the name match.
                    If Not String.IsNullOrEmpty(guestOSProperties.OperatingSystem) Then
                        getOperatingSystemCmd &= String.Format(" | Where-Object {{$_.Name -eq ""{0}""}}", EscapePSDoubleQuoted(guestOSProperties.OperatingSystem))
                    End If
                    getPrerequisiteCmds.Add(getOperatingSystemCmd)
                    psParams &= String.Format(" -{0} $operatingSystem", "OperatingSystem")
                End If

                'param ComputerName.
                If guestOSProperties.ComputerNamingMode = ComputerNamingMode.UseSpecifiedComputerName Then
                    If Not String.IsNullOrEmpty(guestOSProperties.ComputerName) Then
                        psParams &= String.Format(" -{0} ""{1}""", "ComputerName", EscapePSDoubleQuoted(guestOSProperties.ComputerName))
                    End If
                ElseIf guestOSProperties.ComputerNamingMode = ComputerNamingMode.UseSpecifiedVirtualMachineName Then
                    If Not String.IsNullOrEmpty(newVirtualMachineName) Then
                        psParams &= String.Format(" -{0} ""{1}""", "ComputerName", EscapePSDoubleQuoted(newVirtualMachineName))
                    End If
                End If

                'param FullName.
                If Not String.IsNullOrEmpty(guestOSProperties.RegisteredOwnerName) Then
                    psParams &= String.Format(" -{0} ""{1}""", "FullName", EscapePSDoubleQuoted(guestOSProperties.RegisteredOwnerName))
                End If

                'param OrganizationName.
                If Not String.IsNullOrEmpty(guestOSProperties.RegisteredOwnerOrganization) Then
                    psParams &= String.Format(" -{0} ""{1}""", "OrganizationName", EscapePSDoubleQuoted(guestOSProperties.RegisteredOwnerOrganization))
                End If

                'param ProductKey.
                If guestOSProperties.UseProductKeySpecifiedInTemplate.HasValue Then
                    ' A product key is sent only when UseProductKeySpecifiedInTemplate is
                    ' explicitly False. Nothing and True both omit ProductKey.
                    If Not guestOSProperties.UseProductKeySpecifiedInTemplate.Value Then
                        If Not String.IsNullOrEmpty(guestOSProperties.ProductKey) Then
                            psParams &= String.Format(" -{0} ""{1}""", "ProductKey", EscapePSDoubleQuoted(guestOSProperties.ProductKey))
                        End If
                    End If
                End If

                'param TimeZone.
                If guestOSProperties.TimeZone IsNot Nothing Then
                    ' The time zone is emitted as its unquoted numeric Index.
                    psParams &= String.Format(" -{0} {1}", "TimeZone", guestOSProperties.TimeZone.Index)
                End If

                'param GuiRunOnceCommands.
                Dim runOnceCommands As String() = guestOSProperties.RunOnceCommands
                If (runOnceCommands IsNot Nothing) AndAlso (runOnceCommands.Length > 0) Then
                    ' The commands form a PowerShell array of quoted strings separated by
                    ' commas, each escaped on its own. For example, {"a", "b"} gives
                    ' -GuiRunOnceCommands "a", "b". A null or empty array omits the parameter.
                    psParams &= String.Format(" -{0} ""{1}""", "GuiRunOnceCommands", EscapePSDoubleQuoted(runOnceCommands(0)))
                    If runOnceCommands.Length > 1 Then
                        For j As Integer = 1 To runOnceCommands.Length - 1
                            psParams &= String.Format(", ""{0}""", EscapePSDoubleQuoted(runOnceCommands(j)))
                        Next
                    End If
                End If

                'param DomainJoinOrganizationalUnit.
                If (mshOsProfile IsNot Nothing) Then
                    ' As with the answer file, the template profile's organizational unit
                    ' takes precedence. guestOSProperties is used only when there is no
                    ' profile.
                    If Not String.IsNullOrEmpty(mshOsProfile.DomainJoinOrganizationalUnit) Then
                        psParams &= String.Format(" -{0} ""{1}""", "DomainJoinOrganizationalUnit", EscapePSDoubleQuoted(mshOsProfile.DomainJoinOrganizationalUnit))
                    End If
                ElseIf Not String.IsNullOrEmpty(guestOSProperties.DomainJoinOrganizationalUnit) Then
                    psParams &= String.Format(" -{0} ""{1}""", "DomainJoinOrganizationalUnit", EscapePSDoubleQuoted(guestOSProperties.DomainJoinOrganizationalUnit))
                End If

            End If
        End If

        Return psParams

    End Function

    ''' <summary>
    ''' Generates the PS params NewSCVMConfiguration (PowerShell New-SCVMConfiguration cmdlet "Creates a new virtual machine (VM) configuration for a given template.").
    ''' </summary>
    ''' <param name="templateName">the name of the vm template to use.</param>
    ''' <param name="templateVariableName">the variable name of the source vm template object.</param>
    ''' <param name="vmName">the name of the vm.</param>
    ''' <param name="vmmServer">the VMM server.</param>
    ''' <param name="getSCVMTemplateCmd">output: a string representing the PowerShell Get-SCVMTemplate cmdlet.</param>
    ''' <returns>a string representing the PowerShell PSParams for calling the original cmdlet.</returns>
    Private Shared Function GeneratePSParams_NewSCVMConfiguration(ByVal templateName As String, ByVal templateVariableName As String, ByVal vmName As String, ByVal vmmServer As String, ByRef getSCVMTemplateCmd As String) As String

        ' An empty template name returns Nothing before getSCVMTemplateCmd is assigned, so
        ' that ByRef output keeps whatever value the caller passed in.
        If String.IsNullOrEmpty(templateName) Then

            Return Nothing

        End If

        Dim psParams As String = String.Empty

        ' templateVariableName serves both as the assignment target and as the VMTemplate
        ' value, so it must be a complete variable reference including the dollar sign, for
        ' example $template. -All lists every template and the pipeline keeps those whose name
        ' matches, so duplicate names leave an array in the variable.
        getSCVMTemplateCmd = String.Format("{0} = Get-SCVMTemplate -All", templateVariableName)
        If Not String.IsNullOrEmpty(vmmServer) Then
            getSCVMTemplateCmd &= String.Format(" -VMMServer ""{0}""", EscapePSDoubleQuoted(vmmServer))
        End If
        getSCVMTemplateCmd &= String.Format(" | Where-Object {{$_.Name -eq ""{0}""}}", EscapePSDoubleQuoted(templateName))

        'mandatory: param VMTemplate.
        psParams &= String.Format(" -{0} {1}", "VMTemplate", templateVariableName)

        'optional: param Name.
        If Not String.IsNullOrEmpty(vmName) Then
            psParams &= String.Format(" -{0} ""{1}""", "Name", EscapePSDoubleQuoted(vmName))
        End If

        Return psParams

    End Function

    ''' <summary>
    ''' Generates the PS params NewSCVirtualMachineFromVmConfiguration (PowerShell New-SCVirtualMachine cmdlet "Creates a new virtual machine (VM) with a given VM configuration.").
    ''' </summary>
    ''' <param name="vmConfigurationVariable">the name of the vm configuration to use.</param>
    ''' <param name="vmName">the name of the vm.</param>
    ''' <param name="vmDescription">the description of the vm.</param>
    ''' <param name="powerOnVM">set to True to power on the new vm upon creation.</param>
    ''' <param name="returnImmediately">set to True to tell the PowerShell function call to not wait for VMM job completion.</param>
    ''' <param name="runAsynchronously">set to True to tell the PowerShell function call to run asynchronously.</param>
    ''' <param name="blockDynamicOptimization">set to True to block dynamic optimization.</param>
    ''' <param name="startAction">the startup action for the new vm.</param>
    ''' <param name="stopAction">the shutdown action for the new vm.</param>
    ''' <param name="delayStartSeconds">Delays start of the virtual machine for the specified number of seconds.</param>
    ''' <param name="jobGroup">the job group.</param>
    ''' <param name="jobVariable">the name of the job variable.</param>
    ''' <returns>a string representing the PowerShell PSParams for calling the original cmdlet.</returns>
    Private Shared Function GeneratePSParams_NewSCVirtualMachineFromVmConfiguration(ByVal vmConfigurationVariable As String, ByVal vmName As String, ByVal vmDescription As String, ByVal powerOnVM As Boolean, ByVal returnImmediately As Boolean?, ByVal runAsynchronously As Boolean?, ByVal blockDynamicOptimization As Boolean?, ByVal startAction As String, ByVal stopAction As String, ByVal delayStartSeconds As Integer?, ByVal jobGroup As String, ByVal jobVariable As String) As String

        ' Both the configuration variable and the name are required. If either is empty the
        ' function returns Nothing and emits no partial parameters.
        If String.IsNullOrEmpty(vmConfigurationVariable) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmName) Then

            Return Nothing

        End If

        Dim psParams As String = String.Empty

        'mandatory.
        If (Not String.IsNullOrEmpty(jobGroup)) Then
            ' As in template creation, jobGroup goes in unquoted and unescaped.
            psParams &= String.Format(" -{0} {1}", "JobGroup", jobGroup)
        End If
        If (Not String.IsNullOrEmpty(jobVariable)) Then
            ' jobVariable is quoted but not escaped, so it must not contain a dollar sign, a
            ' quote or a backtick.
            psParams &= String.Format(" -{0} ""{1}""", "JobVariable", jobVariable)
        End If
        ' vmConfigurationVariable is inserted as is and must be a variable reference, such as
        ' $vmConfig, assigned by an earlier command.
        psParams &= String.Format(" -{0} {1}", "VMConfiguration", vmConfigurationVariable)
        psParams &= String.Format(" -{0} ""{1}""", "Name", EscapePSDoubleQuoted(vmName))

        'optional: param (description).
        If Not String.IsNullOrEmpty(vmDescription) Then
            psParams &= String.Format(" -{0} ""{1}""", "Description", EscapePSDoubleQuoted(vmDescription))
        End If

        'optional: param StartVM.
        If powerOnVM Then
            psParams &= String.Format(" -{0}", "StartVM")
        End If

        'optional: if param ReturnImmediately or param RunAsynchronously.
        If returnImmediately.HasValue AndAlso returnImmediately.Value Then
            psParams &= String.Format(" -{0}", "ReturnImmediately")
        ElseIf runAsynchronously.HasValue AndAlso runAsynchronously.Value Then
            psParams &= String.Format(" -{0}", "RunAsynchronously")
        End If

        'optional: if param BlockDynamicOptimization.
        If blockDynamicOptimization.HasValue Then
            ' Emits $True or $False, so False is still passed explicitly. Only Nothing omits
            ' the parameter.
            psParams &= String.Format(" -{0} ${1}", "BlockDynamicOptimization", blockDynamicOptimization.Value)
        End If

        'optional: if param StartAction.
        If Not String.IsNullOrEmpty(startAction) Then
            psParams &= String.Format(" -{0} ""{1}""", "StartAction", EscapePSDoubleQuoted(startAction))
        End If

        'optional: if param StopAction.
        If Not String.IsNullOrEmpty(stopAction) Then
            psParams &= String.Format(" -{0} ""{1}""", "StopAction", EscapePSDoubleQuoted(stopAction))
        End If

        'optional: param DelayStartSeconds.
        If delayStartSeconds.HasValue Then
            ' Emitted unquoted as an integer.
            psParams &= String.Format(" -{0} {1}", "DelayStartSeconds", delayStartSeconds.Value)
        End If

        Return psParams

    End Function

    ''' <summary>
    ''' Generates the PS params NewSCVirtualMachineFromVm (PowerShell New-SCVirtualMachine cmdlet "Creates a new virtual machine (VM) by cloning an existing VM.").
    ''' </summary>
    ''' <param name="vmVariable">the name of the vm.</param>
    ''' <param name="vmHostVariable">the variable name of the destination vm host.</param>
    ''' <param name="vmPath">the destination path.</param>
    ''' <param name="vmName">the name of the vm.</param>
    ''' <param name="vmDescription">the description of the vm.</param>
    ''' <param name="powerOnVM">set to True to power on the new vm upon creation.</param>
    ''' <param name="returnImmediately">set to True to tell the PowerShell function call to not wait for VMM job completion.</param>
    ''' <param name="runAsynchronously">set to True to tell the PowerShell function call to run asynchronously.</param>
    ''' <param name="startAction">the startup action for the new vm.</param>
    ''' <param name="stopAction">the shutdown action for the new vm.</param>
    ''' <param name="delayStartSeconds">Delays start of the virtual machine for the specified number of seconds.</param>
    ''' <param name="jobGroup">the job group.</param>
    ''' <param name="jobVariable">the name of the job variable.</param>
    ''' <returns>a string representing the PowerShell PSParams for calling the original cmdlet.</returns>
    Private Shared Function GeneratePSParams_NewSCVirtualMachineFromVm(ByVal vmVariable As String, ByVal vmHostVariable As String, ByVal vmPath As String, ByVal vmName As String, ByVal vmDescription As String, ByVal powerOnVM As Boolean, ByVal returnImmediately As Boolean?, ByVal runAsynchronously As Boolean?, ByVal startAction As String, ByVal stopAction As String, ByVal delayStartSeconds As Integer?, ByVal jobGroup As String, ByVal jobVariable As String) As String

        ' The source variable, host variable, path and name are all required. Any empty one
        ' returns Nothing.
        If String.IsNullOrEmpty(vmVariable) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmHostVariable) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmPath) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmName) Then

            Return Nothing

        End If

        Dim psParams As String = String.Empty

        'mandatory.
        If (Not String.IsNullOrEmpty(jobGroup)) Then
            psParams &= String.Format(" -{0} {1}", "JobGroup", jobGroup)
        End If
        If (Not String.IsNullOrEmpty(jobVariable)) Then
            psParams &= String.Format(" -{0} ""{1}""", "JobVariable", jobVariable)
        End If
        ' vmVariable and vmHostVariable are inserted as is and must be variable references the
        ' caller has already assigned.
        psParams &= String.Format(" -{0} {1}", "VM", vmVariable)
        psParams &= String.Format(" -{0} ""{1}""", "Name", EscapePSDoubleQuoted(vmName))
        psParams &= String.Format(" -{0} {1}", "VMHost", vmHostVariable)
        psParams &= String.Format(" -{0} ""{1}""", "Path", EscapePSDoubleQuoted(vmPath))

        'optional: param (description).
        If Not String.IsNullOrEmpty(vmDescription) Then
            psParams &= String.Format(" -{0} ""{1}""", "Description", EscapePSDoubleQuoted(vmDescription))
        End If

        'optional: param StartVM.
        If powerOnVM Then
            psParams &= String.Format(" -{0}", "StartVM")
        End If

        'optional: if param ReturnImmediately or param RunAsynchronously.
        If returnImmediately.HasValue AndAlso returnImmediately.Value Then
            psParams &= String.Format(" -{0}", "ReturnImmediately")
        ElseIf runAsynchronously.HasValue AndAlso runAsynchronously.Value Then
            psParams &= String.Format(" -{0}", "RunAsynchronously")
        End If

        'optional: if param StartAction.
        If Not String.IsNullOrEmpty(startAction) Then
            psParams &= String.Format(" -{0} ""{1}""", "StartAction", EscapePSDoubleQuoted(startAction))
        End If

        'optional: if param StopAction.
        If Not String.IsNullOrEmpty(stopAction) Then
            psParams &= String.Format(" -{0} ""{1}""", "StopAction", EscapePSDoubleQuoted(stopAction))
        End If

        'optional: param DelayStartSeconds.
        If delayStartSeconds.HasValue Then
            psParams &= String.Format(" -{0} {1}", "DelayStartSeconds", delayStartSeconds.Value)
        End If

        Return psParams

    End Function

    ''' <summary>
    ''' Generates the PS params NewSCVirtualMachineFromVmToLibrary (PowerShell New-SCVirtualMachine cmdlet "Creates a new virtual machine (VM) in the VMM library by cloning an existing VM.").
    ''' </summary>
    ''' <param name="vmVariable">the name of the vm.</param>
    ''' <param name="vmLibraryServerVariable">the variable name of the library server.</param>
    ''' <param name="vmSharePath">the share path.</param>
    ''' <param name="vmName">the name of the vm.</param>
    ''' <param name="vmDescription">the description of the vm.</param>
    ''' <param name="returnImmediately">set to True to tell the PowerShell function call to not wait for VMM job completion.</param>
    ''' <param name="runAsynchronously">set to True to tell the PowerShell function call to run asynchronously.</param>
    ''' <param name="startAction">the startup action for the new vm.</param>
    ''' <param name="stopAction">the shutdown action for the new vm.</param>
    ''' <param name="delayStartSeconds">Delays start of the virtual machine for the specified number of seconds.</param>
    ''' <param name="jobGroup">the job group.</param>
    ''' <param name="jobVariable">the name of the job variable.</param>
    ''' <param name="errorAction">Determines how the cmdlet responds to an error. The acceptable values for this parameter are (these values are not case-sensitive): Stop,Continue,SilentlyContinue,Inquire.</param>
    ''' <returns>a string representing the PowerShell PSParams for calling the original cmdlet.</returns>
    Private Shared Function GeneratePSParams_NewSCVirtualMachineFromVmToLibrary(ByVal vmVariable As String, ByVal vmLibraryServerVariable As String, ByVal vmSharePath As String, ByVal vmName As String, ByVal vmDescription As String, ByVal returnImmediately As Boolean?, ByVal runAsynchronously As Boolean?, ByVal startAction As String, ByVal stopAction As String, ByVal delayStartSeconds As Integer?, ByVal jobGroup As String, ByVal jobVariable As String, ByVal errorAction As String) As String

        ' The source variable, library server variable, share path and name are all required.
        ' Any empty one returns Nothing.
        If String.IsNullOrEmpty(vmVariable) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmLibraryServerVariable) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmSharePath) Then

            Return Nothing

        End If

        If String.IsNullOrEmpty(vmName) Then

            Return Nothing

        End If

        ' This variant takes no power-on flag, so StartVM is never emitted.
        Dim psParams As String = String.Empty

        'mandatory.
        If (Not String.IsNullOrEmpty(jobGroup)) Then
            psParams &= String.Format(" -{0} {1}", "JobGroup", jobGroup)
        End If
        If (Not String.IsNullOrEmpty(jobVariable)) Then
            psParams &= String.Format(" -{0} ""{1}""", "JobVariable", jobVariable)
        End If
        If (Not String.IsNullOrEmpty(errorAction)) Then
            ' Passed as a quoted string. PowerShell converts it to one of its action
            ' preference values, so it must be one of the listed names.
            psParams &= String.Format(" -{0} ""{1}""", "ErrorAction", EscapePSDoubleQuoted(errorAction))
        End If
        psParams &= String.Format(" -{0} {1}", "VM", vmVariable)
        psParams &= String.Format(" -{0} ""{1}""", "Name", EscapePSDoubleQuoted(vmName))
        ' vmLibraryServerVariable is inserted as is and must be a variable reference the
        ' caller has already assigned.
        psParams &= String.Format(" -{0} {1}", "LibraryServer", vmLibraryServerVariable)
        psParams &= String.Format(" -{0} ""{1}""", "SharePath", EscapePSDoubleQuoted(vmSharePath))

        'optional: param (description).
        If Not String.IsNullOrEmpty(vmDescription) Then
            psParams &= String.Format(" -{0} ""{1}""", "Description", EscapePSDoubleQuoted(vmDescription))
        End If

        'optional: if param ReturnImmediately or param RunAsynchronously.
        If returnImmediately.HasValue AndAlso returnImmediately.Value Then
            psParams &= String.Format(" -{0}", "ReturnImmediately")
        ElseIf runAsynchronously.HasValue AndAlso runAsynchronously.Value Then
            psParams &= String.Format(" -{0}", "RunAsynchronously")
        End If

        'optional: if param StartAction.
        If Not String.IsNullOrEmpty(startAction) Then
            psParams &= String.Format(" -{0} ""{1}""", "StartAction", EscapePSDoubleQuoted(startAction))
        End If

        'optional: if param StopAction.
        If Not String.IsNullOrEmpty(stopAction) Then
            psParams &= String.Format(" -{0} ""{1}""", "StopAction", EscapePSDoubleQuoted(stopAction))
        End If

        'optional: param DelayStartSeconds.
        If delayStartSeconds.HasValue Then
            psParams &= String.Format(" -{0} {1}", "DelayStartSeconds", delayStartSeconds.Value)
        End If

        Return psParams

    End Function

#End Region

    ''' <summary>
    ''' Escapes a value for use inside a PowerShell double-quoted string.
    ''' </summary>
    ''' <param name="value">the value to escape.</param>
    ''' <returns>the escaped value.</returns>
    Private Shared Function EscapePSDoubleQuoted(ByVal value As String) As String
        ' A null value stays Nothing. String.Format renders Nothing as empty, so a caller
        ' formatting it between quotes gets "" rather than an error.
        If value Is Nothing Then
            Return Nothing
        End If
        ' The initial capacity is only a starting size; the builder grows when escapes are
        ' added.
        Dim sb As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            Select Case c
                ' PowerShell uses the backtick as its escape character and expands "$" inside
                ' double quotes. It also accepts the typographic quotes U+201C, U+201D and
                ' U+201E as double-quote delimiters, just like the ASCII one. Each of these
                ' characters therefore gets a backtick in front, so Price $5 "net" becomes
                ' Price `$5 `"net`". Single quotes need no escaping inside a double-quoted
                ' string.
                Case "`"c, "$"c, """"c, ChrW(&H201C), ChrW(&H201D), ChrW(&H201E)
                    sb.Append("`"c)
            End Select
            sb.Append(c)
        Next
        Return sb.ToString()
    End Function

#End Region

End Class
