' Stand-in for a vCenter/ESX server: starts VSphereServer on 127.0.0.1 for an inventory file until Enter is pressed.
Module Program
    ''' <summary>VSphereStandIn.exe inventory.json [port]; prints the address to give as the ESX host.</summary>
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: VSphereStandIn.exe inventory.json [port]")
            Return 2
        End If
        Using server As New VSphereServer(args(0), If(args.Length > 1, Integer.Parse(args(1)), 0))
            Console.WriteLine(server.Address)
            Console.ReadLine()
        End Using
        Return 0
    End Function
End Module
