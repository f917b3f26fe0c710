Namespace RawMatix
Public Class ModelMP

    Property Codigo As String
    Property Descricao As String
    ''' <summary>
    ''' Thickness is held as text, while width and length are numeric Doubles.
    ''' </summary>
    Property Espessura As String
    Property Material As String
    Property Largura As Double
    Property Comprimento As Double
    Property Unidade As String


End Class
End Namespace
