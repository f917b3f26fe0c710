Imports System.Threading
Imports Inventor
Imports VelmeVia.VelmeViaApp

''' <summary>
''' Base of the add-in tests: a stand-in Inventor holding a sheet-metal part and a part of another
''' subtype, into which Ativar loads the add-in as Inventor does. Dispose waits for the licence read
''' that the add-in's timer starts, so that it never reaches a later case's database.
''' </summary>
Public MustInherit Class InventorTeste
    Inherits BancoTeste

    Protected ReadOnly App As New Inventor.Application
    Protected ReadOnly Chapa As PartDocument = NovaPeca("Bracket.ipt", PartDocument.SheetMetalSubType)
    Protected ReadOnly Bloco As PartDocument = NovaPeca("Block.ipt", "{4D29B490-49B2-11D0-93C3-7E0706000000}")
    Private Ativado As Boolean

    Protected Sub Ativar()
        Call New StandardAddInServer().Activate(New ApplicationAddInSite(App), True)
        ' VariaveisGeral reads Inventor on first use, so only after Activate; the timer reads the
        ' licence a second later.
        VariaveisGeral.ServerLicencas = Nothing
        Ativado = True
    End Sub

    Protected Function Botao(nome As String) As ButtonDefinition
        Return App.CommandManager.ControlDefinitions.Item(nome)
    End Function

    ''' <summary>A 120 x 30 cm flat pattern, two materials, two rules, an empty "Descricao" iProperty.</summary>
    Protected Shared Function NovaPeca(nome As String, subtipo As String) As PartDocument
        Dim peca As New PartDocument(nome, subtipo)
        peca.Materials.Add(New Material With {.Name = "Steel"})
        peca.Materials.Add(New Material With {.Name = "Aluminum 6061"})
        peca.ComponentDefinition.SheetMetalStyles.Add(New SheetMetalStyle With {.Name = "Steel 2mm"})
        peca.ComponentDefinition.SheetMetalStyles.Add(New SheetMetalStyle With {.Name = "Aluminum 3mm"})
        peca.ComponentDefinition.FlatPattern = New FlatPattern With {.Width = 30, .Length = 120}
        peca.PropertySets.Item(4).Add("", "Descricao")
        Return peca
    End Function

    Protected Shared Sub EsperarAte(condicao As Func(Of Boolean))
        Dim limite As Date = Now.AddSeconds(20)
        While Not condicao() AndAlso Now < limite
            Thread.Sleep(50)
        End While
    End Sub

    Public Overrides Sub Dispose()
        If Ativado Then EsperarAte(Function() VariaveisGeral.ServerLicencas IsNot Nothing)
        MyBase.Dispose()
    End Sub
End Class
