Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace RawMatix
Class PainelInfo
    Dim Win As Window
    ''' <summary>
    ''' Makes this panel the content of the given window, titles it with the version, then fills the
    ''' version and licence date boxes from the licence record.
    ''' </summary>
    Public Sub New(SourceWindow As Window, InfoUser As RawMatix_Server.Class_LicencaSP)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Win = SourceWindow
        Win.Content = Me
        Win.Title = $"Info User - Version: {VersaoApp()}"
        Try
            txt_ValorVersao.Text = VersaoApp()
            ' The "d" format gives the current culture's short date pattern, so the layout follows
            ' the machine's regional settings.
            txt_DataInstalacao.Text = InfoUser.DataInstalacao.ToString("d", Globalization.CultureInfo.CurrentCulture)
            txt_DataExpira.Text = InfoUser.DataExpira.ToString("d", Globalization.CultureInfo.CurrentCulture)
            ' Set last, so markup bindings can read the remaining licence fields; an exception
            ' above skips it and only shows the message.
            DataContext = InfoUser
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "Error")
        End Try
    End Sub

    Private Sub ImgCopyUser_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgCopyUser.MouseDown
        ' Copies whatever the user box currently shows.
        My.Computer.Clipboard.SetText(txt_Usuario.Text)
    End Sub

    Private Sub ImgGALRIVO_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Process.Start("http://www.vendor-site.example/home")
    End Sub

End Class
End Namespace
