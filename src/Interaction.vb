''' <summary>
''' Runs a command's interaction with the host: starts and stops the host's InteractionEvents,
''' subscribes to its select, mouse and triad events, and routes every event it receives to the
''' parent command's overridable hooks.
''' </summary>
Friend Class Interaction
    ''' <summary>
    ''' Receives every forwarded event. Each handler below calls through it without a check, so
    ''' SetParentCmd must run before the interaction starts.
    ''' </summary>
    Private myParentCmd As Command
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new object attaches the Handles methods below
    ''' to it and detaches them from the old one; assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents myInteractionEvents As Inventor.InteractionEvents
    ''' <summary>
    ''' These three stay Nothing until SubscribeToEvent picks them, so a command only gets the kinds
    ''' of events it asked for.
    ''' </summary>
    Private WithEvents mySelectEvents As Inventor.SelectEvents
    Private WithEvents myMouseEvents As Inventor.MouseEvents
    Private WithEvents myTriadEvents As Inventor.TriadEvents

    ''' <summary>
    ''' Picks which event source of the running interaction SubscribeToEvent attaches to.
    ''' </summary>
    Public Enum InteractionTypeEnum
        kSelection
        kMouse
        kTriad
    End Enum

    ''' <summary>
    ''' Leaves the parent and the interaction empty; SetParentCmd and StartInteraction fill them.
    ''' </summary>
    Public Sub New()
        myParentCmd = Nothing
        myInteractionEvents = Nothing
    End Sub

    Public Sub SetParentCmd(ByVal parentCmd As Command)
        myParentCmd = parentCmd
    End Sub

    ''' <summary>
    ''' Creates the host's interaction under the command's name and starts it; the caller gets it
    ''' back in interactionEvents.
    ''' </summary>
    Public Sub StartInteraction(ByVal application As Inventor.Application, ByVal name As String, ByRef interactionEvents As Inventor.InteractionEvents)
        ' Each call makes a fresh InteractionEvents from the command manager, and the assignment
        ' attaches OnHelp to it.
        myInteractionEvents = application.CommandManager.CreateInteractionEvents()
        myInteractionEvents.Name = name
        myInteractionEvents.Start()
        ' The caller gets the same reference held in myInteractionEvents, so both act on the
        ' running interaction.
        interactionEvents = myInteractionEvents
    End Sub

    ''' <summary>
    ''' Needs a started interaction, else the field is Nothing and Stop throws. Clearing the field
    ''' detaches OnHelp. The select, mouse and triad fields are left alone, so their handlers stay
    ''' attached until UnsubscribeFromEvents.
    ''' </summary>
    Public Sub StopInteraction()
        myInteractionEvents.Stop()
        myInteractionEvents = Nothing
    End Sub

    ''' <summary>
    ''' Hands back the subscribed events in eventHolder.
    ''' </summary>
    Public Sub SubscribeToEvent(ByVal interactionType As InteractionTypeEnum, ByRef eventHolder As Object)
        ' Needs a started interaction. Assigning the chosen field attaches its handlers.
        ' eventHolder is typed Object, so the caller casts it to the events type it asked for.
        ' Calling again for the same kind replaces the field with the interaction's current
        ' events. A value outside the three leaves eventHolder as it was.
        Select Case interactionType
            Case InteractionTypeEnum.kSelection
                mySelectEvents = myInteractionEvents.SelectEvents
                eventHolder = mySelectEvents
            Case InteractionTypeEnum.kMouse
                myMouseEvents = myInteractionEvents.MouseEvents
                eventHolder = myMouseEvents
            Case InteractionTypeEnum.kTriad
                myTriadEvents = myInteractionEvents.TriadEvents
                eventHolder = myTriadEvents
        End Select
    End Sub

    ''' <summary>
    ''' Clearing the fields detaches all three groups of handlers at once; the interaction itself
    ''' keeps running until StopInteraction.
    ''' </summary>
    Public Sub UnsubscribeFromEvents()
        mySelectEvents = Nothing
        myMouseEvents = Nothing
        myTriadEvents = Nothing
    End Sub

    ''' <summary>
    ''' Both switches act on the running interaction and throw when none was started.
    ''' </summary>
    Public Sub EnableInteraction()
        myInteractionEvents.InteractionDisabled = False
    End Sub

    Public Sub DisableInteraction()
        myInteractionEvents.InteractionDisabled = True
    End Sub

    ''' <summary>
    ''' HandlingCode is passed on by reference, so the value the command sets is what the host sees.
    ''' </summary>
    Private Sub myInteractionEvents_OnHelp(ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myInteractionEvents.OnHelp
        myParentCmd.OnHelp(BeforeOrAfter, Context, HandlingCode)
    End Sub

    ''' <summary>
    ''' The three ByRef arguments go through by reference. A command can therefore swap the entity,
    ''' turn highlighting off or add more entities, and the host sees the change.
    ''' </summary>
    Private Sub mySelectEvents_OnPreSelect(ByRef PreSelectEntity As Object, ByRef DoHighlight As Boolean, ByRef MorePreSelectEntities As Inventor.ObjectCollection, ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles mySelectEvents.OnPreSelect
        myParentCmd.OnPreSelect(PreSelectEntity, DoHighlight, MorePreSelectEntities, SelectionDevice, ModelPosition, ViewPosition, View)
    End Sub

    ''' <summary>
    ''' Forwarded as is; unlike OnPreSelect, none of its arguments can be changed by the command.
    ''' </summary>
    Private Sub mySelectEvents_OnPreSelectMouseMove(ByVal PreSelectEntity As Object, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles mySelectEvents.OnPreSelectMouseMove
        myParentCmd.OnPreSelectMouseMove(PreSelectEntity, ModelPosition, ViewPosition, View)
    End Sub

    Private Sub mySelectEvents_OnStopPreSelect(ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles mySelectEvents.OnStopPreSelect
        myParentCmd.OnStopPreSelect(ModelPosition, ViewPosition, View)
    End Sub

    ''' <summary>
    ''' Selection and unselection hand the command the entities as a host enumerator, together with
    ''' where and how they were picked.
    ''' </summary>
    Private Sub mySelectEvents_OnSelect(ByVal JustSelectedEntities As Inventor.ObjectsEnumerator, ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles mySelectEvents.OnSelect
        myParentCmd.OnSelect(JustSelectedEntities, SelectionDevice, ModelPosition, ViewPosition, View)
    End Sub

    Private Sub mySelectEvents_OnUnSelect(ByVal UnSelectedEntities As Inventor.ObjectsEnumerator, ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles mySelectEvents.OnUnSelect
        myParentCmd.OnUnSelect(UnSelectedEntities, SelectionDevice, ModelPosition, ViewPosition, View)
    End Sub

    ''' <summary>
    ''' The mouse handlers forward button, shift state and positions unchanged; none can send a
    ''' result back to the host.
    ''' </summary>
    Private Sub myMouseEvents_OnMouseUp(ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles myMouseEvents.OnMouseUp
        myParentCmd.OnMouseUp(Button, ShiftKeys, ModelPosition, ViewPosition, View)
    End Sub

    Private Sub myMouseEvents_OnMouseDown(ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles myMouseEvents.OnMouseDown
        myParentCmd.OnMouseDown(Button, ShiftKeys, ModelPosition, ViewPosition, View)
    End Sub

    Private Sub myMouseEvents_OnMouseClick(ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles myMouseEvents.OnMouseClick
        myParentCmd.OnMouseClick(Button, ShiftKeys, ModelPosition, ViewPosition, View)
    End Sub

    Private Sub myMouseEvents_OnMouseDoubleClick(ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles myMouseEvents.OnMouseDoubleClick
        myParentCmd.OnMouseDoubleClick(Button, ShiftKeys, ModelPosition, ViewPosition, View)
    End Sub

    Private Sub myMouseEvents_OnMouseMove(ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View) Handles myMouseEvents.OnMouseMove
        myParentCmd.OnMouseMove(Button, ShiftKeys, ModelPosition, ViewPosition, View)
    End Sub

    ''' <summary>
    ''' Carries no model or view position, so the command's hook gets only the button, shift state
    ''' and view.
    ''' </summary>
    Private Sub myMouseEvents_OnMouseLeave(ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal View As Inventor.View) Handles myMouseEvents.OnMouseLeave
        myParentCmd.OnMouseLeave(Button, ShiftKeys, View)
    End Sub

    ''' <summary>
    ''' Every triad handler passes HandlingCode by reference. A command can, for example, set it to
    ''' kEventCanceled, and that value goes back to the raiser.
    ''' </summary>
    Private Sub myTriadEvents_OnActivate(ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnActivate
        myParentCmd.OnActivate(Context, HandlingCode)
    End Sub

    ''' <summary>
    ''' Start, move and end of a drag each pass the grabbed segment and the triad's coordinate
    ''' system as a Matrix.
    ''' </summary>
    Private Sub myTriadEvents_OnStartMove(ByVal SelectedTriadSegment As Inventor.TriadSegmentEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal CoordinateSystem As Inventor.Matrix, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnStartMove
        myParentCmd.OnStartMove(SelectedTriadSegment, ShiftKeys, CoordinateSystem, Context, HandlingCode)
    End Sub

    Private Sub myTriadEvents_OnMove(ByVal SelectedTriadSegment As Inventor.TriadSegmentEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal CoordinateSystem As Inventor.Matrix, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnMove
        myParentCmd.OnMove(SelectedTriadSegment, ShiftKeys, CoordinateSystem, Context, HandlingCode)
    End Sub

    Private Sub myTriadEvents_OnEndMove(ByVal SelectedTriadSegment As Inventor.TriadSegmentEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal CoordinateSystem As Inventor.Matrix, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnEndMove
        myParentCmd.OnEndMove(SelectedTriadSegment, ShiftKeys, CoordinateSystem, Context, HandlingCode)
    End Sub

    Private Sub myTriadEvents_OnStartSequence(ByVal CoordinateSystem As Inventor.Matrix, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnStartSequence
        myParentCmd.OnStartSequence(CoordinateSystem, Context, HandlingCode)
    End Sub

    ''' <summary>
    ''' OnEndSequence and OnTerminate add the host's Cancelled flag, which goes to the command
    ''' unchanged.
    ''' </summary>
    Private Sub myTriadEvents_OnEndSequence(ByVal Cancelled As Boolean, ByVal CoordinateSystem As Inventor.Matrix, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnEndSequence
        myParentCmd.OnEndSequence(Cancelled, CoordinateSystem, Context, HandlingCode)
    End Sub

    ''' <summary>
    ''' The two toggle events also carry BeforeOrAfter, so the command's hook must check which
    ''' timing it was called for.
    ''' </summary>
    Private Sub myTriadEvents_OnMoveTriadOnlyToggle(ByVal MoveTriadOnly As Boolean, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnMoveTriadOnlyToggle
        myParentCmd.OnMoveTriadOnlyToggle(MoveTriadOnly, BeforeOrAfter, Context, HandlingCode)
    End Sub

    Private Sub myTriadEvents_OnSegmentSelectionChange(ByVal SelectedTriadSegment As Inventor.TriadSegmentEnum, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnSegmentSelectionChange
        myParentCmd.OnSegmentSelectionChange(SelectedTriadSegment, BeforeOrAfter, Context, HandlingCode)
    End Sub

    ''' <summary>
    ''' The last forward. Each event source of this class ends in a same-named hook on the parent
    ''' command, so a new event needs a handler here and a hook there.
    ''' </summary>
    Private Sub myTriadEvents_OnTerminate(ByVal Cancelled As Boolean, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles myTriadEvents.OnTerminate
        myParentCmd.OnTerminate(Cancelled, Context, HandlingCode)
    End Sub
End Class
