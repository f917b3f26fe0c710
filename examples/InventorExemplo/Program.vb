Imports System.Threading
Imports Inventor
Imports VelmeVia.VelmeViaApp

''' <summary>
''' Does Inventor's part for the add-in, on the Inventor stand-in: loads it, brings a sheet-metal
''' part and a part of another subtype to the front in turn, waits for the licence read and
''' prints the add-in's buttons after each step. The licence comes from the database that
''' RawMatix_Server's settings name, the Firebase stand-in on 127.0.0.1:9000 by default.
''' </summary>
Module Program
    Private ReadOnly App As New Inventor.Application

    Sub Main()
        Dim chapa As PartDocument = NovaPeca("Bracket.ipt", PartDocument.SheetMetalSubType)
        chapa.ComponentDefinition.FlatPattern = New FlatPattern With {.Width = 30, .Length = 120}
        Dim bloco As PartDocument = NovaPeca("Block.ipt", "{4D29B490-49B2-11D0-93C3-7E0706000000}")

        Dim addIn As New StandardAddInServer
        addIn.Activate(New ApplicationAddInSite(App), True)
        Mostrar("Activate")

        For Each peca As PartDocument In {chapa, bloco}
            App.ActivateDocument(peca)
            Mostrar($"OnActivateDocument of {peca.DisplayName}")
        Next

        ' The add-in reads the licence a second after Activate.
        Thread.Sleep(3000)
        Mostrar("the licence timer")

        addIn.Deactivate()
        Console.WriteLine("Deactivated")
    End Sub

    Private Function NovaPeca(nome As String, subtipo As String) As PartDocument
        Dim peca As New PartDocument(nome, subtipo)
        For Each material As String In {"Steel", "Aluminum 6061"}
            peca.Materials.Add(New Material With {.Name = material})
        Next
        For Each regra As String In {"Steel 2mm", "Aluminum 3mm"}
            peca.ComponentDefinition.SheetMetalStyles.Add(New SheetMetalStyle With {.Name = regra})
        Next
        peca.PropertySets.Item("Inventor User Defined Properties").Add("", "Description")
        Return peca
    End Function

    Private Sub Mostrar(passo As String)
        Console.WriteLine($"After {passo}:")
        Dim part As Ribbon = App.UserInterfaceManager.Ribbons.Item("Part")
        For Each aba As RibbonTab In part.RibbonTabs
            For Each painel As RibbonPanel In aba.RibbonPanels
                For Each controle As CommandControl In painel.CommandControls
                    Dim botao As ButtonDefinition = controle.ControlDefinition
                    Console.WriteLine($"  {aba.DisplayName} / {painel.DisplayName} / {botao.DisplayName} ({botao.InternalName}): {If(botao.Enabled, "enabled", "disabled")}")
                Next
            Next
        Next
    End Sub
End Module
