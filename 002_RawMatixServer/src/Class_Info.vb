''' <summary>
''' Release info kept under Config/Versao: Versao is the newest released version of the add-in.
''' </summary>
Public Class Class_Info
    Property Versao As String
End Class
