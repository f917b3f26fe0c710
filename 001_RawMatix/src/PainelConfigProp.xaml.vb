Imports System.Windows
Imports System.Windows.Controls
Imports Newtonsoft.Json

Namespace RawMatix
''' <summary>
''' Settings screen for the iProperty templates. Each row names an iProperty of the part and the
''' text written into it when the part is saved, with the tags replaced by the sheet's values.
''' Rows are added in the grid's last line and removed with the Delete key.
''' </summary>
Public Class PainelConfigProp
    Private Win As Window
    Private Config As ModelConfigProps

    Public Sub New(SourceWindow As Window)

        ' Este chamado é exigido pelo designer.
        InitializeComponent()

        Win = SourceWindow
        Win.Content = Me
        Win.Title = $"Settings - Version: {VersaoApp()}"

        ' An empty setting reads as Nothing, so the list starts empty.
        Config = If(LoadModelConfigProps(), New ModelConfigProps)
        dtProps.ItemsSource = Config.ListProp
    End Sub

    ''' <summary>
    ''' Writes the rows to ModelConfigProps, where LoadModelConfigProps reads them, and closes.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs)
        dtProps.CommitEdit(DataGridEditingUnit.Row, True)

        ' Rows without a name are dropped; an empty template writes an empty value.
        Config.ListProp.RemoveAll(Function(p) String.IsNullOrEmpty(p.PropSet))
        Config.ListProp.ForEach(Sub(p) p.StringValue = If(p.StringValue, ""))

        My.Settings.ModelConfigProps = JsonConvert.SerializeObject(Config)
        My.Settings.Save()
        Win.Close()
    End Sub
End Class
End Namespace
