' Hosts a WPF window over the sheet-metal part being edited in Inventor. It shows the flat
' pattern's length and width, fills a grid with raw-material rows and gates the OK button on
' license state. When a row is confirmed, it applies that row's material and sheet-metal style
' inside one Inventor transaction, then closes. Peca and SheetCompDef are captured once from the
' active edit document and shared by every method. LinhaSelecionada is set by the grid's selection
' handler and read later by ConfirmaSelecao.
Imports System.Windows
Imports System.Windows.Controls
Imports Inventor
Imports System.Collections.Generic
Imports RawMatix_Server

Namespace RawMatix
Partial Public Class RawMatix

    Private LinhaSelecionada As ModelMP
    Private Win As Window
    ''' <summary>
    ''' Field initializers run before the constructor body, so this is whatever document is active
    ''' when the window is built; the next line requires it to have a sheet-metal component
    ''' definition.
    ''' </summary>
    Private Peca As PartDocument = g_inventorApplication.ActiveEditDocument
    Private SheetCompDef As SheetMetalComponentDefinition = Peca.ComponentDefinition

    Private Lado_A As Double
    Private Lado_B As Double

    'Inicializar Janelas
    Public Sub New(Janela As Window)
        InitializeComponent()

        Win = Janela
        Win.Content = Me
        Win.Title = String.Format("Editing File: {0}", Peca.DisplayName)

        If VerificarConexaoInternet() Then
            Dim Versao = VariaveisGeral.ServerLicencas.Info.Versao
            ' The number is built by concatenating the first two dot-separated parts with
            ' DecimalBuild of the third, then converting with CDbl. For example, "1.2.5" becomes
            ' "12" followed by DecimalBuild("5").
            Dim VersaoInventor = CDbl($"{Versao.Split(".")(0)}{Versao.Split(".")(1)}{DecimalBuild(Versao.Split(".")(2))}")

            Dim TemAtualizacao = HasUpdate(VersaoInventor)
            If TemAtualizacao Then
                StakAlertaLicenca.Visibility = Visibility.Visible
                Dim PainelLicenca As PainelLicenca = StakAlertaLicenca.Children.Item(0)
                PainelLicenca.mensagem = "A new version of the application is available for download! Click here!"
            End If

            ' Without a flat pattern, txtComp and txtLarg keep their default text, which
            ' dtItens_SelectionChanged still parses.
            If SheetCompDef.HasFlatPattern Then
                StackMedidas.Visibility = Visibility.Visible
                Dim MedidasChapa = MedidaChapa(Peca)
                txtComp.Text = MedidasChapa(0)
                txtLarg.Text = MedidasChapa(1)
            Else
                StackAlerta.Visibility = Visibility.Visible
            End If

            Dim LinhasGrid = ReadJSON()
            If LinhasGrid IsNot Nothing Then
                Dim RawMatix_ID = ReadIproperties("Inventor User Defined Properties", "RawMatix-ID")
                'Preenche DataGrid
                dtItens.ItemsSource = LinhasGrid
                ' This preselects the row whose Codigo matches the stored RawMatix-ID property. If
                ' the selection handler fires here it enables btnOk, but the license checks below
                ' run afterwards and can disable it again.
                Dim item = LinhasGrid.FirstOrDefault(Function(x) x.Codigo.Equals(RawMatix_ID))
                If item IsNot Nothing Then dtItens.SelectedItem = item
            End If

            If VariaveisGeral.ServerLicencas Is Nothing Then
                btnOk.IsEnabled = False
            Else

                If Now > VariaveisGeral.ServerLicencas.UsuarioAtivo.DataExpira Then
                    txtAlerta.Text = "License has expired, contact galriVo Tecnologia support"
                    BordaInternet.Visibility = Visibility.Visible
                    btnOk.IsEnabled = False
                Else
                    'Verificar se o computador está na lista de Usuários
                    Dim Funcoes As New Class_Funcoes
                    Dim NumeroMAC As String = Funcoes.NumeroMAC

                    ' The MAC check applies only to users tied to an Empresa. Both failure paths
                    ' leave the constructor early with btnOk disabled and skip the expiry warning.
                    If VariaveisGeral.ServerLicencas.UsuarioAtivo.Empresa IsNot Nothing Then
                        If VariaveisGeral.ServerLicencas.UsuarioAtivo.ListaUsuariosFull Is Nothing Then
                            txtAlerta.Text = "List of subscriptions not found, contact galriVo Tecnologia support"
                            BordaInternet.Visibility = Visibility.Visible
                            btnOk.IsEnabled = False
                            Exit Sub
                        End If
                        If Not VariaveisGeral.ServerLicencas.UsuarioAtivo.ListaUsuariosFull.Contains(NumeroMAC) Then
                            txtAlerta.Text = "License not compatible with subscription records, contact galriVo Tecnologia support"
                            BordaInternet.Visibility = Visibility.Visible
                            btnOk.IsEnabled = False
                            Exit Sub
                        End If
                    End If

                    Dim tDelta As Integer
                    If VariaveisGeral.ServerLicencas.UsuarioAtivo.LicencaAtiva = True Then
                        ' A result of -1 is treated as no usable difference. Otherwise a warning
                        ' appears when 7 or fewer days remain; for example, a result of 3 shows
                        ' "Your license will expire in 3 days."
                        tDelta = CalcularDiferencaDias(Now, VariaveisGeral.ServerLicencas.UsuarioAtivo.DataExpira)
                        If tDelta <> -1 Then
                            If tDelta <= 7 Then
                                txtAlerta.Text = $"Your license will expire in {tDelta} days."
                                BordaInternet.Visibility = Visibility.Visible
                            End If
                        End If
                        btnOk.IsEnabled = True
                    Else
                        txtAlerta.Text = "License deactivated, contact galriVo Tecnologia support"
                        BordaInternet.Visibility = Visibility.Visible
                        btnOk.IsEnabled = False
                    End If
                End If
            End If
        Else
            txtAlerta.Text = "No internet connection available. Please check your network settings and try again"
            BordaInternet.Visibility = Visibility.Visible
            btnOk.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Any selection enables OK, then marks a flat-pattern dimension in the error style when it
    ''' exceeds the chosen sheet's matching dimension. An equal size keeps the normal style.
    ''' </summary>
    Private Sub dtItens_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        btnOk.IsEnabled = True
        LinhaSelecionada = dtItens.SelectedItem

        'Alterar cor caso o item esteja maior que as dimensões do Flat Pattern
        Dim Unid = Peca.InventorDocument.UnitsOfMeasure.GetTypeFromString(LinhaSelecionada.Unidade)
        ' The row's sizes are parsed in the row's own Unidade, and the flat-pattern text in the
        ' document's length units. GetValueFromExpression returns both in database units, so the
        ' comparisons below are consistent.
        Dim VllCompChapa = Peca.InventorDocument.UnitsOfMeasure.GetValueFromExpression(LinhaSelecionada.Comprimento, Unid)
        Dim VllLargChapa = Peca.InventorDocument.UnitsOfMeasure.GetValueFromExpression(LinhaSelecionada.Largura, Unid)
        Dim TypeMeasure = Peca.InventorDocument.UnitsOfMeasure.LengthUnits
        ' Only the first space-separated token is parsed, so text such as "1200 mm" is read as
        ' "1200".
        Dim CompFlatPattern = Peca.InventorDocument.UnitsOfMeasure.GetValueFromExpression(txtComp.Text.Split(" ").First, TypeMeasure)
        Dim LargFlatPattern = Peca.InventorDocument.UnitsOfMeasure.GetValueFromExpression(txtLarg.Text.Split(" ").First, TypeMeasure)

        If CompFlatPattern > VllCompChapa Then
            bordaComp.Style = Resources("BordaErro")
            txtComp.Style = Resources("TextoErro")
            txtHeaderComp.Style = Resources("TextoErro")
        Else
            bordaComp.Style = Resources("BordaNormal")
            txtComp.Style = Resources("TextoNormal")
            txtHeaderComp.Style = Resources("TextoNormal")
        End If

        If LargFlatPattern > VllLargChapa Then
            bordaLarg.Style = Resources("BordaErro")
            txtLarg.Style = Resources("TextoErro")
            txtHeaderLarg.Style = Resources("TextoErro")
        Else
            bordaLarg.Style = Resources("BordaNormal")
            txtLarg.Style = Resources("TextoNormal")
            txtHeaderLarg.Style = Resources("TextoNormal")
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs)
        ConfirmaSelecao()
    End Sub

    Private Sub dtItens_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ConfirmaSelecao()
    End Sub

    ''' <summary>
    ''' Material, style, attribute and part edits share one transaction. Any exception aborts all of
    ''' them, shows the message and leaves the window open for another choice.
    ''' </summary>
    Private Sub ConfirmaSelecao()
        Dim myTransManager As TransactionManager = g_inventorApplication.TransactionManager
        Dim myTrans As Transaction = myTransManager.StartTransaction(Peca, "galriVo Editando Item")

        Try
            'Adiciona material no componente
            SheetCompDef.Material = Peca.Materials.Item(LinhaSelecionada.Material)

            'Verificar se a regra está disponível
            Dim EncontrouRegra As Boolean = False
            ' The style name is checked before calling Item, so a missing rule produces the
            ' specific "Sheet rule not found!" message.
            For Each Regra As SheetMetalStyle In SheetCompDef.SheetMetalStyles
                If Regra.Name.Equals(LinhaSelecionada.Espessura) Then
                    EncontrouRegra = True
                End If
            Next

            If EncontrouRegra Then
                'Ativar estilo de Regra da Chapa
                Dim SheetStyle As SheetMetalStyle = SheetCompDef.SheetMetalStyles.Item(LinhaSelecionada.Espessura)
                SheetStyle.Activate()

                'Cadastrar atributos no documento
                Dim IsUsed As Boolean = Peca.AttributeSets.NameIsUsed("RawMatix")
                ' The attribute set is created on the first confirmation only; later confirmations
                ' overwrite its ID value with the new row's Codigo.
                If Not IsUsed Then
                    Peca.AttributeSets.Add("RawMatix", False).Add("ID", ValueTypeEnum.kStringType, LinhaSelecionada.Codigo)
                Else
                    Peca.AttributeSets.Item("RawMatix").Item("ID").Value = LinhaSelecionada.Codigo
                End If
                EditandoValoresPeca(Peca)
                myTrans.End()

                ' The window closes only after the transaction has ended successfully.
                Win.Close()
            Else
                Throw New Exception("Sheet rule not found!")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "Error on select sheet rule")
            myTrans.Abort()
            Exit Sub
        End Try
    End Sub
End Class
End Namespace
