Imports System.Net
Imports System.Net.Sockets
Imports FireSharp
Imports FireSharp.Config
Imports FirebaseServer

' Each case runs alone: the licence library's settings and the add-in's Inventor are shared.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests that reach the licence database: every case gets its own empty database
''' stand-in on a free loopback port, and the licence library is pointed at it.
''' </summary>
Public MustInherit Class BancoTeste
    Implements IDisposable

    Private ReadOnly Banco As BancoFirebase
    ''' <summary>Reads the stored tree directly, beside the library.</summary>
    Protected ReadOnly Cliente As FirebaseClient

    Protected Sub New()
        Dim livre As New TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        Dim porta As Integer = CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()

        Banco = New BancoFirebase(porta)
        Banco.Iniciar()
        Dim endereco As String = $"http://127.0.0.1:{porta}/"
        RawMatix_Server.My.MySettings.Default("FirebaseBasePath") = endereco
        Cliente = New FirebaseClient(New FirebaseConfig With {.BasePath = endereco})
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Banco.Parar()
    End Sub
End Class
