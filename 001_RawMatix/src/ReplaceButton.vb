Imports Inventor
Namespace RawMatix
Module ReplaceButton
    '################  BOTÕES PERSONALIZADOS ########################################
    '################################################################################
    '################################################################################


    Dim _customButtonDefinition As ButtonDefinition
    Dim _nativeButtonDef As ButtonDefinition

    ''' <summary>
    ''' Puts the RawMatix button, under the native button's name, in the place of Inventor's Sheet
    ''' Metal Defaults button in the Part ribbon. It runs again after a ribbon reset and then reuses
    ''' the definition it made the first time.
    ''' </summary>
    Public Sub Start(app As Inventor.Application)
        _nativeButtonDef = app.CommandManager.ControlDefinitions.Item("SheetMetalStylesCmd")

        If _customButtonDefinition Is Nothing Then
            _customButtonDefinition = app.CommandManager.ControlDefinitions.AddButtonDefinition(_nativeButtonDef.DisplayName,
                "RawMatix_SheetMetalDefaults", CommandTypesEnum.kShapeEditCmdType, AddInClientID)
            AddHandler _customButtonDefinition.OnExecute, AddressOf OnExecute
        End If

        For Each oTab As RibbonTab In app.UserInterfaceManager.Ribbons.Item("Part").RibbonTabs
            For Each oPanel As RibbonPanel In oTab.RibbonPanels
                For Each oControl As CommandControl In oPanel.CommandControls
                    If oControl.InternalName = _nativeButtonDef.InternalName Then
                        oPanel.CommandControls.AddButton(_customButtonDefinition, True, True, oControl.InternalName, True)
                        oControl.Delete()
                        ' The panel's controls have changed, so the search ends here.
                        Exit Sub
                    End If
                Next
            Next
        Next
    End Sub


    ''' <summary>
    ''' Opens the main 850x600 window.
    ''' </summary>
    Private Sub OnExecute(Context As Inventor.NameValueMap)

        'OnExecute das janelas, passar a janela por parametro na janela escolhida
        Dim janela = New JanelaGeral(850, 600)

        'chamar o Framework para abrir quais abas terão que ser abertas
        Dim raw = New RawMatix(janela.win)
        janela.win.ResizeMode = Windows.ResizeMode.NoResize
        ' The window is modal and fixed in size. This call blocks until the user closes it.
        janela.win.ShowDialog()

    End Sub
End Module
End Namespace
