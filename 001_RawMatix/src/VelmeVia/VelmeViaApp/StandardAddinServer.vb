Imports System.Runtime.InteropServices
Imports Inventor
Imports RawMatix_Server
Imports stdole
Imports System.Drawing
Imports Newtonsoft.Json
Imports System.Timers
Imports System.Drawing.Drawing2D
Imports System.Net.WebRequestMethods
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Documents

Namespace VelmeVia.VelmeViaApp
    ''' <summary>
    ''' Esta é a classe padrão de um add-in Inventor em Visual Basic. Esta classe deve retornar TRUE pela função de classe Activate() para indicar que ela foi ativada sem erros e pronta para comandos do Inventor. Esta classe também inclui funções de interface do Inventor necessárias para ativação do add-In à partir da classe ApplicationAddInServer. A função Activate deve criar durante essa chamada os objetos de interface de usuário, como botões, menus e espectadores. Deve haver pares de funções Controller.Add/Remove para cada interface de usuário adicionada. As funções Add devem ser chamadas na função Activate e Remove na função Deactivate. As funções de Ação, como stdOpacityButton_OnExecute, serão chamadas quando o usuário clicar com sucesso no comando. A função Deactivate deve liberar todas as referências para uma interface de usuário às quais tenha feito referência em Activate, como interface de usuário e botões de menu, ícones e complementos and se desconecta de eventos.
    ''' </summary>
    <Guid("7a784852-e0db-4400-b4b0-d90b04402efd"), _
     ProgId("VelmeVia-Addin.StandardAddInServer")> _
    Public Class StandardAddInServer
        Implements Inventor.ApplicationAddInServer

#Region "Importações e Definições Iniciais"

        Private WithEvents m_uiEvents As UserInterfaceEvents


        ' Fields for ribbon interface
        Private WithEvents btnActionConfig As ButtonDefinition
        Private WithEvents btnInfo As ButtonDefinition
        Private WithEvents btnRegister As ButtonDefinition

        ' Reads the licence once, soon after load
        Private m_timer As System.Timers.Timer

#End Region

#Region "Eventos Inventor"

        ''' <summary>
        ''' Updates part values after a change. Only the after-timing notification of a query-only
        ''' or shape-edit command triggers it; before-timing calls and other command types are
        ''' ignored.
        ''' </summary>
        Private Sub OnDocumentChange(ByVal DocumentObject As Inventor._Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal ReasonsForChange As Inventor.CommandTypesEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
            If BeforeOrAfter = EventTimingEnum.kAfter Then
                If ReasonsForChange = CommandTypesEnum.kQueryOnlyCmdType Or ReasonsForChange = CommandTypesEnum.kShapeEditCmdType Then
                    Try
                        ' Any exception from the update is discarded, so the change notification
                        ' always returns normally.
                        ModuloFuncoes.EditandoValoresPeca(DocumentObject)
                    Catch ex As Exception

                    End Try

                End If

            End If
        End Sub

        Private Sub OnActivateDocument(ByVal DocumentObject As Inventor._Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)

            ' Only the after-timing notification changes the button state; the before call leaves
            ' it as it was.
            If BeforeOrAfter = EventTimingEnum.kAfter Then
                ' The configuration button is enabled only when the document subtype ID equals
                ' this exact string; every other subtype disables it.
                If DocumentObject.DocumentSubType.DocumentSubTypeID <> "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}" Then
                    btnActionConfig.Enabled = False
                Else
                    btnActionConfig.Enabled = True
                End If

            End If
        End Sub

        Private Sub OnSaveDocument(ByVal DocumentObject As Inventor._Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
            ' This runs before the save so the updated values are part of what gets written; the
            ' after-save call does nothing.
            If BeforeOrAfter = EventTimingEnum.kBefore Then
                ModuloFuncoes.EditandoValoresPeca(DocumentObject)
            End If
        End Sub

#End Region

#Region "Implementação de Interface Obrigatória"

        ''' <summary>
        ''' Called by Inventor when it loads the add-in. Creates the buttons and hooks the events;
        ''' the ribbon controls are added only the first time, later loads keep them. The licence
        ''' is read by the timer, off Inventor's thread.
        ''' </summary>
        Public Sub Activate(ByVal AddInSiteObject As Inventor.ApplicationAddInSite, ByVal FirstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate

            ' Inicializa o objeto Inventor Application.
            g_inventorApplication = AddInSiteObject.Application

            ' Cria os botões sem ícones
            With g_inventorApplication.CommandManager.ControlDefinitions
                btnActionConfig = .AddButtonDefinition("Edit Database", "RawMatix_EditDatabase", CommandTypesEnum.kShapeEditCmdType, AddInClientID)
                btnInfo = .AddButtonDefinition("Info", "RawMatix_Info", CommandTypesEnum.kQueryOnlyCmdType, AddInClientID)
                btnRegister = .AddButtonDefinition("Register", "RawMatix_Register", CommandTypesEnum.kQueryOnlyCmdType, AddInClientID)
            End With
            AddHandler btnActionConfig.OnExecute, AddressOf actionConfig_OnExecute
            AddHandler btnInfo.OnExecute, AddressOf action_Info
            AddHandler btnRegister.OnExecute, AddressOf action_Register

            ' Eventos da interface e dos documentos
            m_uiEvents = g_inventorApplication.UserInterfaceManager.UserInterfaceEvents
            AddHandler m_uiEvents.OnResetRibbonInterface, AddressOf m_uiEvents_OnResetRibbonInterface
            AddHandler g_inventorApplication.ApplicationEvents.OnDocumentChange, AddressOf OnDocumentChange
            AddHandler g_inventorApplication.ApplicationEvents.OnActivateDocument, AddressOf OnActivateDocument
            AddHandler g_inventorApplication.ApplicationEvents.OnSaveDocument, AddressOf OnSaveDocument

            If FirstTime Then
                AddToUserInterface()
            End If

            m_timer = New System.Timers.Timer(1000) With {.AutoReset = False}
            AddHandler m_timer.Elapsed, AddressOf OnTimedEvent
            m_timer.Start()

        End Sub

        ' Essa função é chamada pelo Inventor quando o add-in não está mais ativado.
        ' O AddIn será descarregado e melhorado imediatamente após essa chamada.
        ' O AddIn deve liberar de quaisquer referências externas nessa chamada
        ' e retornar ao Inventor. Essa função provavelmente será chamada quando 
        ' O Inventor é desligado, quando o usuário deseja desativar o addin ou em 
        ' resposta ao botão de reinicialização na caixa de diálogo de erro do Inventor. 
        ' Os erros gerados a partir desta função são capturados pelo inventor. Se ocorrer um erro, o 
        ' O AddIn ainda será descarregado.
        Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate

            m_uiEvents = Nothing

            ' Certifique-se de que o objeto do aplicativo Inventor seja liberado
            g_inventorApplication = Nothing
            ' Forcing a collection and waiting for finalizers frees the COM wrappers released
            ' above before Inventor unloads the add-in.
            GC.Collect()
            GC.WaitForPendingFinalizers()

        End Sub

        ' Essa propriedade é fornecida para que o objeto AddIn possa expor uma API 
        ' de terceiros ou outro componente que acompanha o produto. Pode retornar 
        ' Nothing se este AddIn não utilizar um interface de programação. 
        Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
            Get
                ' Esta propriedade é fornecida para que o objeto AddInServer possa expor uma API 
                ' Abra o modelo VB.NET e adicione a programação necessária.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Does nothing for any command ID.
        ''' </summary>
        Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand
        End Sub

#End Region

#Region "Fita de Comando Ribbon Tab and Panel"

        ''' <summary>
        ''' Builds the tab, the panel and the buttons. It is also called from the ribbon reset
        ''' handler, so the controls are added again after a reset.
        ''' </summary>
        Private Sub AddToUserInterface()
            'Importando a fita de Comando
            Dim oPartRibbon As Ribbon = g_inventorApplication.UserInterfaceManager.Ribbons.Item("Part")

            'Cria a Guia de comando na fita
            Dim oTabs As RibbonTab = GetSetRibbonTab("Part", "r-CAD", Nothing)

            'Cria o painel de comando na fita
            Dim oPanel As RibbonPanel
            ' The panel carries the add-in client ID read from the GuidAttribute. Buttons appear
            ' in the order added, each with a large icon and its text shown.
            oPanel = oTabs.RibbonPanels.Add("Sheet Metal", "SheetMetal", AddInClientID)
            ' Cria o Botões de comando
            oPanel.CommandControls.AddButton(btnActionConfig, True, True)
            oPanel.CommandControls.AddButton(btnInfo, True, True)
            oPanel.CommandControls.AddButton(btnRegister, True, True)

            ReplaceButton.Start(g_inventorApplication)
        End Sub

        ' Configura uma aba de fita para estar ativa ou criá-la se ainda não existir..
        Private Function GetSetRibbonTab(ByVal ribbonName As String, ByVal tabDisplayName As String, ByVal tabId As String) As RibbonTab
            ' Stays Nothing when the interface style is not ribbon, so the caller gets Nothing in
            ' that case.
            Dim oTab As Inventor.RibbonTab = Nothing

            Dim oUIMgr As UserInterfaceManager = g_inventorApplication.UserInterfaceManager
            If oUIMgr.InterfaceStyle = InterfaceStyleEnum.kRibbonInterface Then
                Dim oRibbon As Inventor.Ribbon = oUIMgr.Ribbons.Item(ribbonName)
                If oRibbon IsNot Nothing Then
                    ' Spaces in the display name become underscores, e.g. ribbon "Part" and
                    ' display name "My Tab" give "idTab_Part_My_Tab".
                    Dim strTab As String = String.Format("idTab_{0}_{1}", ribbonName, _
                                                         tabDisplayName.Replace(" "c, "_"c))

                    ' A non-empty tabId overrides the derived ID.
                    If Not String.IsNullOrEmpty(tabId) Then strTab = tabId

                    Try
                        ' Item throws when no tab has that ID, and that exception leads to
                        ' creating the tab below.
                        oTab = oRibbon.RibbonTabs.Item(strTab)
                    Catch
                        ' A new tab gets a fresh random GUID as its client ID each time it is
                        ' created. It has no target tab and is not contextual.
                        oTab = oRibbon.RibbonTabs.Add(tabDisplayName, strTab, System.Guid.NewGuid().ToString, _
                                                      "", False, False)
                    End Try
                Else
                    Throw New System.Exception(String.Format("The ribbon {0} does not exist.", ribbonName))
                End If
            End If
            Return oTab
        End Function

        Private Sub m_uiEvents_OnResetRibbonInterface(ByVal Context As Inventor.NameValueMap)
            AddToUserInterface()
        End Sub
#End Region

#Region "Botões de Ação"

        ''' <summary>
        ''' Opens the configuration editor as a fixed 850 by 600 modal window; ShowDialog blocks
        ''' until the user closes it.
        ''' </summary>
        Private Sub actionConfig_OnExecute()

            Dim JanBase As New JanelaGeral(850, 600)
            Dim Painel As New PainelEdit(JanBase.win)
            JanBase.win.ResizeMode = ResizeMode.NoResize
            JanBase.win.ShowDialog()
        End Sub

        Private Sub action_Info(ByVal Context As NameValueMap)
            Dim JanBase As New JanelaGeral(500, 450)
            ' Reads the active user from whichever server instance was last stored in
            ' ServerLicencas.
            Dim Painel As New PainelInfo(JanBase.win, VariaveisGeral.ServerLicencas.UsuarioAtivo)
            JanBase.win.ResizeMode = ResizeMode.NoResize
            JanBase.win.ShowDialog()
        End Sub

        Private Sub action_Register(ByVal Context As NameValueMap)
            Dim JanBase As New JanelaGeral(500, 450)
            Dim Painel As New PainelRegistro(JanBase.win, VariaveisGeral.ServerLicencas.UsuarioAtivo)
            JanBase.win.ResizeMode = ResizeMode.NoResize
            JanBase.win.ShowDialog()
        End Sub

#End Region

#Region "Testes para elevar Permissão"

        ''' <summary>
        ''' Rebuilds the licence server object inside Task.Run and then sets the register button.
        ''' Licence type 1 disables it; any other type enables it.
        ''' </summary>
        Private Async Sub OnTimedEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
            Dim tarefa = Async Function()
                             Await Task.Run(Async Function()
                                                ' The shared ServerLicencas is replaced, not
                                                ' updated, so only windows opened afterwards see the
                                                ' new instance.
                                                VariaveisGeral.ServerLicencas = New RawMatix_Server.Class_Server(ModuloFuncoes.VersaoApp(), VariaveisGeral.InfoInvApp)
                                                If VariaveisGeral.ServerLicencas.UsuarioAtivo.TipoLicenca = 1 Then
                                                    Me.btnRegister.Enabled = False
                                                Else
                                                    Me.btnRegister.Enabled = True
                                                End If

                                                Await Task.Delay(100)
                                            End Function)
                         End Function
            Await tarefa()
        End Sub

#End Region

    End Class

End Namespace
