' Stand-in for the CAD host's API (the host itself is not rebuilt here): the application, its
' managers and its events. Whoever plays the host (the host example, the tests) raises the events
' through the plain public methods below.

''' <summary>
''' The host's application. The active project's workspace folder is a setting given by whoever
''' creates it.
''' </summary>
Public Class Application
    Public ReadOnly Property Documents As Documents
    Public ReadOnly Property CommandManager As CommandManager
    Public ReadOnly Property UserInterfaceManager As New UserInterfaceManager
    Public ReadOnly Property ApplicationEvents As New ApplicationEvents
    Public ReadOnly Property UserInputEvents As New UserInputEvents
    Public ReadOnly Property FileManager As New FileManager
    Public ReadOnly Property TransactionManager As New TransactionManager
    Public ReadOnly Property DesignProjectManager As DesignProjectManager
    Public ReadOnly Property TransientObjects As New TransientObjects
    ''' <summary>
    ''' The document opened or added last.
    ''' </summary>
    Public Property ActiveDocument As Document

    Public Sub New(ByVal workspacePath As String)
        Documents = New Documents(Me)
        CommandManager = New CommandManager(Me)
        DesignProjectManager = New DesignProjectManager With {.ActiveDesignProject = New DesignProject With {.WorkspacePath = workspacePath}}
    End Sub

    Public ReadOnly Property ActiveEditDocument As Document
        Get
            Return ActiveDocument
        End Get
    End Property

    Public Sub CreateFileDialog(ByRef dialog As FileDialog)
        dialog = New FileDialog(FileManager.UserInterfaceEvents)
    End Sub
End Class

Public Class ApplicationAddInSite
    Public ReadOnly Property Application As Application

    Public Sub New(ByVal application As Application)
        Me.Application = application
    End Sub
End Class

''' <summary>
''' What the host calls on an add-in it loads.
''' </summary>
Public Interface ApplicationAddInServer
    Sub Activate(ByVal addInSiteObject As ApplicationAddInSite, ByVal firstTime As Boolean)
    Sub Deactivate()
    ReadOnly Property Automation As Object
    Sub ExecuteCommand(ByVal commandID As Integer)
End Interface

Public Class ApplicationEvents
    Public Event OnNewDocument(ByVal DocumentObject As Document, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnOpenDocument(ByVal DocumentObject As _Document, ByVal FullDocumentName As String, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnSaveDocument(ByVal DocumentObject As _Document, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnDocumentChange(ByVal DocumentObject As Document, ByVal BeforeOrAfter As EventTimingEnum, ByVal ReasonsForChange As CommandTypesEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnReady(ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    ''' <summary>
    ''' The host has finished starting.
    ''' </summary>
    Public Sub Ready()
        RaiseEvent OnReady(EventTimingEnum.kAfter, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
    End Sub

    ''' <summary>
    ''' A document was changed; the notification comes before and after.
    ''' </summary>
    Public Sub DocumentChange(ByVal document As Document)
        RaiseEvent OnDocumentChange(document, EventTimingEnum.kBefore, CommandTypesEnum.kNonShapeEditCmdType, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
        RaiseEvent OnDocumentChange(document, EventTimingEnum.kAfter, CommandTypesEnum.kNonShapeEditCmdType, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
    End Sub
End Class

Public Class UserInputEvents
    Public Event OnActivateCommand(ByVal CommandName As String, ByVal Context As NameValueMap)
    Public Event OnTerminateCommand(ByVal CommandName As String, ByVal Context As NameValueMap)
    Public Event OnContextMenu(ByVal SelectionDevice As SelectionDeviceEnum, ByVal AdditionalInfo As NameValueMap, ByVal CommandBar As CommandBar)
    Public Event OnDblClick(ByVal SelectedEntities As ObjectsEnumerator, ByVal SelectionDevice As SelectionDeviceEnum, ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View, ByVal AdditionalInfo As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Friend Sub ActivateCommand(ByVal commandName As String, ByVal context As NameValueMap)
        RaiseEvent OnActivateCommand(commandName, context)
    End Sub

    ''' <summary>
    ''' The user opens a context menu in the graphics window: the handlers may add to the given bar.
    ''' </summary>
    Public Sub ContextMenu(ByVal commandBar As CommandBar)
        RaiseEvent OnContextMenu(SelectionDeviceEnum.kGraphicsWindowSelection, New NameValueMap, commandBar)
    End Sub
End Class

Public Class FileManager
    Public ReadOnly Property UserInterfaceEvents As New FileUIEvents
End Class

Public Class FileUIEvents
    Public Event OnFileOpenDialog(ByRef FileTypes() As String, ByVal ParentHWND As Integer, ByRef FileName As String, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Friend Function FileOpenDialog(ByVal context As NameValueMap) As HandlingCodeEnum
        Dim handlingCode As HandlingCodeEnum = HandlingCodeEnum.kEventNotHandled
        RaiseEvent OnFileOpenDialog(Nothing, 0, "", context, handlingCode)
        Return handlingCode
    End Function
End Class

''' <summary>
''' The host's file dialog. ShowOpen asks the OnFileOpenDialog handlers first, with the dialog as
''' Context item 1; unless one cancels, it prints its title, start folder and filter and reads the
''' chosen path from standard input, where an empty line cancels.
''' </summary>
Public Class FileDialog
    Private ReadOnly myEvents As FileUIEvents

    Public Property DialogTitle As String
    Public Property InitialDirectory As String
    Public Property Filter As String
    Public Property FilterIndex As Integer
    Public Property OptionsEnabled As Boolean
    Public Property CancelError As Boolean
    Public Property FileName As String = ""

    Friend Sub New(ByVal events As FileUIEvents)
        myEvents = events
    End Sub

    Public Sub ShowOpen()
        FileName = ""
        Dim context As New NameValueMap
        context.Add("FileDialog", Me)
        If myEvents.FileOpenDialog(context) = HandlingCodeEnum.kEventCanceled Then Exit Sub
        Console.WriteLine(DialogTitle)
        Console.WriteLine("  Ordner: " & InitialDirectory)
        Console.WriteLine("  Filter: " & Filter)
        Console.Write("  Datei (leer bricht ab): ")
        FileName = If(Console.ReadLine(), "")
    End Sub
End Class

Public Class TransactionManager
    Public Property CurrentTransaction As Transaction

    Public Function StartTransaction(ByVal document As _Document, ByVal displayName As String) As Transaction
        CurrentTransaction = New Transaction(Me, displayName)
        Return CurrentTransaction
    End Function
End Class

Public Class Transaction
    Private ReadOnly myManager As TransactionManager
    Public ReadOnly Property DisplayName As String

    Friend Sub New(ByVal manager As TransactionManager, ByVal displayName As String)
        myManager = manager
        Me.DisplayName = displayName
    End Sub

    Public Sub [End]()
        If myManager.CurrentTransaction Is Me Then myManager.CurrentTransaction = Nothing
    End Sub
End Class

Public Class DesignProjectManager
    Public Property ActiveDesignProject As DesignProject
End Class

Public Class DesignProject
    Public Property WorkspacePath As String
End Class

Public Class TransientObjects
    Public Function CreateObjectCollection() As ObjectCollection
        Return New ObjectCollection
    End Function
End Class

Public Class TransactionEvents
End Class
