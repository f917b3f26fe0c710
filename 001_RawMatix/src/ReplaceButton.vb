Imports Inventor
Namespace RawMatix
Module ReplaceButton
    '################  BOTÃ•ES PERSONALIZADOS ########################################
    '################################################################################
    '################################################################################


    Dim _customButtonDefinition As ButtonDefinition
    Dim _nativeButtonDef As ButtonDefinition


    ''' <summary>
    ''' Opens the main 850x600 window.
    ''' </summary>
    Private Sub OnExecute(Context As Inventor.NameValueMap)

        'OnExecute das janelas, passar a janela por parametro na janela escolhida
        Dim janela = New JanelaGeral(850, 600)

        'chamar o Rameworkpara abrir quais abas terÃ£o que ser abertas
        Dim raw = New RawMatix(janela.win)
        janela.win.ResizeMode = Windows.ResizeMode.NoResize
        ' The window is modal and fixed in size. This call blocks until the user closes it.
        janela.win.ShowDialog()

    End Sub
End Module
End Namespace
