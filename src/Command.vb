' Provides the abstract base for add-in commands bound to an Inventor button: executing the button
' stops any running command and calls StartCommand, the help handlers open a help file beside the
' add-in assembly, and the context-menu handler adds escape and forward buttons while a command
' runs. Each run gets a new Interaction from StartInteraction, which StopInteraction releases.
' SubscribeToEvent keeps whichever selection, mouse or triad event object the interaction hands
' back. StopCommand needs a live interaction, because it unsubscribes and stops it before clearing
' the running state. Derived classes supply ExecuteCommand and override the empty event hooks they
' need.
Option Strict Off

Imports System.Runtime.InteropServices
Imports Inventor
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms

Partial MustInherit Class Command
    ''' <summary>
    ''' Helper object that derived commands pass on, as FolderCmd does with Folder; the constructor
    ''' leaves it Nothing, so it has to be assigned before any command executes.
    ''' </summary>
    Protected myBasic As Basic

    Protected myInventor As Inventor.Application
    ''' <summary>
    ''' Its InternalName serves as the interaction's command name and as the help keyword source, so
    ''' it must be set before StartInteraction or any help handler runs.
    ''' </summary>
    Protected myButtonDefinition As Inventor.ButtonDefinition
    ''' <summary>
    ''' Escape and forward buttons are only inserted into the context menu; OnContextMenu reads
    ''' their InternalName, so both must be assigned before a command runs.
    ''' </summary>
    Protected myEscapeButtonDefinition As Inventor.ButtonDefinition
    Protected myForwardButtonDefinition As Inventor.ButtonDefinition
    Protected myInteraction As Interaction
    Protected myInteractionEvents As Inventor.InteractionEvents
    Protected myMouseEvents As Inventor.MouseEvents
    Protected mySelectEvents As Inventor.SelectEvents
    Protected myTriadEvents As Inventor.TriadEvents
    Protected WithEvents myUserInputEvents As Inventor.UserInputEvents

    ''' <summary>
    ''' StopCommand clears it, and OnContextMenu compares it against one internal name to decide
    ''' whether the forward button is offered.
    ''' </summary>
    Protected myCommandName As String
    ''' <summary>
    ''' Guards re-entry: the execute handler stops a running command before starting again, escape
    ''' and forward act only while it is True, and OnContextMenu edits the menu only while it is
    ''' True.
    ''' </summary>
    Protected myCommandIsRunning As Boolean

    Public MustOverride Sub ExecuteCommand()

    ''' <summary>
    ''' FolderCmd reads DescriptionText from this button to name its transaction.
    ''' </summary>
    Public ReadOnly Property ButtonDefinition() As Inventor.ButtonDefinition
        Get
            Return myButtonDefinition
        End Get
    End Property

    ''' <summary>
    ''' Every reference starts as Nothing, so the application, button definitions and helper must be
    ''' assigned before any handler or interaction method is called.
    ''' </summary>
    Public Sub New()
        myBasic = Nothing
        myInventor = Nothing
        myButtonDefinition = Nothing
        myEscapeButtonDefinition = Nothing
        myForwardButtonDefinition = Nothing
        myInteraction = Nothing
        myInteractionEvents = Nothing
        myMouseEvents = Nothing
        mySelectEvents = Nothing
        myTriadEvents = Nothing
        myCommandIsRunning = False
    End Sub

    ''' <summary>
    ''' A running command is stopped first, which unsubscribes and releases its interaction, so the
    ''' next StartCommand does not run on top of the old one.
    ''' </summary>
    Protected Overridable Sub ButtonDefinition_OnExecute(ByVal context As Inventor.NameValueMap)
        If myCommandIsRunning Then
            StopCommand()
        End If

        StartCommand()
    End Sub

    ''' <summary>
    ''' Marks the help request as handled and opens the help file's keyword index at the button's
    ''' display name; the new Control is only the parent argument that ShowHelp requires.
    ''' </summary>
    Protected Overridable Sub ButtonDefinition_OnHelp(ByVal context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
        HandlingCode = HandlingCodeEnum.kEventHandled
        Dim con As System.Windows.Forms.Control = New System.Windows.Forms.Control
        con.Name = myButtonDefinition.InternalName
        Dim help As New System.Windows.Forms.HelpProvider
        ' The help file is found beside the loaded add-in assembly, e.g. an assembly in folder D
        ' gives D\ModDialogFolder.chm.
        Dim myfi As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        help.HelpNamespace = myfi.DirectoryName + "\ModDialogFolder.chm"
        Dim keyword As String = myButtonDefinition.DisplayName
        ' Any failure to open help is swallowed, so a missing help file shows no message and
        ' raises nothing into the event.
        Try
            System.Windows.Forms.Help.ShowHelp(con, _
            help.HelpNamespace, _
            System.Windows.Forms.HelpNavigator.KeywordIndex, _
            keyword)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Escape only ends a running command; when nothing runs it does nothing.
    ''' </summary>
    Protected Overridable Sub EscapeButtonDefinition_OnExecute(ByVal context As Inventor.NameValueMap)
        If myCommandIsRunning Then
            StopCommand()
        End If
    End Sub

    ''' <summary>
    ''' Forward reruns ExecuteCommand on the running command without stopping or restarting its
    ''' interaction.
    ''' </summary>
    Protected Overridable Sub ForwardButtonDefinition_OnExecute(ByVal context As Inventor.NameValueMap)
        If myCommandIsRunning Then
            ExecuteCommand()
        End If
    End Sub

    ''' <summary>
    ''' Each call creates a new Interaction, links it back to this command, and starts it under the
    ''' button's internal name; failures are shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub StartInteraction()
        Try
            myInteraction = New Interaction()
            myInteraction.SetParentCmd(Me)
            Dim cmdName As String = myButtonDefinition.InternalName
            myInteraction.StartInteraction(myInventor, cmdName, myInteractionEvents)

        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Requires an earlier StartInteraction, since myInteraction is used without a Nothing check;
    ''' clearing both references makes the next start begin from a new object.
    ''' </summary>
    Public Sub StopInteraction()
        myInteraction.StopInteraction()
        myInteraction = Nothing
        myInteractionEvents = Nothing
    End Sub

    ''' <summary>
    ''' Unsubscribing has to come before StopInteraction, because UnsubscribeFromEvents goes through
    ''' myInteraction, which StopInteraction sets to Nothing.
    ''' </summary>
    Public Overridable Sub StopCommand()
        Try
            ' Stop interaction.
            UnsubscribeFromEvents()
            StopInteraction()

            ' Reset the command button to unselected.
            myButtonDefinition.Pressed = False
            myCommandName = ""
            myCommandIsRunning = False
        Catch ex As Exception
            MessageBox.Show(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The interaction fills oEventHolder for the requested type; a Nothing result leaves all three
    ''' event fields as they were, and the checks are independent, so an object is stored in each
    ''' field whose type it matches.
    ''' </summary>
    Public Sub SubscribeToEvent(ByVal interactionType As Interaction.InteractionTypeEnum)
        ' Set a reference to the proper event.
        Dim oEventHolder As Object = Nothing
        myInteraction.SubscribeToEvent(interactionType, oEventHolder)

        If Not oEventHolder Is Nothing Then
            If TypeOf oEventHolder Is SelectEvents Then
                mySelectEvents = TryCast(oEventHolder, SelectEvents)
            End If
            If TypeOf oEventHolder Is MouseEvents Then
                myMouseEvents = TryCast(oEventHolder, MouseEvents)
            End If
            If TypeOf oEventHolder Is TriadEvents Then
                myTriadEvents = TryCast(oEventHolder, TriadEvents)
            End If
        End If
    End Sub

    ''' <summary>
    ''' All three event fields are cleared whatever was subscribed; myInteraction must still be set
    ''' at this point.
    ''' </summary>
    Public Sub UnsubscribeFromEvents()
        ' Unsubscribe from selected events.
        myInteraction.UnsubscribeFromEvents()

        mySelectEvents = Nothing
        myMouseEvents = Nothing
        myTriadEvents = Nothing
    End Sub

    Public Overridable Sub EnableInteraction()
        myInteraction.EnableInteraction()
    End Sub

    Public Overridable Sub DisableInteraction()
        myInteraction.DisableInteraction()
    End Sub

    ''' <summary>
    ''' Passes this command's Inventor application to the change request, so callers only supply the
    ''' definition and the document.
    ''' </summary>
    Public Sub ExecuteChangeRequest(ByVal oChangeRequest As ChangeRequest, ByVal oChangeDefinition As Object, ByVal oDoc As Inventor._Document)
        oChangeRequest.Execute(myInventor, oChangeDefinition, oDoc)
    End Sub

#Region "Events"

    Public Overridable Sub OnHelp(ByVal beforeOrAfter As Inventor.EventTimingEnum, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventHandled
        Dim con As System.Windows.Forms.Control = New System.Windows.Forms.Control
        Dim internalName As String = myButtonDefinition.InternalName
        ' Only the one listed internal name gets a fixed keyword; for any other command con.Name
        ' stays as the new Control had it, and that value is passed to ShowHelp as the keyword.
        Select Case internalName
            Case "NORVALIO:ModDialogFolder:ModDialogFolderCmd"
                con.Name = "Dialog Verzeichnis ändern"

            Case Else

        End Select

        Dim help As New System.Windows.Forms.HelpProvider
        Dim myfi As New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        help.HelpNamespace = myfi.DirectoryName + "\ModDialogFolder.chm"

        Try
            System.Windows.Forms.Help.ShowHelp(con, _
             help.HelpNamespace, _
             System.Windows.Forms.HelpNavigator.KeywordIndex, _
           con.Name)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The default turns off preselection highlighting, so nothing highlights under the cursor
    ''' unless a subclass overrides this.
    ''' </summary>
    Public Overridable Sub OnPreSelect(ByVal preSelectEntity As Object, ByRef doHighlight As Boolean, ByVal morePreSelectEntities As Inventor.ObjectCollection, ByVal selectionDevice As Inventor.SelectionDeviceEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)
        doHighlight = False
    End Sub

    ''' <summary>
    ''' This hook and the selection and mouse hooks after it are empty defaults; a subclass
    ''' overrides only those it needs.
    ''' </summary>
    Public Overridable Sub OnPreSelectMouseMove(ByVal preSelectEntity As Object, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnStopPreSelect(ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnSelect(ByVal justSelectedEntities As Inventor.ObjectsEnumerator, ByVal selectionDevice As Inventor.SelectionDeviceEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnUnSelect(ByVal unSelectedEntities As Inventor.ObjectsEnumerator, ByVal selectionDevice As Inventor.SelectionDeviceEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnMouseUp(ByVal buttonType As Inventor.MouseButtonEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnMouseDown(ByVal buttonType As Inventor.MouseButtonEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnMouseClick(ByVal buttonType As Inventor.MouseButtonEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnMouseDoubleClick(ByVal buttonType As Inventor.MouseButtonEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnMouseMove(ByVal buttonType As Inventor.MouseButtonEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal modelPosition As Inventor.Point, ByVal viewPosition As Inventor.Point2d, ByVal view As Inventor.View)

    End Sub

    Public Overridable Sub OnMouseLeave(ByVal buttonType As Inventor.MouseButtonEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal view As Inventor.View)

    End Sub

    ''' <summary>
    ''' This and the triad hooks below report the event as not handled, leaving Inventor to do its
    ''' own processing unless a subclass changes handlingCode.
    ''' </summary>
    Public Overridable Sub OnActivate(ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnEndMove(ByVal selectedTriadSegment As Inventor.TriadSegmentEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal coordinateSystem As Inventor.Matrix, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnMove(ByVal selectedTriadSegment As Inventor.TriadSegmentEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal coordinateSystem As Inventor.Matrix, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnEndSequence(ByVal cancelled As Boolean, ByVal coordinateSystem As Inventor.Matrix, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnStartSequence(ByVal coordinateSystem As Inventor.Matrix, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnMoveTriadOnlyToggle(ByVal moveTriadOnly As Boolean, ByVal beforeOrAfter As Inventor.EventTimingEnum, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnStartMove(ByVal selectedTriadSegment As Inventor.TriadSegmentEnum, ByVal shiftKeys As Inventor.ShiftStateEnum, ByVal coordinateSystem As Inventor.Matrix, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnTerminate(ByVal cancelled As Boolean, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    Public Overridable Sub OnSegmentSelectionChange(ByVal selectedTriadSegment As Inventor.TriadSegmentEnum, ByVal beforeOrAfter As Inventor.EventTimingEnum, ByVal context As Inventor.NameValueMap, ByRef handlingCode As Inventor.HandlingCodeEnum)
        handlingCode = HandlingCodeEnum.kEventNotHandled
    End Sub

    ' Replace the standard userinput shortcut menu.
    Public Overridable Sub OnContextMenu(ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal AdditionalInfo As Inventor.NameValueMap, ByVal CommandBar As Inventor.CommandBar)
        ' Acts only on the temporary command-list context menu while a command runs; the scan
        ' finds buttons already present, so opening the menu again does not add them twice.
        If CommandBar.InternalName = "temporary_context_menu_commandlist1" And myCommandIsRunning Then
            Dim oCBControl As CommandBarControl
            Dim bEscapeAleadyThere As Boolean = False
            Dim bForwardAleadyThere As Boolean = False
            For Each oCBControl In CommandBar.Controls
                If oCBControl.InternalName = myEscapeButtonDefinition.InternalName Then
                    bEscapeAleadyThere = True
                ElseIf oCBControl.InternalName = myForwardButtonDefinition.InternalName Then
                    bForwardAleadyThere = True
                End If
            Next

            If bEscapeAleadyThere = False Then
                ' Inserted at index 1; the forward button, if added next, also goes to index 1.
                CommandBar.Controls.AddButton(myEscapeButtonDefinition, 1)
            End If
            If bForwardAleadyThere = False Then
                ' Forward is offered only when the running command's name equals this one internal
                ' name.
                If myCommandName = "Telmelor:TelmelorToolbox:Symbol_KlebeklasseCmd" Then
                    CommandBar.Controls.AddButton(myForwardButtonDefinition, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty hooks for command activation and termination notifications, left for subclasses.
    ''' </summary>
    Public Overridable Sub OnTerminateCommand(ByVal CommandName As String, _
                                              ByVal Context As Inventor.NameValueMap)
    End Sub

    Public Overridable Sub OnActivateCommand(ByVal CommandName As String, _
                                             ByVal Context As Inventor.NameValueMap)
    End Sub
#End Region

End Class
