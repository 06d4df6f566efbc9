''' <summary>
''' The part of Command that joins it to the host: its buttons, its start and the host's user
''' input events.
''' </summary>
Partial Class Command

    ''' <summary>
    ''' Gives the command its Basic and the application, creates its button, escape button and
    ''' forward button under the add-in's client id, and attaches their events and the host's user
    ''' input events.
    ''' </summary>
    Public Sub CreateButtonDefinition(ByVal oBasic As Basic, ByVal sDisplayName As String, ByVal sInternalName As String, ByVal sDescriptionText As String, ByVal sToolTipText As String)
        myBasic = oBasic
        myInventor = oBasic.InventorApplication
        Dim oControlDefinitions As Inventor.ControlDefinitions = myInventor.CommandManager.ControlDefinitions

        myButtonDefinition = oControlDefinitions.AddButtonDefinition(sDisplayName, sInternalName, Inventor.CommandTypesEnum.kNonShapeEditCmdType, oBasic.ClientId, sDescriptionText, sToolTipText)
        AddHandler myButtonDefinition.OnExecute, AddressOf ButtonDefinition_OnExecute
        AddHandler myButtonDefinition.OnHelp, AddressOf ButtonDefinition_OnHelp

        myEscapeButtonDefinition = oControlDefinitions.AddButtonDefinition("Abbrechen", sInternalName & "_Escape", Inventor.CommandTypesEnum.kNonShapeEditCmdType, oBasic.ClientId, "Befehl abbrechen", "Abbrechen")
        AddHandler myEscapeButtonDefinition.OnExecute, AddressOf EscapeButtonDefinition_OnExecute

        myForwardButtonDefinition = oControlDefinitions.AddButtonDefinition("Weiter", sInternalName & "_Forward", Inventor.CommandTypesEnum.kNonShapeEditCmdType, oBasic.ClientId, "Befehl fortsetzen", "Weiter")
        AddHandler myForwardButtonDefinition.OnExecute, AddressOf ForwardButtonDefinition_OnExecute

        myUserInputEvents = myInventor.UserInputEvents
    End Sub

    ''' <summary>
    ''' Sets the command running with its button pressed, starts the interaction, then runs the
    ''' command's work.
    ''' </summary>
    Public Sub StartCommand()
        myCommandIsRunning = True
        myCommandName = myButtonDefinition.InternalName
        myButtonDefinition.Pressed = True
        StartInteraction()
        ExecuteCommand()
    End Sub

    Private Sub myUserInputEvents_OnContextMenu(ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal AdditionalInfo As Inventor.NameValueMap, ByVal CommandBar As Inventor.CommandBar) Handles myUserInputEvents.OnContextMenu
        OnContextMenu(SelectionDevice, AdditionalInfo, CommandBar)
    End Sub

    Private Sub myUserInputEvents_OnActivateCommand(ByVal CommandName As String, ByVal Context As Inventor.NameValueMap) Handles myUserInputEvents.OnActivateCommand
        OnActivateCommand(CommandName, Context)
    End Sub

    Private Sub myUserInputEvents_OnTerminateCommand(ByVal CommandName As String, ByVal Context As Inventor.NameValueMap) Handles myUserInputEvents.OnTerminateCommand
        OnTerminateCommand(CommandName, Context)
    End Sub
End Class
