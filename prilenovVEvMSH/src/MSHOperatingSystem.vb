''' <summary>
''' Holds the descriptive data of one operating system, from architecture, edition and version
''' strings to flags about customization, application deployment and sysprep requirements. The
''' parameterless constructor delegates to the name/ID one. That constructor sets every other string
''' property to an empty string and every flag to False. As a result, no string property starts as
''' Nothing unless Nothing is passed as the name or ID.
''' </summary>
Public Class MSHOperatingSystem

    Public Property AllowsOrgNameInSysprep As Boolean
    Public Property Architecture As String
    Public Property Description As String
    Public Property Edition As String
    Public Property ID As String
    Public Property IsApplicationDeploymentAllowed As Boolean
    Public Property IsCustomizationAllowed As Boolean
    Public Property IsWindows As Boolean
    Public Property Name As String
    Public Property OSType As String
    Public Property ProductType As String
    Public Property RequiresAdministratorAccountNameInSysprep As Boolean
    Public Property RequiresPIDInSysprep As Boolean
    Public Property RequiresXMLSysprepFormat As Boolean
    Public Property Version As String

    Public Sub New()
        Me.New(String.Empty, String.Empty)
    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As String)

        Me.AllowsOrgNameInSysprep = False
        Me.Architecture = String.Empty
        Me.Description = String.Empty
        Me.Edition = String.Empty
        Me.ID = ID
        Me.IsApplicationDeploymentAllowed = False
        Me.IsCustomizationAllowed = False
        Me.IsWindows = False
        Me.Name = Name
        Me.OSType = String.Empty
        Me.ProductType = String.Empty
        Me.RequiresAdministratorAccountNameInSysprep = False
        Me.RequiresPIDInSysprep = False
        Me.RequiresXMLSysprepFormat = False
        Me.Version = String.Empty

    End Sub
End Class
