Imports System.Collections.ObjectModel
Imports System.Windows
Imports Inventor

Namespace RawMatix
''' <summary>
''' Dialog for one catalogue item. When itemSelecionado is Nothing it works as an add form,
''' otherwise as an edit form.
''' </summary>
Public Class PainelEditItem

    Private ListaMP As List(Of String)
    Private ListaEsp As List(Of String)

    Private Win As Window
    Private item As ModelMP
    Private ListaBancoDados As ObservableCollection(Of ModelMP)
    ''' <summary>
    ''' Set to True only in btnOk after the duplicate check passes. Callers read it after ShowDialog
    ''' returns.
    ''' </summary>
    Public Property EditItem As Boolean 'recupera o estado do programa

    Public Property ItemDB As ModelMP 'recupera o item editado

    'Construtor 
    Public Sub New(SourceWindow As Window, itemSelecionado As ModelMP, ListaBanco As ObservableCollection(Of ModelMP))

        ' Este chamado é exigido pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        ListaBancoDados = ListaBanco
        'Configuração da Janela Principal
        Win = SourceWindow
        Win.Content = Me
        Win.WindowStyle = WindowStyle.ToolWindow
        Win.ResizeMode = ResizeMode.NoResize

        item = itemSelecionado

        'Ambiente e Documentos
        Dim Doc As PartDocument = g_inventorApplication.ActiveEditDocument
        ' preenche lista de materiais
        ListaMP = New List(Of String)()
        ' Inventor collections are 1-based, hence 1 To Count.
        For i As Integer = 1 To Doc.Materials.Count
            ListaMP.Add(Doc.Materials.Item(i).Name)
        Next
        cmbMaterial.ItemsSource = ListaMP
        ' preenche lista de Espessuras
        ListaEsp = New List(Of String)()
        ' Requires the document being edited to be a sheet-metal part. Otherwise the assignment to
        ' PartDocument or this cast throws.
        Dim cDef As SheetMetalComponentDefinition = Doc.ComponentDefinition
        For i As Integer = 1 To cDef.SheetMetalStyles.Count
            ListaEsp.Add(cDef.SheetMetalStyles.Item(i).Name)
        Next
        cmbEspessura.ItemsSource = ListaEsp

        'preenche lista de unidades
        'Captura unidades do documento
        Dim unidades As UnitsOfMeasure = Doc.UnitsOfMeasure
        'Array com as unidades
        Dim arrayUnidades As UnitsTypeEnum() = {UnitsTypeEnum.kMillimeterLengthUnits,
                                            UnitsTypeEnum.kCentimeterLengthUnits,
                                            UnitsTypeEnum.kMeterLengthUnits,
                                            UnitsTypeEnum.kMicronLengthUnits,
                                            UnitsTypeEnum.kInchLengthUnits,
                                            UnitsTypeEnum.kFootLengthUnits,
                                            UnitsTypeEnum.kYardLengthUnits}

        ' Adicionando as unidades ao ComboBox
        For Each unidade As UnitsTypeEnum In arrayUnidades
            ' Unit names come from the document's own UnitsOfMeasure strings, so the stored
            ' Unidade matches what this list shows.
            Dim unidadeString As String = unidades.GetStringFromType(unidade)
            cmbUnidade.Items.Add(unidadeString)
        Next

        'CRIAR ITEM NOVO OU ABRIR PARA EDIÇÃO
        If item IsNot Nothing Then
            '---CASO SEJA EDIÇÃO
            ' Preencher os campos da interface com os dados do item
            txtCodigo.Text = item.Codigo
            cmbEspessura.Text = item.Espessura
            cmbMaterial.Text = item.Material
            txtDescricao.Text = item.Descricao
            txtLargura.Text = item.Largura
            txtComprimento.Text = item.Comprimento
            cmbUnidade.Text = item.Unidade
            txtSubtitulo.Text = "Edit Item"
        Else
            '--- CASO SEJA FORMULARIO NOVO
            txtCodigo.Text = "XXX.XXX"
            cmbEspessura.SelectedIndex = 0
            cmbMaterial.SelectedIndex = 0
            txtDescricao.Text = "Item Description"
            ' The number is converted to the text "0".
            txtLargura.Text = 0
            txtComprimento.Text = 0
            cmbUnidade.SelectedIndex = 0
            txtSubtitulo.Text = "Add Item"
        End If

    End Sub 'New

    Private Sub btnOk(sender As Object, e As RoutedEventArgs)

        ' Without a list there is nothing to compare, so any ID is accepted.
        If ListaBancoDados IsNot Nothing Then
            Dim lista As New ObservableCollection(Of ModelMP)(ListaBancoDados)
            ' Match is exact and case-sensitive, for example "ab.01" and "AB.01" count as
            ' different IDs.
            Dim resultadoValidaId = lista.Where(Function(i) i.Codigo.Equals(txtCodigo.Text))

            For Each itm As ModelMP In resultadoValidaId
                ' While editing, the item matches its own ID and is skipped. When adding, item is
                ' Nothing, so any match counts as a duplicate.
                If Not itm.Equals(item) Then
                    MsgBox("Duplicate Item, try another ID", vbExclamation, "Duplicate Item")
                    Return
                End If
            Next
        End If

        'Criar variavel item
        ItemDB = New ModelMP With {
            .Codigo = txtCodigo.Text,
            .Espessura = cmbEspessura.Text,
            .Material = cmbMaterial.Text,
            .Descricao = txtDescricao.Text,
            .Largura = txtLargura.Text,
            .Comprimento = txtComprimento.Text,
            .Unidade = cmbUnidade.Text
        }
        ' Only reached when no other item uses the ID.
        EditItem = True
        'Fechando a janela
        Win.Close()

    End Sub

End Class
End Namespace
