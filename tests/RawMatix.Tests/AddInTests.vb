Imports System.Collections.ObjectModel
Imports Inventor
Imports Newtonsoft.Json
Imports RawMatix_Server

''' <summary>
''' The add-in's jobs in the stand-in Inventor, through StandardAddInServer as Activate joins it.
''' </summary>
Public Class AddInTests
    Inherits InventorTeste

    ''' <summary>
    ''' In the Part ribbon, tab idTab_Part_r-CAD must hold panel SheetMetal with exactly these three
    ''' controls in this order. The stub's native Setup panel starts with SheetMetalStylesCmd, so
    ''' Assert.Single proves the native control was removed and not merely joined.
    ''' </summary>
    Private Sub AssertFitaMontada()
        Dim part As Ribbon = App.UserInterfaceManager.Ribbons.Item("Part")
        Dim painel = part.RibbonTabs.Item("idTab_Part_r-CAD").RibbonPanels.Item("SheetMetal")
        Assert.Equal({"RawMatix_EditDatabase", "RawMatix_Info", "RawMatix_Register"},
                     painel.CommandControls.Select(Function(c) c.InternalName))

        Dim setup = part.RibbonTabs.Item("id_TabSheetMetal").RibbonPanels.Item("id_PanelP_SheetMetalSetup")
        Dim substituto = Assert.Single(setup.CommandControls)
        Assert.Equal("RawMatix_SheetMetalDefaults", substituto.InternalName)
        Assert.Equal("Sheet Metal Defaults", substituto.ControlDefinition.DisplayName)
    End Sub

    <Fact>
    Public Sub AtivarMontaPainelComTresBotoesESubstituiBotaoNativo()
        Ativar()

        AssertFitaMontada()
    End Sub

    <Fact>
    Public Sub ResetDaFitaMontaTudoDeNovo()
        Ativar()

        ' The stub rebuilds its native ribbons as new objects and then raises
        ' OnResetRibbonInterface. The same assertions can pass only if the add-in builds its tab
        ' and swaps the native button again on that event.
        App.UserInterfaceManager.ResetRibbonInterface()

        AssertFitaMontada()
    End Sub

    <Fact>
    Public Sub AtivarDocumentoHabilitaEditDatabaseSoParaChapa()
        Ativar()

        ' Bloco's subtype is not sheet metal, so EditDatabase must turn off for it and back on
        ' once the sheet-metal Chapa is active.
        App.ActivateDocument(Bloco)
        Assert.False(Botao("RawMatix_EditDatabase").Enabled)
        App.ActivateDocument(Chapa)
        Assert.True(Botao("RawMatix_EditDatabase").Enabled)
    End Sub

    Private Shared Sub GravarCatalogoEModelos()
        ModuloFuncoes.WriteJSON(New ObservableCollection(Of ModelMP) From {
            New ModelMP With {.Codigo = "CH-2", .Material = "Steel", .Espessura = "Steel 2mm",
                              .Descricao = "Plate", .Comprimento = 3000, .Largura = 1500, .Unidade = "mm"}})
        Dim modelos As New ModelConfigProps
        modelos.ListProp.Add(New ModelConfigProps.Prop With {
            .PropSet = "Descricao",
            .StringValue = "<ID> <Width>x<Height> <Material> <Description> <Sheet Rule> <Units>"})
        Global.My.Settings.ModelConfigProps = JsonConvert.SerializeObject(modelos)
    End Sub

    ''' <summary>With codigo Nothing the part is like a new one, with no "RawMatix" attribute set.</summary>
    Private Shared Sub MarcarPeca(peca As PartDocument, codigo As String)
        If codigo IsNot Nothing Then peca.AttributeSets.Add("RawMatix").Add("ID", ValueTypeEnum.kStringType, codigo)
        ' The marker "antes" lets a test tell whether saving rewrote the iProperty.
        peca.PropertySets.Item(4).Item("Descricao").Value = "antes"
    End Sub

    <Fact>
    Public Sub SalvarEscreveIPropertiesDosModelos()
        GravarCatalogoEModelos()
        MarcarPeca(Chapa, "CH-2")
        Ativar()

        App.SaveDocument(Chapa)

        ' Traced through the template: <ID> is CH-2, and <Width>x<Height> is 1200x300 from the 120
        ' by 30 flat pattern, not the catalogue's 3000 by 1500. Then come Material Steel,
        ' Description Plate, Sheet Rule Steel 2mm and Units mm.
        Assert.Equal("CH-2 1200x300 Steel Plate Steel 2mm mm", Chapa.PropertySets.Item(4).Item("Descricao").Value)
    End Sub

    <Theory>
    <InlineData("esboco ativo")>
    <InlineData("codigo fora do catalogo")>
    <InlineData("outro subtipo")>
    <InlineData("peca nova")>
    Public Sub SalvarDeixaPecaComoEstava(caso As String)
        GravarCatalogoEModelos()
        ' Each case breaks one condition of the save that writes: an active sketch, a code absent
        ' from the catalogue, the non-sheet-metal Bloco, or no RawMatix attribute.
        Dim peca As PartDocument = If(caso = "outro subtipo", Bloco, Chapa)
        peca.SketchActive = (caso = "esboco ativo")
        MarcarPeca(peca, If(caso = "peca nova", Nothing, If(caso = "codigo fora do catalogo", "XX-9", "CH-2")))
        Ativar()

        App.SaveDocument(peca)

        Assert.Equal("antes", peca.PropertySets.Item(4).Item("Descricao").Value)
    End Sub

    <Fact>
    Public Sub TimerDeLicencaDesabilitaRegisterParaLicencaFull()
        ' The stored record is a Full, active licence for this machine's MAC. Register starts
        ' enabled and must turn off only after the timer's licence read. EsperarAte stops after 20
        ' seconds without failing, so the next assert reports the timeout.
        Cliente.Set($"Usuarios/{Funcoes.getMacAddress()}", New Class_LicencaSP With {
            .ID = "id", .TipoLicenca = TipoLicencaEnum.Full, .LicencaAtiva = True, .DataExpira = Now.AddYears(1)})
        Ativar()
        Assert.True(Botao("RawMatix_Register").Enabled)

        EsperarAte(Function() Not Botao("RawMatix_Register").Enabled)

        Assert.False(Botao("RawMatix_Register").Enabled)
        ' Ativar cleared ServerLicencas, so a Full type here shows the timer filled it from this
        ' database.
        Assert.Equal(TipoLicencaEnum.Full, VariaveisGeral.ServerLicencas.UsuarioAtivo.TipoLicenca)
    End Sub
End Class
