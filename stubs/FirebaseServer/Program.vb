Imports System.Threading

Module Program
    ''' <summary>Starts the database stand-in on the port given on the command line.</summary>
    Sub Main(args As String())
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: FirebaseServer.exe <port>")
            Environment.Exit(2)
        End If

        Dim banco As New BancoFirebase(Integer.Parse(args(0)))
        banco.Iniciar()
        Console.WriteLine($"Firebase stand-in listening on http://127.0.0.1:{args(0)}/")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
