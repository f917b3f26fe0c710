' Stand-in for Autodesk Inventor, which can't run here: a plain object model with only the types
' and members the add-in calls, enough for its code to run. What Inventor itself does (open a
' document, save it, reset the ribbon, click a button) is a public call marked "Host side".
Namespace Inventor

    Public Enum EventTimingEnum
        kBefore
        kAfter
    End Enum

    Public Enum CommandTypesEnum
        kShapeEditCmdType
        kQueryOnlyCmdType
    End Enum

    Public Enum HandlingCodeEnum
        kEventNotHandled
    End Enum

    Public Class NameValueMap
    End Class

    ''' <summary>What Inventor calls in an add-in.</summary>
    Public Interface ApplicationAddInServer
        Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean)
        Sub Deactivate()
        Sub ExecuteCommand(CommandID As Integer)
        ReadOnly Property Automation As Object
    End Interface

    ''' <summary>What Inventor hands an add-in on Activate.</summary>
    Public Class ApplicationAddInSite
        Public Sub New(application As Application)
            Me.Application = application
        End Sub

        Public ReadOnly Property Application As Application
    End Class

    Public Class Application
        Public Property ActiveDocument As Document
        Public Property ActiveEditDocument As Document
        Public Property UserName As String = Environment.UserName
        Public ReadOnly Property SoftwareVersion As New SoftwareVersion
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public ReadOnly Property CommandManager As New CommandManager
        Public ReadOnly Property UserInterfaceManager As UserInterfaceManager
        Public ReadOnly Property ApplicationEvents As New ApplicationEvents

        ''' <summary>Starts with Inventor's own Sheet Metal Defaults command in the Part ribbon.</summary>
        Public Sub New()
            CommandManager.ControlDefinitions.Add(New ButtonDefinition("Sheet Metal Defaults", "SheetMetalStylesCmd"))
            UserInterfaceManager = New UserInterfaceManager(CommandManager.ControlDefinitions)
        End Sub

        ''' <summary>Host side: the user brings doc to the front; OnActivateDocument is raised before and after.</summary>
        Public Sub ActivateDocument(doc As Document)
            ApplicationEvents.RaiseActivate(doc, EventTimingEnum.kBefore)
            ActiveDocument = doc
            ActiveEditDocument = doc
            ApplicationEvents.RaiseActivate(doc, EventTimingEnum.kAfter)
        End Sub

        ''' <summary>Host side: the user saves doc; OnSaveDocument is raised before and after.</summary>
        Public Sub SaveDocument(doc As Document)
            ApplicationEvents.RaiseSave(doc, EventTimingEnum.kBefore)
            ApplicationEvents.RaiseSave(doc, EventTimingEnum.kAfter)
        End Sub

        ''' <summary>Host side: a command of the given type changes doc; OnDocumentChange is raised before and after.</summary>
        Public Sub ChangeDocument(doc As Document, reason As CommandTypesEnum)
            ApplicationEvents.RaiseChange(doc, EventTimingEnum.kBefore, reason)
            ApplicationEvents.RaiseChange(doc, EventTimingEnum.kAfter, reason)
        End Sub
    End Class

    Public Class SoftwareVersion
        Public Property DisplayName As String = "2025"
    End Class

    Public Delegate Sub DocumentEventHandler(DocumentObject As _Document, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Delegate Sub DocumentChangeEventHandler(DocumentObject As _Document, BeforeOrAfter As EventTimingEnum, ReasonsForChange As CommandTypesEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Public Class ApplicationEvents
        Public Event OnActivateDocument As DocumentEventHandler
        Public Event OnSaveDocument As DocumentEventHandler
        Public Event OnDocumentChange As DocumentChangeEventHandler

        Friend Sub RaiseActivate(doc As Document, timing As EventTimingEnum)
            RaiseEvent OnActivateDocument(doc, timing, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
        End Sub

        Friend Sub RaiseSave(doc As Document, timing As EventTimingEnum)
            RaiseEvent OnSaveDocument(doc, timing, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
        End Sub

        Friend Sub RaiseChange(doc As Document, timing As EventTimingEnum, reason As CommandTypesEnum)
            RaiseEvent OnDocumentChange(doc, timing, reason, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
        End Sub
    End Class

    ''' <summary>Transactions group edits for undo; the stand-in keeps no undo history.</summary>
    Public Class TransactionManager
        Public Function StartTransaction(Target As _Document, DisplayName As String) As Transaction
            Return New Transaction
        End Function
    End Class

    Public Class Transaction
        Public Sub [End]()
        End Sub

        Public Sub Abort()
        End Sub
    End Class

End Namespace
