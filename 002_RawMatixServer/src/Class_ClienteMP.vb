''' <summary>
''' Created beside Class_ClienteSP by Servicos; nothing reads it.
''' </summary>
Public Class Class_ClienteMP
End Class
