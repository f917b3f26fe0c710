Namespace RawMatix
Public Class ModelConfigProps
    ''' <summary>
    ''' Starts as an empty list, so callers can add entries without creating it first.
    ''' </summary>
    Property ListProp As New List(Of Prop)

    Public Class Prop
        Property PropSet As String
        Property StringValue As String
    End Class
End Class
End Namespace
