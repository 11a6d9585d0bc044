Imports System.Drawing
Imports System.Windows.Forms

Namespace vVM.Frontend

    ''' <summary>
    ''' The console of a machine, bound to the console address the server issued. The console
    ''' renderer (WebMKS/VMRC) is not part of this build: the control shows the machine and its
    ''' console address, and keys sent to the guest go nowhere.
    ''' </summary>
    Public Class ESXConsoleControlBase
        Inherits UserControl

        Private ReadOnly m_Label As New Label()

        Public Sub New(ByVal machine As VirtualMachine, ByVal consoleAddress As String)
            Me.VirtualMachine = machine
            Me.ConsoleAddress = consoleAddress
            m_Label.Dock = DockStyle.Fill
            m_Label.TextAlign = ContentAlignment.MiddleCenter
            m_Label.Text = machine.Name & Environment.NewLine & consoleAddress
            Controls.Add(m_Label)
        End Sub

        Public ReadOnly Property VirtualMachine As VirtualMachine
        ''' <summary>Address of the open console; Nothing after Disconnect.</summary>
        Public Property ConsoleAddress As String

        ''' <summary>Ctrl+Alt+Del goes to the guest through the renderer.</summary>
        Public Sub SendControlAltDelete()
        End Sub

        Public Sub Disconnect()
            ConsoleAddress = Nothing
            m_Label.Text = VirtualMachine.Name
        End Sub
    End Class

End Namespace
