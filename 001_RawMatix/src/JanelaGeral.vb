Imports System.Windows

Namespace RawMatix
''' <summary>
''' Creates a window of the given width and height that opens centred on screen and is exposed
''' through win.
''' </summary>
Public Class JanelaGeral
    Public Property win As Windows.Window
    Public Sub New(Comprimento As Double, Altura As Double)
        win = New Windows.Window With {.Width = Comprimento, .Height = Altura,
        .WindowStartupLocation = WindowStartupLocation.CenterScreen}
    End Sub
End Class
End Namespace
