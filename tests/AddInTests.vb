''' <summary>
''' The add-in's jobs, through Activate on the stand-in host.
''' </summary>
Public Class AddInTests
    ''' <summary>
    ''' The add-in's panel internal name. The tests find the panel by its position and then compare
    ''' against this name, so both where the panel sits and what it is called are checked.
    ''' </summary>
    Private Const PanelName As String = "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel"
    Private Const FolderCmdName As String = "NORVALIO:ModDialogFolder:ModDialogFolderCmd"
    Private Const OpenDlgCmdName As String = "NORVALIO:ModDialogFolder:ModOpenDlgCmd"

    ''' <summary>
    ''' Walks from ribbon to tab to panel collection, taking each ribbon and tab by its internal
    ''' name.
    ''' </summary>
    Private Shared Function Panels(ByVal host As TestHost, ByVal ribbon As String, ByVal tab As String) As Inventor.RibbonPanels
        Return host.Application.UserInterfaceManager.Ribbons(ribbon).RibbonTabs(tab).RibbonPanels
    End Function

    <Fact>
    Public Sub Load_PutsTheFolderButtonOnFourPanels_OnceAfterReadyAndReset()
        Dim host As New TestHost
        ' A ribbon reset is raised after load. The Assert.Single below then fails if the reset
        ' made the add-in add its button a second time.
        host.Application.UserInterfaceManager.UserInterfaceEvents.ResetRibbonInterface()
        For Each place As String() In {({"Part", "id_TabModel"}), ({"Part", "id_TabSheetMetal"}), ({"Assembly", "id_TabAssemble"}), ({"Drawing", "id_TabPlaceViews"})}
            ' Each of these tabs already holds the built-in id_PanelP_ShowPanels panel from the
            ' RibbonTab constructor. Reading position 1 therefore checks where the add-in's panel
            ' was placed relative to it.
            Dim panel As Inventor.RibbonPanel = Panels(host, place(0), place(1))(1)
            Assert.Equal(PanelName, panel.InternalName)
            Assert.Equal("{a4781f18-279d-4413-8fab-e3774d6d17bc}", panel.ClientId)
            Assert.Equal(FolderCmdName, Assert.Single(panel.CommandControls.Cast(Of Inventor.CommandControl)).InternalName)
        Next
        ' The flat-pattern tab keeps only its built-in panel after load. The next test shows the
        ' panel arrives there only through an environment or document change.
        Assert.Equal(1, Panels(host, "Part", "id_TabFlatPattern").Count)
        ' Loading the add-in must not disable the host's own Open command.
        Assert.True(host.Application.CommandManager.ControlDefinitions("AppFileOpenCmd").Enabled)
    End Sub

    <Fact>
    Public Sub Panel_FollowsTheEnvironmentAndTheDocumentChange()
        Dim host As New TestHost
        ' ChangeEnvironment raises OnEnvironmentChange before and after the switch, which is the
        ' first route to the flat-pattern panel.
        host.Application.UserInterfaceManager.ChangeEnvironment("PMxPartFlatPatternEditEnvironment")
        Assert.Equal(PanelName, Panels(host, "Part", "id_TabFlatPattern")(1).InternalName)

        ' A fresh host is used so the second route is tested alone. Setting ActiveEnvironment
        ' directly raises no event, so only DocumentChange can add the panel here.
        host = New TestHost
        host.Application.UserInterfaceManager.ActiveEnvironment = New Inventor.Environment("PMxPartFlatPatternEditEnvironment")
        host.Application.ApplicationEvents.DocumentChange(host.Application.Documents.Add(Inventor.DocumentTypeEnum.kPartDocumentObject))
        Assert.Equal(PanelName, Panels(host, "Part", "id_TabFlatPattern")(1).InternalName)
    End Sub

    <Fact>
    Public Sub FolderButton_SetsTheDialogFolder_AndAnUnsavedDocumentKeepsIt()
        Dim host As New TestHost("/workspace")
        host.Run(FolderCmdName)
        ' Running the Open command with an empty typed name leaves the dialog without a file. The
        ' output is only searched for the folder the dialog started in.
        Assert.Contains("Ordner: /workspace" & vbLf, host.Run("AppFileOpenCmd", ""))

        Dim part As String = TestHost.NewFile("Teil1.ipt")
        host.Application.Documents.Open(part, True)
        host.Run(FolderCmdName)
        Assert.Contains("Ordner: " & IO.Path.GetDirectoryName(part) & vbLf, host.Run("AppFileOpenCmd", ""))
        ' The folder command must leave user interaction enabled again when it finishes.
        Assert.False(host.Application.UserInterfaceManager.UserInteractionDisabled)

        ' Documents.Add gives an unsaved document with no folder. The folder command then shows
        ' exactly one message box, and the previously set folder stays in force.
        host.Application.Documents.Add(Inventor.DocumentTypeEnum.kPartDocumentObject)
        Using boxes As New MessageBoxes
            host.Run(FolderCmdName)
            Assert.Equal({"Bitte Speichern Sie zuerst das aktive Dokument"}, boxes.Texts)
        End Using
        Assert.Contains("Ordner: " & IO.Path.GetDirectoryName(part) & vbLf, host.Run("AppFileOpenCmd", ""))
    End Sub

    <Fact>
    Public Sub OpenCommand_ShowsTheModifiedDialog_AndOpensTheChosenFile()
        Dim host As New TestHost
        Dim assembly As String = TestHost.NewFile("Baugruppe1.iam")
        Dim output As String = host.Run("AppFileOpenCmd", assembly, assembly)
        Assert.StartsWith("Öffnen (modifiziert)" & vbLf, output)
        Assert.Contains("Filter: Autodesk Inventor-Dateien (*.iam;*.ipt;*.ipn;*.dwg;*.idw;*.ide)|", output)
        ' Exactly one document is open, and its type follows the .iam extension of the chosen
        ' file.
        Dim opened As Inventor.Document = Assert.Single(host.Application.Documents.Cast(Of Inventor.Document))
        Assert.IsType(Of Inventor.AssemblyDocument)(opened)
        Assert.Equal(assembly, host.Application.ActiveDocument.FullDocumentName)

        ' An empty choice opens nothing, so the count stays at one.
        host.Run("AppFileOpenCmd", "", assembly)
        Assert.Equal(1, host.Application.Documents.Count)

        Using boxes As New MessageBoxes
            ' A path that does not exist yields one message box naming it, and no document is
            ' added.
            host.Run("AppFileOpenCmd", "/nirgends/Teil9.ipt")
            Assert.Contains("/nirgends/Teil9.ipt", Assert.Single(boxes.Texts))
        End Using
        Assert.Equal(1, host.Application.Documents.Count)
    End Sub

    <Fact>
    Public Sub OtherFileDialogs_AreCancelled_UntilDeactivate()
        Dim host As New TestHost
        Dim part As String = TestHost.NewFile("Teil1.ipt")
        Dim dialog As Inventor.FileDialog = Nothing
        host.Application.CreateFileDialog(dialog)
        dialog.DialogTitle = "Öffnen"
        ' While the add-in is active, a file dialog created by other code comes back empty even
        ' though a file was typed in.
        Assert.Equal("", TestHost.Typed(AddressOf dialog.ShowOpen, part))
        Assert.Equal("", dialog.FileName)

        ' After Deactivate, the Open command is enabled again, other dialogs work normally, and
        ' Open shows the unmodified dialog.
        host.AddIn.Deactivate()
        Assert.True(host.Application.CommandManager.ControlDefinitions("AppFileOpenCmd").Enabled)
        TestHost.Typed(AddressOf dialog.ShowOpen, part)
        Assert.Equal(part, dialog.FileName)
        Assert.DoesNotContain("Öffnen (modifiziert)", host.Run("AppFileOpenCmd", part))
        Assert.Equal(part, host.Application.ActiveDocument.FullDocumentName)
    End Sub

    <Fact>
    Public Sub OwnOpenCommand_RunsWithEscapeAtTheTopOfTheMenu_UntilEscaped()
        Dim host As New TestHost
        Dim menu As New Inventor.CommandBar("temporary_context_menu_commandlist1")
        ' The menu starts with the folder button. A context menu raised while no interaction runs
        ' must leave it unchanged, so the count stays at one.
        menu.Controls.AddButton(host.Application.CommandManager.ControlDefinitions(FolderCmdName))
        host.Application.UserInputEvents.ContextMenu(menu)
        Assert.Equal(1, menu.Controls.Count)

        Dim button As Inventor.ButtonDefinition = host.Application.CommandManager.ControlDefinitions(OpenDlgCmdName)
        Assert.Contains("Öffnen (modifiziert)", host.Run(OpenDlgCmdName, ""))
        Dim firstInteraction As Inventor.InteractionEvents = host.Application.CommandManager.ActiveInteractionEvents
        Assert.True(button.Pressed)
        Assert.Equal(OpenDlgCmdName, firstInteraction.Name)
        ' The context menu is raised twice on purpose. The assertion below then proves the Escape
        ' entry is added once, at the top, and not duplicated.
        host.Application.UserInputEvents.ContextMenu(menu)
        host.Application.UserInputEvents.ContextMenu(menu)
        Assert.Equal({OpenDlgCmdName & "_Escape", FolderCmdName}, menu.Controls.Cast(Of Inventor.CommandBarControl).Select(Function(c) c.InternalName))

        ' Running the command again while it is pressed keeps it pressed but starts a new
        ' interaction in place of the first.
        host.Run(OpenDlgCmdName, "")
        Assert.True(button.Pressed)
        Assert.NotNull(host.Application.CommandManager.ActiveInteractionEvents)
        Assert.NotSame(firstInteraction, host.Application.CommandManager.ActiveInteractionEvents)

        ' The Escape entry releases the button and stops the interaction, which clears
        ' ActiveInteractionEvents.
        host.Run(OpenDlgCmdName & "_Escape")
        Assert.False(button.Pressed)
        Assert.Null(host.Application.CommandManager.ActiveInteractionEvents)
    End Sub

    <Fact>
    Public Sub Interaction_RoutesHelpAndSubscribedSelectEventsToTheRunningCommand()
        Dim application As New Inventor.Application("/workspace")
        ' The command is built directly on an Application, without TestHost, so only its own
        ' interaction handling is exercised.
        Dim command As New Global.ModDialogFolder.ModOpenDlgCmd
        command.CreateButtonDefinition(New Global.ModDialogFolder.Basic(application, "{id}"), "Öffnen (modifiziert)", OpenDlgCmdName, "Öffnen (modifiziert)", "")
        TestHost.Typed(AddressOf command.ButtonDefinition.Execute, "")
        Dim interaction As Inventor.InteractionEvents = application.CommandManager.ActiveInteractionEvents

        Assert.Equal(Inventor.HandlingCodeEnum.kEventHandled, interaction.Help())
        command.SubscribeToEvent(Global.ModDialogFolder.Interaction.InteractionTypeEnum.kSelection)
        ' With selection subscribed, the command's pre-select handler refuses highlighting. After
        ' unsubscribing, the stub's default of True comes back.
        Assert.False(interaction.SelectEvents.PreSelect(New Object))
        command.UnsubscribeFromEvents()
        Assert.True(interaction.SelectEvents.PreSelect(New Object))
    End Sub

    Private Class RecordingRequest
        Inherits Global.ModDialogFolder.ChangeRequest
        Public Document As Inventor.Document

        ''' <summary>
        ''' Records the document it was given and reports failure, so the test can see that the
        ''' request ran and that the failure flag travels back.
        ''' </summary>
        Public Overrides Sub OnExecute(oDocument As Inventor.Document, oContext As Inventor.NameValueMap, ByRef bSucceeded As Boolean)
            Document = oDocument
            bSucceeded = False
        End Sub
    End Class

    <Fact>
    Public Sub ChangeRequest_RunsOnTheDocument_AndTheProcessorsTerminateEndsIt()
        Dim application As New Inventor.Application("/workspace")
        Dim command As New Global.ModDialogFolder.FolderCmd
        command.CreateButtonDefinition(New Global.ModDialogFolder.Basic(application, "{id}"), "Dialog Verzeichnis ändern", FolderCmdName, "", "")
        Dim document As Inventor.Document = application.Documents.Add(Inventor.DocumentTypeEnum.kPartDocumentObject)
        Dim request As New RecordingRequest

        command.ExecuteChangeRequest(request, New Inventor.ChangeDefinition, document)

        Assert.Same(document, request.Document)
        ' The private processor field is read by reflection. It is Nothing afterwards because the
        ' stub processor raises OnTerminate straight after OnExecute, and that terminate is what
        ' ends the request.
        Assert.Null(GetType(Global.ModDialogFolder.ChangeRequest).GetField("myChangeProcessor", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(request))

        Dim processor As New Global.ModDialogFolder.ChangeProcessor
        processor.SetParentRequest(request)
        Dim succeeded As Boolean = True
        ' The handler is called directly on a processor tied to the request. succeeded turning
        ' False shows that the handler forwards to the request's OnExecute and passes its result
        ' back through the ByRef argument.
        processor.ChangeProcessorEvents_OnExecute(document, New Inventor.NameValueMap, succeeded)
        Assert.False(succeeded)
    End Sub
End Class
