' Stand-in for the CAD host's API (the host itself is not rebuilt here): ribbons, commands,
' command bars and interactions, as plain data; the events are raised through plain public methods.

Public Enum InterfaceStyleEnum
    kRibbonInterface
End Enum

Public Enum EnvironmentStateEnum
    kActivateEnvironmentState
End Enum

Public Class UserInterfaceManager
    Public ReadOnly Property UserInterfaceEvents As New UserInterfaceEvents
    Public ReadOnly Property InterfaceStyle As InterfaceStyleEnum = InterfaceStyleEnum.kRibbonInterface
    Public ReadOnly Property Ribbons As New Ribbons
    Public Property ActiveEnvironment As Environment
    Public Property UserInteractionDisabled As Boolean

    ''' <summary>
    ''' Switches to the environment of that internal name; OnEnvironmentChange comes before and after.
    ''' </summary>
    Public Sub ChangeEnvironment(ByVal internalName As String)
        Dim environment As New Environment(internalName)
        UserInterfaceEvents.EnvironmentChange(environment, EventTimingEnum.kBefore)
        ActiveEnvironment = environment
        UserInterfaceEvents.EnvironmentChange(environment, EventTimingEnum.kAfter)
    End Sub
End Class

Public Class UserInterfaceEvents
    Public Event OnResetRibbonInterface(ByVal Context As NameValueMap)
    Public Event OnEnvironmentChange(ByVal Environment As Environment, ByVal EnvironmentState As EnvironmentStateEnum, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    ''' <summary>
    ''' The user resets the ribbon.
    ''' </summary>
    Public Sub ResetRibbonInterface()
        RaiseEvent OnResetRibbonInterface(New NameValueMap)
    End Sub

    Friend Sub EnvironmentChange(ByVal environment As Environment, ByVal beforeOrAfter As EventTimingEnum)
        RaiseEvent OnEnvironmentChange(environment, EnvironmentStateEnum.kActivateEnvironmentState, beforeOrAfter, New NameValueMap, HandlingCodeEnum.kEventNotHandled)
    End Sub
End Class

Public Class Environment
    Public ReadOnly Property InternalName As String

    Public Sub New(ByVal internalName As String)
        Me.InternalName = internalName
    End Sub
End Class

''' <summary>
''' The host's ribbons, each tab holding the built-in panel id_PanelP_ShowPanels.
''' </summary>
Public Class Ribbons
    Inherits NamedCollection(Of Ribbon)

    Public Sub New()
        MyBase.New(Function(ribbon, name) ribbon.InternalName = name)
        myItems.Add(New Ribbon("Part", "id_TabModel", "id_TabSheetMetal", "id_TabFlatPattern"))
        myItems.Add(New Ribbon("Assembly", "id_TabAssemble"))
        myItems.Add(New Ribbon("Drawing", "id_TabPlaceViews"))
    End Sub
End Class

Public Class Ribbon
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property RibbonTabs As New RibbonTabs

    Public Sub New(ByVal internalName As String, ParamArray tabNames() As String)
        Me.InternalName = internalName
        For Each tabName As String In tabNames
            RibbonTabs.myItems.Add(New RibbonTab(tabName))
        Next
    End Sub
End Class

Public Class RibbonTabs
    Inherits NamedCollection(Of RibbonTab)

    Public Sub New()
        MyBase.New(Function(tab, name) tab.InternalName = name)
    End Sub
End Class

Public Class RibbonTab
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property RibbonPanels As New RibbonPanels

    Public Sub New(ByVal internalName As String)
        Me.InternalName = internalName
        RibbonPanels.Add("Anzeigen", "id_PanelP_ShowPanels", "")
    End Sub
End Class

Public Class RibbonPanels
    Inherits NamedCollection(Of RibbonPanel)

    Public Sub New()
        MyBase.New(Function(panel, name) panel.InternalName = name)
    End Sub

    ''' <summary>
    ''' Throws when the internal name is taken. The panel goes before or after the target panel,
    ''' or last when there is none.
    ''' </summary>
    Public Function Add(ByVal displayName As String, ByVal internalName As String, ByVal clientId As String, Optional ByVal targetPanelInternalName As String = "", Optional ByVal insertBeforeTargetPanel As Boolean = False) As RibbonPanel
        If IndexOf(internalName) >= 0 Then Throw New ArgumentException("Die Gruppe gibt es schon: " & internalName)
        Dim panel As New RibbonPanel With {.DisplayName = displayName, .InternalName = internalName, .ClientId = clientId}
        Dim target As Integer = IndexOf(targetPanelInternalName)
        If target < 0 Then
            myItems.Add(panel)
        Else
            myItems.Insert(If(insertBeforeTargetPanel, target, target + 1), panel)
        End If
        Return panel
    End Function
End Class

Public Class RibbonPanel
    Public Property DisplayName As String
    Public Property InternalName As String
    Public Property ClientId As String
    Public ReadOnly Property CommandControls As New CommandControls
End Class

Public Class CommandControls
    Inherits NamedCollection(Of CommandControl)

    Public Sub New()
        MyBase.New(Function(control, name) control.InternalName = name)
    End Sub

    ''' <summary>
    ''' Places the button last; only that placement (no target control) is kept here.
    ''' </summary>
    Public Function AddButton(ByVal buttonDefinition As ButtonDefinition, Optional ByVal useLargeIcon As Boolean = False, Optional ByVal isTextVisible As Boolean = True, Optional ByVal targetControlInternalName As String = "", Optional ByVal insertBeforeTargetControl As Boolean = False) As CommandControl
        ' The useLargeIcon and isTextVisible arguments are ignored here as well, and the control
        ' keeps only the internal name. In the host, the returned CommandControl carries the
        ' button's display settings.
        Dim control As New CommandControl With {.InternalName = buttonDefinition.InternalName}
        myItems.Add(control)
        Return control
    End Function
End Class

Public Class CommandControl
    Public Property InternalName As String
End Class

Public Class CommandBar
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property Controls As New CommandBarControls

    Public Sub New(ByVal internalName As String)
        Me.InternalName = internalName
    End Sub
End Class

Public Class CommandBarControls
    Inherits NamedCollection(Of CommandBarControl)

    Public Sub New()
        MyBase.New(Function(control, name) control.InternalName = name)
    End Sub

    ''' <summary>
    ''' Before is the 1-based position the button takes; 0 places it last.
    ''' </summary>
    Public Function AddButton(ByVal buttonDefinition As ButtonDefinition, Optional ByVal before As Integer = 0) As CommandBarControl
        Dim control As New CommandBarControl With {.InternalName = buttonDefinition.InternalName}
        If before > 0 Then myItems.Insert(before - 1, control) Else myItems.Add(control)
        Return control
    End Function
End Class

Public Class CommandBarControl
    Public Property InternalName As String
End Class

Public Class CommandManager
    Public ReadOnly Property ControlDefinitions As ControlDefinitions
    ''' <summary>
    ''' The interaction started last and not stopped since.
    ''' </summary>
    Public Property ActiveInteractionEvents As InteractionEvents

    Friend Sub New(ByVal application As Application)
        ControlDefinitions = New ControlDefinitions(application)
    End Sub

    Public Function CreateInteractionEvents() As InteractionEvents
        Return New InteractionEvents(Me)
    End Function
End Class

''' <summary>
''' Holds the host's own Open command, AppFileOpenCmd, and the button definitions added to it.
''' </summary>
Public Class ControlDefinitions
    Inherits NamedCollection(Of ControlDefinition)
    Private ReadOnly myApplication As Application

    Friend Sub New(ByVal application As Application)
        MyBase.New(Function(definition, name) definition.InternalName = name)
        myApplication = application
        myItems.Add(New ControlDefinition(application, "Öffnen", "AppFileOpenCmd", "Öffnet ein Dokument."))
    End Sub

    ''' <summary>
    ''' Throws when the internal name is taken.
    ''' </summary>
    Public Function AddButtonDefinition(ByVal displayName As String, ByVal internalName As String, ByVal classification As CommandTypesEnum, ByVal clientId As String, Optional ByVal descriptionText As String = "", Optional ByVal toolTipText As String = "", Optional ByVal standardIcon As Object = Nothing, Optional ByVal largeIcon As Object = Nothing) As ButtonDefinitionObject
        If IndexOf(internalName) >= 0 Then Throw New ArgumentException("Den Befehl gibt es schon: " & internalName)
        ' The classification, clientId, toolTipText and both icons are dropped here; only the
        ' display name, internal name and description are kept. The host's AddButtonDefinition
        ' stores them on the definition, which exposes them again as properties such as ClientId
        ' and ToolTipText.
        Dim definition As New ButtonDefinitionObject(myApplication, displayName, internalName, descriptionText)
        myItems.Add(definition)
        Return definition
    End Function
End Class

Public Class ControlDefinition
    Protected ReadOnly myApplication As Application
    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property DescriptionText As String
    Public Property Enabled As Boolean = True

    Friend Sub New(ByVal application As Application, ByVal displayName As String, ByVal internalName As String, ByVal descriptionText As String)
        myApplication = application
        Me.DisplayName = displayName
        Me.InternalName = internalName
        Me.DescriptionText = descriptionText
    End Sub

    ''' <summary>
    ''' Raises OnActivateCommand. The host's own Open command then shows the host's own open
    ''' dialog and opens the chosen file. A disabled command does not run.
    ''' </summary>
    Public Overridable Sub Execute()
        If Not Enabled Then Return
        myApplication.UserInputEvents.ActivateCommand(InternalName, New NameValueMap)
        If InternalName = "AppFileOpenCmd" Then
            Dim dialog As FileDialog = Nothing
            myApplication.CreateFileDialog(dialog)
            dialog.DialogTitle = DisplayName
            dialog.ShowOpen()
            If dialog.FileName <> "" Then myApplication.Documents.Open(dialog.FileName, True)
        End If
    End Sub
End Class

Public MustInherit Class ButtonDefinition
    Inherits ControlDefinition
    Public Property Pressed As Boolean
    Public Event OnExecute(ByVal Context As NameValueMap)
    Public Event OnHelp(ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Friend Sub New(ByVal application As Application, ByVal displayName As String, ByVal internalName As String, ByVal descriptionText As String)
        MyBase.New(application, displayName, internalName, descriptionText)
    End Sub

    ''' <summary>
    ''' After OnActivateCommand the button's own OnExecute follows.
    ''' </summary>
    Public Overrides Sub Execute()
        MyBase.Execute()
        RaiseEvent OnExecute(New NameValueMap)
    End Sub
End Class

''' <summary>
''' The button definition that AddButtonDefinition hands out.
''' </summary>
Public NotInheritable Class ButtonDefinitionObject
    Inherits ButtonDefinition

    Friend Sub New(ByVal application As Application, ByVal displayName As String, ByVal internalName As String, ByVal descriptionText As String)
        MyBase.New(application, displayName, internalName, descriptionText)
    End Sub
End Class

Public Class InteractionEvents
    Private ReadOnly myCommandManager As CommandManager
    Public Property Name As String
    Public Property InteractionDisabled As Boolean
    Public ReadOnly Property SelectEvents As New SelectEvents
    Public ReadOnly Property MouseEvents As New MouseEvents
    Public ReadOnly Property TriadEvents As New TriadEvents
    Public Event OnHelp(ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Friend Sub New(ByVal commandManager As CommandManager)
        myCommandManager = commandManager
    End Sub

    Public Sub Start()
        myCommandManager.ActiveInteractionEvents = Me
    End Sub

    Public Sub [Stop]()
        If myCommandManager.ActiveInteractionEvents Is Me Then myCommandManager.ActiveInteractionEvents = Nothing
    End Sub

    ''' <summary>
    ''' The user asks for help (F1) during the interaction; returns the handlers' answer.
    ''' </summary>
    Public Function Help() As HandlingCodeEnum
        Dim handlingCode As HandlingCodeEnum = HandlingCodeEnum.kEventNotHandled
        RaiseEvent OnHelp(EventTimingEnum.kBefore, New NameValueMap, handlingCode)
        Return handlingCode
    End Function
End Class

Public Class SelectEvents
    Public Event OnPreSelect(ByRef PreSelectEntity As Object, ByRef DoHighlight As Boolean, ByRef MorePreSelectEntities As ObjectCollection, ByVal SelectionDevice As SelectionDeviceEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnPreSelectMouseMove(ByVal PreSelectEntity As Object, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnStopPreSelect(ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnSelect(ByVal JustSelectedEntities As ObjectsEnumerator, ByVal SelectionDevice As SelectionDeviceEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnUnSelect(ByVal UnSelectedEntities As ObjectsEnumerator, ByVal SelectionDevice As SelectionDeviceEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)

    ''' <summary>
    ''' The mouse rests on an entity; returns whether the handlers let it be highlighted.
    ''' </summary>
    Public Function PreSelect(ByVal entity As Object) As Boolean
        Dim doHighlight As Boolean = True
        ' MorePreSelectEntities is always passed as Nothing here, and the model position, view
        ' position and view are blank new objects. Handlers that read those arguments get no real
        ' geometry from this stub.
        RaiseEvent OnPreSelect(entity, doHighlight, Nothing, SelectionDeviceEnum.kGraphicsWindowSelection, New Point, New Point2d, New View)
        Return doHighlight
    End Function
End Class

Public Class MouseEvents
    Public Event OnMouseUp(ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnMouseDown(ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnMouseClick(ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnMouseDoubleClick(ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnMouseMove(ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal ModelPosition As Point, ByVal ViewPosition As Point2d, ByVal View As View)
    Public Event OnMouseLeave(ByVal Button As MouseButtonEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal View As View)
End Class

Public Class TriadEvents
    Public Event OnActivate(ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnStartMove(ByVal SelectedTriadSegment As TriadSegmentEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal CoordinateSystem As Matrix, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnMove(ByVal SelectedTriadSegment As TriadSegmentEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal CoordinateSystem As Matrix, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnEndMove(ByVal SelectedTriadSegment As TriadSegmentEnum, ByVal ShiftKeys As ShiftStateEnum, ByVal CoordinateSystem As Matrix, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnStartSequence(ByVal CoordinateSystem As Matrix, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnEndSequence(ByVal Cancelled As Boolean, ByVal CoordinateSystem As Matrix, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnMoveTriadOnlyToggle(ByVal MoveTriadOnly As Boolean, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnSegmentSelectionChange(ByVal SelectedTriadSegment As TriadSegmentEnum, ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
    Public Event OnTerminate(ByVal Cancelled As Boolean, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
End Class

''' <summary>
''' A change definition: each processor it creates raises OnExecute, then OnTerminate, on Execute.
''' </summary>
Public Class ChangeDefinition
    Public Function CreateChangeProcessor() As ChangeProcessor
        Return New ChangeProcessor
    End Function
End Class

Public Class ChangeProcessor
    Public Event OnExecute(ByVal Document As _Document, ByVal Context As NameValueMap, ByRef Succeeded As Boolean)
    Public Event OnTerminate()

    Public Sub Execute(ByVal document As _Document)
        ' The value that OnExecute handlers leave in succeeded is never read here, and OnTerminate
        ' follows in every case. In the host, a handler that sets Succeeded to False makes the
        ' change fail and rolls back its transaction.
        Dim succeeded As Boolean = True
        RaiseEvent OnExecute(document, New NameValueMap, succeeded)
        RaiseEvent OnTerminate()
    End Sub
End Class
