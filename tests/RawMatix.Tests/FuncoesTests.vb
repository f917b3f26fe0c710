Imports System.Collections.ObjectModel
Imports Inventor
Imports Newtonsoft.Json

''' <summary>
''' The logic beneath the add-in's windows, in ModuloFuncoes.
''' </summary>
Public Class FuncoesTests

    <Fact>
    Public Sub MedidaChapaPoeLadoMaiorPrimeiro()
        Dim peca As New PartDocument("Bracket.ipt", PartDocument.SheetMetalSubType)

        peca.ComponentDefinition.FlatPattern = New FlatPattern With {.Width = 30, .Length = 120}
        ' Either order of the 30 by 120 flat pattern gives the larger side first. Each size is
        ' multiplied by ten, as from centimetres to millimetres: 120 gives "1200 mm".
        Assert.Equal({"1200 mm", "300 mm"}, ModuloFuncoes.MedidaChapa(peca))
        peca.ComponentDefinition.FlatPattern = New FlatPattern With {.Width = 120, .Length = 30}
        Assert.Equal({"1200 mm", "300 mm"}, ModuloFuncoes.MedidaChapa(peca))
    End Sub

    <Fact>
    Public Sub HasUpdateComparaVersaoPublicadaComAInstalada()
        ' The add-in is 1.0.0, read as 100; a published 1.0.1 reads as 10 and DecimalBuild("1").
        Assert.Equal(0.1, ModuloFuncoes.DecimalBuild("1"))
        ' The interpolation joins "10" with DecimalBuild's text, so "1" gives 100.1, which must
        ' count as newer than the installed 100.
        Assert.True(ModuloFuncoes.HasUpdate(CDbl($"10{ModuloFuncoes.DecimalBuild("1")}")))
        Assert.False(ModuloFuncoes.HasUpdate(CDbl($"10{ModuloFuncoes.DecimalBuild("0")}")))
    End Sub

    <Fact>
    Public Sub CalcularDiferencaDiasDaMenosUmParaDataIlegivel()
        Assert.Equal(5, ModuloFuncoes.CalcularDiferencaDias(Now.AddDays(5), Now))
        ' Unreadable date text gives -1 instead of throwing.
        Assert.Equal(-1, ModuloFuncoes.CalcularDiferencaDias("no date", Now))
    End Sub

    <Fact>
    Public Sub ReadJSONDevolveOCatalogoGravadoPorWriteJSON()
        Dim catalogo As New ObservableCollection(Of ModelMP) From {
            New ModelMP With {.Codigo = "AL-3", .Material = "Aluminum 6061", .Espessura = "Aluminum 3mm",
                              .Descricao = "Sheet", .Comprimento = 2500, .Largura = 1250, .Unidade = "mm"}}

        ModuloFuncoes.WriteJSON(catalogo)
        ' Reload discards unsaved changes, so the read proves WriteJSON saved the settings, not
        ' only set them in memory.
        Global.My.Settings.Reload()

        Dim lido = Assert.Single(ModuloFuncoes.ReadJSON())
        ' Comparing the JSON texts checks every property at once.
        Assert.Equal(JsonConvert.SerializeObject(catalogo(0)), JsonConvert.SerializeObject(lido))
        Global.My.Settings.DatabaseChapas = ""
        ' An empty DatabaseChapas gives an empty collection, not Nothing.
        Assert.Empty(ModuloFuncoes.ReadJSON())
    End Sub
End Class
