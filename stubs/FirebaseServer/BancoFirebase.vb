' Stand-in for the Firebase Realtime Database REST server, which can't be reached from here. It
' keeps one JSON tree in memory: GET of /a/b.json returns that node or null, PUT replaces that node
' (making its parents) and echoes it. It stores what it is sent and serves it back, nothing more.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class BancoFirebase

    Private ReadOnly Ouvinte As New HttpListener
    Private Arvore As JToken = JValue.CreateNull()

    ''' <summary>Listens on 127.0.0.1 at the given port once Iniciar is called.</summary>
    Public Sub New(porta As Integer)
        Ouvinte.Prefixes.Add($"http://127.0.0.1:{porta}/")
    End Sub

    Public Sub Iniciar()
        Ouvinte.Start()
        Dim laco As New Thread(AddressOf Escutar) With {.IsBackground = True}
        laco.Start()
    End Sub

    Public Sub Parar()
        Ouvinte.Close()
    End Sub

    Private Sub Escutar()
        While Ouvinte.IsListening
            Dim contexto As HttpListenerContext
            Try
                contexto = Ouvinte.GetContext()
            Catch ex As Exception
                ' Parar closes the listener, which ends the wait with an exception.
                Exit While
            End Try
            Atender(contexto)
        End While
    End Sub

    Private Sub Atender(contexto As HttpListenerContext)
        Dim caminho As String = contexto.Request.Url.AbsolutePath
        Dim resposta As String
        Dim status As Integer = 200

        If Not caminho.EndsWith(".json") Then
            status = 404
            resposta = "{""error"":""path must end with .json""}"
        Else
            ' "/Config/Empresas.json" gives the keys Config and Empresas; "/.json" is the root.
            Dim chaves As String() = caminho.Substring(0, caminho.Length - 5).
                Split({"/"c}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(c) Uri.UnescapeDataString(c)).ToArray()

            SyncLock Ouvinte
                Select Case contexto.Request.HttpMethod
                    Case "GET"
                        Dim no As JToken = Ler(chaves)
                        resposta = If(no Is Nothing, "null", no.ToString(Formatting.None))
                    Case "PUT"
                        Dim valor As JToken
                        Using leitor As New StreamReader(contexto.Request.InputStream, Encoding.UTF8)
                            ' Dates stay the text they were sent as.
                            Dim json As New JsonTextReader(leitor) With {.DateParseHandling = DateParseHandling.None}
                            valor = JToken.ReadFrom(json)
                        End Using
                        Gravar(chaves, valor)
                        resposta = valor.ToString(Formatting.None)
                    Case Else
                        status = 405
                        resposta = "{""error"":""only GET and PUT""}"
                End Select
            End SyncLock
        End If

        Dim bytes As Byte() = Encoding.UTF8.GetBytes(resposta)
        contexto.Response.StatusCode = status
        contexto.Response.ContentType = "application/json; charset=utf-8"
        contexto.Response.ContentLength64 = bytes.Length
        contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
        contexto.Response.Close()
    End Sub

    ''' <summary>The node under the keys, or Nothing where a key is missing.</summary>
    Private Function Ler(chaves As String()) As JToken
        Dim no As JToken = Arvore
        For Each chave As String In chaves
            If no.Type <> JTokenType.Object Then Return Nothing
            no = no(chave)
            If no Is Nothing Then Return Nothing
        Next
        Return no
    End Function

    ''' <summary>Puts valor under the keys, replacing what stood there and making missing parents.</summary>
    Private Sub Gravar(chaves As String(), valor As JToken)
        If chaves.Length = 0 Then
            Arvore = valor
            Return
        End If
        If Arvore.Type <> JTokenType.Object Then Arvore = New JObject()

        Dim pai As JObject = Arvore
        For i As Integer = 0 To chaves.Length - 2
            Dim filho As JObject = TryCast(pai(chaves(i)), JObject)
            If filho Is Nothing Then
                filho = New JObject()
                pai(chaves(i)) = filho
            End If
            pai = filho
        Next
        pai(chaves.Last()) = valor
    End Sub

End Class
