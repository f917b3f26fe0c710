Imports FireSharp
Imports FireSharp.Config
Imports FireSharp.Interfaces

''' <summary>
''' Client of the licence database, built from this library's settings.
''' </summary>
Public Class Class_ClienteSP
    Public Property Cliente As IFirebaseClient = New FirebaseClient(New FirebaseConfig With {
        .BasePath = My.Settings.FirebaseBasePath,
        .AuthSecret = My.Settings.FirebaseAuthSecret
    })
End Class
