Imports System.Collections.ObjectModel
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports RawMatix

Namespace RawMatix
''' <summary>
''' Editing screen for the stock catalogue. It replaces the content of the window it is given, and
''' the grid is bound to ListaBD.
''' </summary>
Public Class PainelEdit
    Private Win As Window
    Private ListaBD As ObservableCollection(Of ModelMP)

    'Construtor 
    Public Sub New(SourceWindow As Window)

        ' Este chamado é exigido pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        'Configuração da Janela Principal
        Win = SourceWindow
        Win.Content = Me
        Win.Title = $"Edit Database - Version: {VersaoApp()}"

        'SE EXISTIR UMA CONEXÃO COM A INTERNET
        If VerificarConexaoInternet() Then
            ' The list is loaded before the licence checks, so the grid is filled even when the
            ' buttons end up disabled.
            PreencheLista()

            'LICENCIAMENTO
            If VariaveisGeral.ServerLicencas Is Nothing Then
                ' With no licence server the Add, Edit, Delete and Settings buttons stay off.
                ' Import and Export sit outside StackBotoes and are not affected.
                StackBotoes.IsEnabled = False
            Else
                If VariaveisGeral.ServerLicencas.UsuarioAtivo.LicencaAtiva Then
                    StackBotoes.IsEnabled = True
                Else
                    StackBotoes.IsEnabled = False
                End If
            End If

            If Now > VariaveisGeral.ServerLicencas.UsuarioAtivo.DataExpira Then
                MsgBox("License has expired, contact galriVo Tecnologia support", vbCritical, "License Error")
                Win.IsEnabled = False
            Else
                ' WinClosed is hooked only when the expiry date has not passed yet.
                AddHandler Win.Closed, AddressOf WinClosed
            End If
        Else
            MsgBox("No internet connection available. Please check your network settings and try again.", MsgBoxStyle.Critical, "Connection Error")
            Win.IsEnabled = False
        End If

    End Sub 'New

    ''' <summary>
    ''' Runs when the window closes. Any error is swallowed so closing never fails, for example when
    ''' no part is being edited.
    ''' </summary>
    Private Sub WinClosed(sender As Object, e As EventArgs)
        Try
            'TRADUZ VALOR DE ESPESSURAS ALTERADAS
            EditandoValoresPeca(g_inventorApplication.ActiveEditDocument)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnAddItem(sender As Object, e As RoutedEventArgs)

        'cria uma janela
        Dim g As New JanelaGeral(600, 350)

        ' ListaBD is passed in for the duplicate ID check. When it is Nothing, the dialog skips
        ' that check.
        Dim painel As New PainelEditItem(g.win, Nothing, ListaBD)

        g.win.ShowDialog()

        ' EditItem is True only when the dialog was closed through OK. Closing it any other way
        ' adds nothing.
        If painel.EditItem Then
            'grava dados na lista e JSON
            If ListaBD Is Nothing Then ListaBD = New ObservableCollection(Of ModelMP)
            ListaBD.Add(New ModelMP With {
                .Codigo = painel.ItemDB.Codigo,
                .Espessura = painel.ItemDB.Espessura,
                .Material = painel.ItemDB.Material,
                .Descricao = painel.ItemDB.Descricao,
                .Largura = painel.ItemDB.Largura,
                .Comprimento = painel.ItemDB.Comprimento,
                .Unidade = painel.ItemDB.Unidade
            })

            WriteJSON(ListaBD)
        End If

        ' Reassigned because ListaBD may have just been created above.
        dtBanco.ItemsSource = ListaBD


    End Sub

    ''' <summary>
    ''' With no row selected, rm is Nothing and the dialog opens in add mode.
    ''' </summary>
    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs)

        'captura item selecionado
        Dim rm As ModelMP = dtBanco.SelectedItem

        'cria uma janela
        Dim g As New JanelaGeral(600, 350)

        'chama interface
        Dim painel As New PainelEditItem(g.win, rm, ListaBD)

        g.win.ShowDialog()

        If painel.EditItem Then

            ' Finds the selected row by Equals so that the changes land on the instance held in
            ' ListaBD.
            Dim itemAtualizado As ModelMP = ListaBD.FirstOrDefault(Function(i) i.Equals(dtBanco.SelectedItem))

            If itemAtualizado IsNot Nothing Then
                'Atualiza os valores do item
                itemAtualizado.Codigo = painel.txtCodigo.Text
                itemAtualizado.Descricao = painel.txtDescricao.Text
                itemAtualizado.Material = painel.cmbMaterial.Text
                itemAtualizado.Espessura = painel.cmbEspessura.Text
                itemAtualizado.Largura = painel.txtLargura.Text
                itemAtualizado.Comprimento = painel.txtComprimento.Text
                itemAtualizado.Unidade = painel.cmbUnidade.Text
            Else
                ' With no row selected the dialog ran in add mode, so the entered item is added.
                ListaBD.Add(painel.ItemDB)
            End If
            ' Resetting the source forces the grid to rebuild its rows and show the edited fields.
            dtBanco.ItemsSource = Nothing
            dtBanco.ItemsSource = ListaBD

            'grava dados na lista e JSON
            WriteJSON(dtBanco.ItemsSource)
        End If

    End Sub

    ''' <summary>
    ''' Only Yes continues. No returns before anything is removed.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs)
        ' Exibir uma tela de confirmação com opção de "Sim" e "Não"
        Select Case MsgBox("Delete select items?", vbYesNo + vbCritical + vbQuestion, "Edit Database")
            Case MsgBoxResult.Yes
            Case MsgBoxResult.No
                Return 'sair da sub rotina
        End Select

        'Cria copia da lista
        Dim ListaRemover As List(Of ModelMP) = dtBanco.SelectedItems.Cast(Of ModelMP)().ToList()

        'Remove da lista do banco
        For Each itemSelecionado As ModelMP In ListaRemover
            ' The loop runs over a copy because removing from ListaBD changes
            ' dtBanco.SelectedItems while it is being read.
            ListaBD.Remove(itemSelecionado)
        Next

        'grava dados na lista e JSON
        WriteJSON(ListaBD)

    End Sub

    ''' <summary>
    ''' Writes the stored DatabaseChapas text as it is, not the rows in the grid.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As RoutedEventArgs) Handles btnExport.Click
        Dim saveFileDialog As New SaveFileDialog()
        saveFileDialog.Filter = "JSON files (*.json)|*.json"
        saveFileDialog.FilterIndex = 2
        saveFileDialog.RestoreDirectory = True

        If saveFileDialog.ShowDialog() = DialogResult.OK Then
            ' Caminho do arquivo onde você deseja salvar os dados
            Dim caminhoArquivo As String = saveFileDialog.FileName

            Try
                ' Escrever a string JSON no arquivo
                System.IO.File.WriteAllText(caminhoArquivo, My.Settings.DatabaseChapas)
                MsgBox("JSON file exported successfully!", vbInformation, "Export Database")
            Catch ex As Exception
                MsgBox(ex.Message, vbCritical, "Export Database")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Order matters: the stored text is replaced first, the list is rebuilt and rewritten, and
    ''' only then are the settings saved. If any step throws, Save is not reached.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs) Handles btnImport.Click
        Dim openFileDialog As New OpenFileDialog()
        openFileDialog.Filter = "JSON files (*.json)|*.json"
        openFileDialog.FilterIndex = 2
        openFileDialog.RestoreDirectory = True

        If openFileDialog.ShowDialog() = DialogResult.OK Then
            ' Caminho do arquivo
            Dim caminhoArquivo As String = openFileDialog.FileName

            Try
                ' Ler o conteúdo do arquivo como uma string
                My.Settings.DatabaseChapas = System.IO.File.ReadAllText(caminhoArquivo)

                'faz a leitura do objeto e cria a lista
                PreencheLista()

                ' grava a lista na variavel JSON local
                WriteJSON(dtBanco.ItemsSource)

                'Salva configurações no disco
                My.Settings.Save()

            Catch ex As Exception
                MsgBox(ex.Message, vbCritical, "Import Database")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Replaces ListaBD with a new collection and rebinds the grid. Any dialog holding the old
    ''' collection keeps the stale one.
    ''' </summary>
    Private Sub PreencheLista()
        'recupera os valores gravados
        ListaBD = ReadJSON()

        'define fonte de dados
        dtBanco.ItemsSource = ListaBD
    End Sub

    ''' <summary>
    ''' Opens the settings panel as a fixed-size modal window.
    ''' </summary>
    Private Sub btnConfig_Click(sender As Object, e As RoutedEventArgs)

        'cria uma janela
        Dim g As New JanelaGeral(530, 380)
        Dim config As New PainelConfigProp(g.win)

        'Define tamanho da Janela
        g.win.ResizeMode = ResizeMode.NoResize

        g.win.ShowDialog()

    End Sub

End Class
End Namespace
