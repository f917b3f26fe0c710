' Stand-in for the FireSharp client library, which no package registry serves here. It holds only
' the members RawMatix calls and does their real work against a Firebase Realtime Database REST
' endpoint: GET and PUT of {BasePath}{path}.json, the secret as the auth query parameter.
Imports System.Net
Imports System.Text
Imports FireSharp.Config
Imports FireSharp.Interfaces
Imports FireSharp.Response
Imports Newtonsoft.Json

Namespace FireSharp.Config
    Public Class FirebaseConfig
        ''' <summary>Database address ending with a slash, e.g. http://127.0.0.1:9000/.</summary>
        Public Property BasePath As String
        Public Property AuthSecret As String
    End Class
End Namespace

Namespace FireSharp.Response
    Public Class FirebaseResponse
        Public Sub New(body As String)
            Me.Body = body
        End Sub

        ''' <summary>The JSON text the database answered, "null" for a missing node.</summary>
        Public ReadOnly Property Body As String

        ''' <summary>Reads the body as T; a null body gives Nothing.</summary>
        Public Function ResultAs(Of T)() As T
            Return JsonConvert.DeserializeObject(Of T)(Body)
        End Function
    End Class
End Namespace

Namespace FireSharp.Interfaces
    Public Interface IFirebaseClient
        Function [Get](path As String) As FirebaseResponse
        Function [Set](Of T)(path As String, data As T) As FirebaseResponse
    End Interface
End Namespace

Namespace FireSharp
    Public Class FirebaseClient
        Implements IFirebaseClient

        Private ReadOnly Config As FirebaseConfig

        Public Sub New(config As FirebaseConfig)
            Me.Config = config
        End Sub

        ''' <summary>Reads the node at path.</summary>
        Public Function [Get](path As String) As FirebaseResponse Implements IFirebaseClient.Get
            Return Enviar("GET", path, Nothing)
        End Function

        ''' <summary>Replaces the node at path with data; the database echoes what it stored.</summary>
        Public Function [Set](Of T)(path As String, data As T) As FirebaseResponse Implements IFirebaseClient.Set
            Return Enviar("PUT", path, JsonConvert.SerializeObject(data))
        End Function

        ''' <summary>A failed request throws a WebException.</summary>
        Private Function Enviar(metodo As String, path As String, corpo As String) As FirebaseResponse
            Dim url As String = $"{Config.BasePath}{path}.json"
            If Not String.IsNullOrEmpty(Config.AuthSecret) Then url &= "?auth=" & Uri.EscapeDataString(Config.AuthSecret)

            Using web As New WebClient With {.Encoding = Encoding.UTF8}
                If corpo Is Nothing Then Return New FirebaseResponse(web.DownloadString(url))
                web.Headers(HttpRequestHeader.ContentType) = "application/json"
                Return New FirebaseResponse(web.UploadString(url, metodo, corpo))
            End Using
        End Function
    End Class
End Namespace
