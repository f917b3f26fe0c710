' Part of the Inventor stand-in (see Application.vb): commands and the ribbon.
Namespace Inventor

    Public Enum InterfaceStyleEnum
        kRibbonInterface
    End Enum

    Public Class CommandManager
        Public ReadOnly Property ControlDefinitions As New ControlDefinitions
    End Class

    Public Class ControlDefinitions
        Inherits ItemsCollection(Of ButtonDefinition)

        Public Sub New()
            MyBase.New(Function(d) d.InternalName)
        End Sub

        ''' <summary>Throws when InternalName is taken. The stand-in draws no icons.</summary>
        Public Function AddButtonDefinition(DisplayName As String, InternalName As String, Classification As CommandTypesEnum,
                                            Optional ClientId As String = "", Optional DescriptionText As String = "",
                                            Optional ToolTipText As String = "", Optional StandardIcon As Object = Nothing,
                                            Optional LargeIcon As Object = Nothing) As ButtonDefinition
            ' DescriptionText and ToolTipText are dropped in this stub, so the definition keeps
            ' only its names and ClientId, while Inventor keeps both as the button's
            ' DescriptionText and ToolTipText.
            Return AddNew(New ButtonDefinition(DisplayName, InternalName) With {.ClientId = ClientId})
        End Function
    End Class

    Public Delegate Sub ButtonExecuteEventHandler(Context As NameValueMap)

    Public Class ButtonDefinition
        Public Event OnExecute As ButtonExecuteEventHandler

        Friend Sub New(displayName As String, internalName As String)
            Me.DisplayName = displayName
            Me.InternalName = internalName
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property InternalName As String
        Public Property ClientId As String = ""
        Public Property Enabled As Boolean = True

        ''' <summary>Host side: the user clicks the button; a disabled button does nothing.</summary>
        Public Sub Execute()
            If Enabled Then RaiseEvent OnExecute(New NameValueMap)
        End Sub
    End Class

    Public Delegate Sub ResetRibbonInterfaceEventHandler(Context As NameValueMap)

    Public Class UserInterfaceEvents
        Public Event OnResetRibbonInterface As ResetRibbonInterfaceEventHandler

        Friend Sub RaiseReset()
            RaiseEvent OnResetRibbonInterface(New NameValueMap)
        End Sub
    End Class

    Public Class UserInterfaceManager
        Private ReadOnly Definitions As ControlDefinitions

        Friend Sub New(definitions As ControlDefinitions)
            Me.Definitions = definitions
            Ribbons = NativeRibbons()
        End Sub

        Public Property InterfaceStyle As InterfaceStyleEnum = InterfaceStyleEnum.kRibbonInterface
        Public ReadOnly Property UserInterfaceEvents As New UserInterfaceEvents
        Public ReadOnly Property Ribbons As ItemsCollection(Of Ribbon)

        ''' <summary>
        ''' Host side: the user resets the ribbon. It goes back to Inventor's own tabs and controls,
        ''' then OnResetRibbonInterface is raised.
        ''' </summary>
        Public Sub ResetRibbonInterface()
            _Ribbons = NativeRibbons()
            UserInterfaceEvents.RaiseReset()
        End Sub

        ''' <summary>The Part ribbon, with Sheet Metal Defaults in the Setup panel of its Sheet Metal tab.</summary>
        Private Function NativeRibbons() As ItemsCollection(Of Ribbon)
            Dim part As New Ribbon("Part")
            part.RibbonTabs.Add("Sheet Metal", "id_TabSheetMetal", "").
                RibbonPanels.Add("Setup", "id_PanelP_SheetMetalSetup", "").
                CommandControls.AddButton(Definitions.Item("SheetMetalStylesCmd"), True)

            Dim ribbons As New ItemsCollection(Of Ribbon)(Function(r) r.InternalName)
            ribbons.Add(part)
            Return ribbons
        End Function
    End Class

    Public Class Ribbon
        Friend Sub New(internalName As String)
            Me.InternalName = internalName
        End Sub

        Public ReadOnly Property InternalName As String
        Public ReadOnly Property RibbonTabs As New RibbonTabs
    End Class

    Public Class RibbonTabs
        Inherits ItemsCollection(Of RibbonTab)

        Public Sub New()
            MyBase.New(Function(t) t.InternalName)
        End Sub

        ''' <summary>Throws when InternalName is taken; a new tab goes last.</summary>
        Public Overloads Function Add(DisplayName As String, InternalName As String, ClientId As String,
                                      Optional TargetTab As String = "", Optional InsertBeforeTargetTab As Boolean = False,
                                      Optional Contextual As Boolean = False) As RibbonTab
            ' TargetTab and InsertBeforeTargetTab are ignored in this stub, whereas Inventor
            ' places the new tab beside TargetTab when one is given.
            Return AddNew(New RibbonTab(DisplayName, InternalName))
        End Function
    End Class

    Public Class RibbonTab
        Friend Sub New(displayName As String, internalName As String)
            Me.DisplayName = displayName
            Me.InternalName = internalName
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property InternalName As String
        Public ReadOnly Property RibbonPanels As New RibbonPanels
    End Class

    Public Class RibbonPanels
        Inherits ItemsCollection(Of RibbonPanel)

        Public Sub New()
            MyBase.New(Function(p) p.InternalName)
        End Sub

        ''' <summary>Throws when InternalName is taken; a new panel goes last.</summary>
        Public Overloads Function Add(DisplayName As String, InternalName As String, ClientId As String) As RibbonPanel
            Return AddNew(New RibbonPanel(DisplayName, InternalName))
        End Function
    End Class

    Public Class RibbonPanel
        Friend Sub New(displayName As String, internalName As String)
            Me.DisplayName = displayName
            Me.InternalName = internalName
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property InternalName As String
        Public ReadOnly Property CommandControls As New CommandControls
    End Class

    Public Class CommandControls
        Inherits ItemsCollection(Of CommandControl)

        Public Sub New()
            MyBase.New(Function(c) c.InternalName)
        End Sub

        ''' <summary>Puts a control for the button last, or beside the control named TargetControlInternalName.</summary>
        Public Function AddButton(ButtonDefinition As ButtonDefinition, Optional UseLargeIcon As Boolean = False,
                                  Optional ShowText As Boolean = True, Optional TargetControlInternalName As String = "",
                                  Optional InsertBeforeTargetControl As Boolean = False) As CommandControl
            ' UseLargeIcon and ShowText are ignored in this stub, while in Inventor they set the
            ' icon size and whether the label shows.
            Dim control As New CommandControl(Me, ButtonDefinition)
            Dim target As Integer = Items.FindIndex(Function(c) c.InternalName = TargetControlInternalName)
            If target < 0 Then
                Items.Add(control)
            Else
                Items.Insert(If(InsertBeforeTargetControl, target, target + 1), control)
            End If
            Return control
        End Function

        Friend Sub Remove(control As CommandControl)
            Items.Remove(control)
        End Sub
    End Class

    Public Class CommandControl
        Private ReadOnly Owner As CommandControls

        Friend Sub New(owner As CommandControls, definition As ButtonDefinition)
            Me.Owner = owner
            ControlDefinition = definition
        End Sub

        Public ReadOnly Property ControlDefinition As ButtonDefinition

        Public ReadOnly Property InternalName As String
            Get
                Return ControlDefinition.InternalName
            End Get
        End Property

        Public Sub Delete()
            Owner.Remove(Me)
        End Sub
    End Class

End Namespace
