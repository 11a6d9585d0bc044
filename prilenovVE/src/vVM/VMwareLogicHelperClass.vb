Imports System.Windows.Forms
Imports prileno.vVE.vVM.Frontend

Namespace vVM

    Public Enum FunctionResults
        Success
        Failed
    End Enum

    ''' <summary>Outcome of GetConsole: Success with no VMObject means the server has no such machine.</summary>
    Public Class GetConsoleResult
        Public Result As FunctionResults = FunctionResults.Failed
        Public ErrorDescription As String
        Public VMObject As VirtualMachine
    End Class

    Public NotInheritable Class VMwareLogicHelperClass
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Puts the console of a machine into the target control: looks the machine up, gets a
        ''' console address from the server and adds an ESXConsoleControlBase for it. The certificate
        ''' and browser choice belong to the console renderer, which is not part of this build.
        ''' </summary>
        Public Shared Function GetConsole(ByVal environment As ESXEnvironment, ByVal vmIdentifier As String, ByRef target As Control,
                                          ByVal ignoreCertificates As Boolean, ByVal browser As [Enum]) As GetConsoleResult
            Dim result As New GetConsoleResult()
            Try
                Dim machine As VirtualMachine = environment.GetVirtualMachineOrTemplate(vmIdentifier, False)
                If machine Is Nothing Then
                    If String.IsNullOrEmpty(environment.ConnectedAddress) Then
                        result.ErrorDescription = VEConnector.LastErrorDescription
                    Else
                        result.Result = FunctionResults.Success
                    End If
                    Return result
                End If
                Dim console As New ESXConsoleControlBase(machine, environment.AcquireConsoleAddress(vmIdentifier))
                console.Dock = DockStyle.Fill
                target.Controls.Clear()
                target.Controls.Add(console)
                result.VMObject = machine
                result.Result = FunctionResults.Success
            Catch ex As Exception
                result.ErrorDescription = ex.Message
            End Try
            Return result
        End Function
    End Class

End Namespace
