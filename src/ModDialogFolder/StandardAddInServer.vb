Imports Inventor
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace ModDialogFolder
    ''' <summary>
    ''' The GUID identifies this add-in's COM class. AddInClientID reads it back to build the client
    ''' id that owns the custom ribbon panels, so the two always match.
    ''' </summary>
    <GuidAttribute("a4781f18-279d-4413-8fab-e3774d6d17bc"), ProgIdAttribute("ModDialogFolder.StandardAddInServer")>
    Public Class StandardAddInServer
        Inherits System.Object
        Implements Inventor.ApplicationAddInServer
        ' Declare member variables related to the interface implementation.
        Private myInventor As Inventor.Application = Nothing
        Private myBasic As Basic = Nothing
        Private myFolderCmd As FolderCmd = Nothing
        Private myModOpenDlgCmd As ModOpenDlgCmd = Nothing

        Private myAddInCLSIDString As String
        Private myUserInterfaceEvents As UserInterfaceEvents
        Private myInventorEvents As ApplicationEvents
        Private myTransactionEvents As TransactionEvents
        Private myUserInputEvents As UserInputEvents
        Private myFileUIEvents As FileUIEvents
        Private MySettings As String(,)


#Region "ApplicationAddInServer Members"

        ' This method is called by Inventor when it loads the addin.
        ' The AddInSiteObject provides access to the Inventor Application object.
        ' The FirstTime flag indicates if the addin is loaded for the first time.
        Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate
            ' Initialize AddIn members.
            myInventor = addInSiteObject.Application
            Try
                ' Keeps the built-in open command enabled: a disabled command never starts, so
                ' OnActivateCommand could not show the replacement dialog in its place. Its own
                ' dialog is cancelled in FileUIEvents_OnFileOpenDialog. The Try lets activation
                ' continue if the control definition cannot be found.
                myInventor.CommandManager.ControlDefinitions.Item("AppFileOpenCmd").Enabled = True
            Catch ex As Exception
            End Try
            ' Created once per activation and handed to every ModOpenDialog built in
            ' OnActivateCommand.
            myBasic = New Basic(myInventor, AddInClientID())

            ' Initialize AddIn members.
            g_inventorApplication = myInventor

            ' Initialize AddIn members.
            myAddInCLSIDString = AddInClientID()


            ' Connect to the internal user interface events.
            myUserInterfaceEvents = myInventor.UserInterfaceManager.UserInterfaceEvents
            ' Each AddHandler here must be matched by a RemoveHandler with the same AddressOf
            ' target in Deactivate to detach it.
            AddHandler myUserInterfaceEvents.OnResetRibbonInterface, AddressOf UserInterfaceEvents_OnResetRibbonInterface
            AddHandler myUserInterfaceEvents.OnEnvironmentChange, AddressOf UserInterfaceEvents_OnEnvironmentChange

            ' Connect to the various application and document events.
            myInventorEvents = myInventor.ApplicationEvents
            ' The new, open and save handlers are empty, so HandlingCode is left unchanged and
            ' Inventor proceeds normally.
            AddHandler myInventorEvents.OnNewDocument, AddressOf InventorEvents_OnNewDocument
            AddHandler myInventorEvents.OnOpenDocument, AddressOf InventorEvents_OnOpenDocument
            AddHandler myInventorEvents.OnSaveDocument, AddressOf InventorEvents_OnSaveDocument
            AddHandler myInventorEvents.OnDocumentChange, AddressOf InventorEvents_OnDocumentChange

            ' On first load the ribbon may not be complete yet. OnReady runs the panel creation
            ' again once Inventor reports it is ready.
            AddHandler myInventorEvents.OnReady, AddressOf InventorEvents_OnReady

            myUserInputEvents = myInventor.UserInputEvents
            AddHandler myUserInputEvents.OnActivateCommand, AddressOf UserInputEvents_OnActivateCommand
            AddHandler myUserInputEvents.OnDblClick, AddressOf UserInputEvents_OnDblClick

            myFileUIEvents = myInventor.FileManager.UserInterfaceEvents
            ' Every file-open dialog now goes through FileUIEvents_OnFileOpenDialog, which cancels
            ' all but one.
            AddHandler myFileUIEvents.OnFileOpenDialog, AddressOf FileUIEvents_OnFileOpenDialog

            ' The commands and their button definitions, which the ribbon panels show.
            myFolderCmd = New FolderCmd
            myFolderCmd.CreateButtonDefinition(myBasic, "Dialog Verzeichnis ändern", "NORVALIO:ModDialogFolder:ModDialogFolderCmd", "Verzeichnis des Öffnen-Dialogs ändern", "Setzt das Startverzeichnis des Öffnen-Dialogs auf den Ordner des aktiven Dokuments")
            myModOpenDlgCmd = New ModOpenDlgCmd
            myModOpenDlgCmd.CreateButtonDefinition(myBasic, "Öffnen (modifiziert)", "NORVALIO:ModDialogFolder:ModOpenDlgCmd", "Öffnen (modifiziert)", "Öffnet ein Dokument im modifizierten Öffnen-Dialog")

            ' If this is the first time the addin has loaded then set up the 
            ' new user interface elements.
            CreateOrUpdateRibbonUserInterface()

        End Sub

        ' This method is called by Inventor when the AddIn is unloaded.
        ' The AddIn will be unloaded either manually by the user or
        ' when the Inventor session is terminated.
        Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate

            ' The built-in open command stays enabled once the add-in is unloaded.
            myInventor.CommandManager.ControlDefinitions.Item("AppFileOpenCmd").Enabled = True
            ' The TransactionEvents object must be deleted before shutdown
            myTransactionEvents = Nothing

            ' Disconnect from the user interface events
            RemoveHandler myUserInterfaceEvents.OnResetRibbonInterface, AddressOf UserInterfaceEvents_OnResetRibbonInterface
            RemoveHandler myUserInterfaceEvents.OnEnvironmentChange, AddressOf UserInterfaceEvents_OnEnvironmentChange
            myUserInterfaceEvents = Nothing ' Release object

            ' Disconnect from the various application events
            RemoveHandler myInventorEvents.OnNewDocument, AddressOf InventorEvents_OnNewDocument
            RemoveHandler myInventorEvents.OnOpenDocument, AddressOf InventorEvents_OnOpenDocument
            RemoveHandler myInventorEvents.OnSaveDocument, AddressOf InventorEvents_OnSaveDocument
            RemoveHandler myInventorEvents.OnDocumentChange, AddressOf InventorEvents_OnDocumentChange
            RemoveHandler myInventorEvents.OnReady, AddressOf InventorEvents_OnReady
            myInventorEvents = Nothing ' Release object

            ' Disconnect from the user input and file dialog events
            RemoveHandler myUserInputEvents.OnActivateCommand, AddressOf UserInputEvents_OnActivateCommand
            RemoveHandler myUserInputEvents.OnDblClick, AddressOf UserInputEvents_OnDblClick
            myUserInputEvents = Nothing ' Release object
            RemoveHandler myFileUIEvents.OnFileOpenDialog, AddressOf FileUIEvents_OnFileOpenDialog
            myFileUIEvents = Nothing ' Release object

            ' Release object.
            myInventor = Nothing

            ' Release other objects.

            myBasic = Nothing

            ' Release object.
            myInventor = Nothing

        End Sub

        ' This property allows you to define the name space for your 
        ' custom WorkspaceControl.
        ' The default is to just return NULL
        Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
            Get
                ' Nothing means the add-in exposes no automation API to other clients.
                Return Nothing
            End Get
        End Property

        ' Note:this method is now obsolete, you should use the 
        ' ControlDefinition functionality for implementing commands.
        Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand
        End Sub


#End Region

#Region "User Input Events"


        ' Called before an internal Inventor command is launched
        Sub UserInputEvents_OnActivateCommand(ByVal CommandName As String, ByVal Context As Inventor.NameValueMap)

            Try

                ' Only the built-in open command is replaced. All other commands pass through
                ' untouched, and any exception from the dialog is swallowed here.
                If CommandName = "AppFileOpenCmd" Then
                    Dim ModDialog As New ModOpenDialog(myBasic)
                    ModDialog.Execute()


                End If

            Catch ex As Exception
            End Try
        End Sub

        Sub UserInputEvents_OnDblClick(ByVal SelectedEntities As Inventor.ObjectsEnumerator, ByVal SelectionDevice As Inventor.SelectionDeviceEnum, ByVal Button As Inventor.MouseButtonEnum, ByVal ShiftKeys As Inventor.ShiftStateEnum, ByVal ModelPosition As Inventor.Point, ByVal ViewPosition As Inventor.Point2d, ByVal View As Inventor.View, ByVal AdditionalInfo As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)

        End Sub

#End Region

#Region "User Interface Events"

        ' This event is triggered when the environment changes.  This 
        ' allows you to add/remove your custom command bars or tabs.
        Sub UserInterfaceEvents_OnEnvironmentChange(ByVal Environment As Inventor.Environment, ByVal EnvironmentState As Inventor.EnvironmentStateEnum, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)

            ' Both the before and after notifications arrive. Panels are only touched after the
            ' switch, when the target ribbon is the current one.
            If BeforeOrAfter = EventTimingEnum.kAfter Then
                Dim oUIManager As UserInterfaceManager = myInventor.UserInterfaceManager
                If oUIManager.InterfaceStyle = InterfaceStyleEnum.kRibbonInterface Then
                    Dim oRibbons As Ribbons = oUIManager.Ribbons
                    ' Drawing is not listed, so entering a drawing environment adds nothing here.
                    ' That panel comes from CreateOrUpdateRibbonUserInterface.
                    Select Case Environment.InternalName

                        ' Part editing and plain part use the same Part ribbon and model tab, so
                        ' both cases act on the same panel collection.
                        Case "PMxPartEditEnvironment"
                            Dim oPart As Ribbon = oRibbons.Item("Part")
                            Dim oTabs As RibbonTabs = oPart.RibbonTabs
                            Dim oTab As RibbonTab = oTabs.Item("id_TabModel")
                            Dim PPanels As RibbonPanels = oTab.RibbonPanels

                            Dim RibbonPanel As RibbonPanel

                            ' Add panel
                            Try
                                ' The panel is inserted before the panel named
                                ' id_PanelP_ShowPanels. If Add throws, the panel is looked up by
                                ' the same internal name, so a repeated environment change reuses
                                ' the existing one. Both strings must stay identical.
                                RibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                            Catch ex As Exception
                                RibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                            End Try
                        Case "PMxPartEnvironment"
                            Dim oPart As Ribbon = oRibbons.Item("Part")
                            Dim oTabs As RibbonTabs = oPart.RibbonTabs
                            Dim oTab As RibbonTab = oTabs.Item("id_TabModel")
                            Dim PPanels As RibbonPanels = oTab.RibbonPanels

                            Dim RibbonPanel As RibbonPanel

                            ' Add panel
                            Try
                                RibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                            Catch ex As Exception
                                RibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                            End Try
                        Case "AMxAssemblyEnvironment"
                            Dim oAssembly As Ribbon = oRibbons.Item("Assembly")
                            Dim oTabs As RibbonTabs = oAssembly.RibbonTabs
                            Dim oTab As RibbonTab = oTabs.Item("id_TabAssemble")

                            Dim RibbonPanel As RibbonPanel

                            Dim PPanels As RibbonPanels = oTab.RibbonPanels
                            ' Add panel
                            Try
                                RibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                            Catch ex As Exception
                                RibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                            End Try
                        ' Sheet metal uses the Part ribbon with its own tab, so the panel is added
                        ' there separately.
                        Case "MBxSheetMetalEnvironment"

                            Dim oPart As Ribbon = oRibbons.Item("Part")
                            Dim oTabs As RibbonTabs = oPart.RibbonTabs
                            Dim oTab As RibbonTab = oTabs.Item("id_TabSheetMetal")
                            Dim PPanels As RibbonPanels = oTab.RibbonPanels


                            Dim RibbonPanel As RibbonPanel

                            ' Add panel
                            Try
                                RibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                            Catch ex As Exception
                                RibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                            End Try
                        ' The flat pattern view has its own tab on the Part ribbon.
                        Case "PMxPartFlatPatternEditEnvironment"
                            Dim oPart As Ribbon = oRibbons.Item("Part")
                            Dim oTabs As RibbonTabs = oPart.RibbonTabs
                            Dim oTab As RibbonTab = oTabs.Item("id_TabFlatPattern")
                            Dim PPanels As RibbonPanels = oTab.RibbonPanels


                            Dim RibbonPanel As RibbonPanel

                            ' Add panel
                            Try
                                RibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                            Catch ex As Exception
                                RibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                            End Try
                    End Select
                End If
            End If

        End Sub

        ' This event is triggered when the user does a 'Reset' of the Ribbon band (settings were changed
        ' to not show all tabs or not all tabs are shown because of the window size
        Sub UserInterfaceEvents_OnResetRibbonInterface(ByVal Context As Inventor.NameValueMap)
            ' Recreate the new user interface.
            CreateOrUpdateRibbonUserInterface()
        End Sub

#End Region

#Region "Inventor Application Events"

        ' This event is triggered when before or after a new document is created.
        Sub InventorEvents_OnNewDocument(ByVal DocumentObject As Inventor.Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)

        End Sub


        ' This event is triggered when before or after a document is changed.
        Sub InventorEvents_OnDocumentChange(ByVal DocumentObject As Inventor.Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal ReasonsForChange As Inventor.CommandTypesEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
            ' Same panel logic as OnEnvironmentChange, keyed on the active environment rather than
            ' an event argument. The outer Try swallows any lookup failure.
            If BeforeOrAfter = EventTimingEnum.kAfter Then
                Try
                    Dim oUIManager As UserInterfaceManager = myInventor.UserInterfaceManager
                    Dim activeEnvironment As Inventor.Environment = oUIManager.ActiveEnvironment
                    If oUIManager.InterfaceStyle = InterfaceStyleEnum.kRibbonInterface Then
                        Dim oRibbons As Ribbons = oUIManager.Ribbons
                        Dim PRibbonPanel As RibbonPanel = Nothing
                        Select Case activeEnvironment.InternalName

                            Case "PMxPartEditEnvironment"
                                Dim oPart As Ribbon = oRibbons.Item("Part")
                                Dim oTabs As RibbonTabs = oPart.RibbonTabs
                                Dim oTab As RibbonTab = oTabs.Item("id_TabModel")
                                Dim PPanels As RibbonPanels = oTab.RibbonPanels

                                ' Add panel
                                Try
                                    PRibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                                Catch ex As Exception
                                    PRibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                                End Try
                            Case "PMxPartEnvironment"
                                Dim oPart As Ribbon = oRibbons.Item("Part")
                                Dim oTabs As RibbonTabs = oPart.RibbonTabs
                                Dim oTab As RibbonTab = oTabs.Item("id_TabModel")
                                Dim PPanels As RibbonPanels = oTab.RibbonPanels

                                ' Add panel
                                Try
                                    PRibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                                Catch ex As Exception
                                    PRibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                                End Try
                            Case "AMxAssemblyEnvironment"
                                Dim oAssembly As Ribbon = oRibbons.Item("Assembly")
                                Dim oTabs As RibbonTabs = oAssembly.RibbonTabs
                                Dim oTab As RibbonTab = oTabs.Item("id_TabAssemble")
                                Dim PPanels As RibbonPanels = oTab.RibbonPanels

                                ' Add panel
                                Try
                                    PRibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                                Catch ex As Exception
                                    PRibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                                End Try
                            Case "MBxSheetMetalEnvironment"
                                Dim oPart As Ribbon = oRibbons.Item("Part")
                                Dim oTabs As RibbonTabs = oPart.RibbonTabs
                                Dim oTab As RibbonTab = oTabs.Item("id_TabSheetMetal")
                                Dim PPanels As RibbonPanels = oTab.RibbonPanels

                                ' Add panel
                                Try
                                    PRibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                                Catch ex As Exception
                                    PRibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                                End Try
                            Case "PMxPartFlatPatternEditEnvironment"
                                Dim oPart As Ribbon = oRibbons.Item("Part")
                                Dim oTabs As RibbonTabs = oPart.RibbonTabs
                                Dim oTab As RibbonTab = oTabs.Item("id_TabFlatPattern")
                                Dim PPanels As RibbonPanels = oTab.RibbonPanels

                                ' Add panel
                                Try
                                    PRibbonPanel = PPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", myAddInCLSIDString, "id_PanelP_ShowPanels", True)
                                Catch ex As Exception
                                    PRibbonPanel = PPanels.Item("NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel")
                                End Try

                        End Select
                    End If
                Catch ex As Exception

                End Try

            End If
        End Sub

        ' This event is triggered when before or after a new document is opened.
        Sub InventorEvents_OnOpenDocument(ByVal DocumentObject As Inventor._Document, ByVal FullDocumentName As String, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)

        End Sub

        ' This event is triggered when before or after a document is saved.
        Sub InventorEvents_OnSaveDocument(ByVal DocumentObject As Inventor._Document, ByVal BeforeOrAfter As Inventor.EventTimingEnum, ByVal Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)

        End Sub


        ' This event is triggered when Inventor is ready; the ribbon
        ' user interface is created afterwards.
        Sub InventorEvents_OnReady(ByVal BeforeOrAfter As EventTimingEnum, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

            ' Runs only on the after notification, when the ribbons exist.
            If BeforeOrAfter = EventTimingEnum.kAfter Then
                CreateOrUpdateRibbonUserInterface()
            End If


        End Sub


        Sub FileUIEvents_OnFileOpenDialog(ByRef FileTypes() As String, ByVal ParentHWND As Integer, ByRef FileName As String, ByVal Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

            ' Item(1) is the first entry of Context. A dialog passes only if that entry is a
            ' FileDialog whose title is exactly "Öffnen (modifiziert)". Every other open dialog,
            ' including the built-in one, is cancelled.
            If TypeOf Context.Item(1) Is Inventor.FileDialog Then
                Dim dialog As Inventor.FileDialog = CType(Context.Item(1), Inventor.FileDialog)
                If Not dialog.DialogTitle = "Öffnen (modifiziert)" Then
                    HandlingCode = HandlingCodeEnum.kEventCanceled
                End If
            Else
                ' Without a FileDialog in Context the dialog cannot be identified, so it is
                ' cancelled as well.
                HandlingCode = HandlingCodeEnum.kEventCanceled
            End If

        End Sub
#End Region

#Region "Other"

        ' This function creates or updates the custom user interface.
        ' This function is called the first time the addin is run as well
        ' as when a 'Reset' of the Ribbon interface occurs (User changed
        ' the Ribbon from the Application options)
        Sub CreateOrUpdateRibbonUserInterface()

            ' Called on load, after OnReady and after a ribbon reset. Each panel block is wrapped
            ' in its own Try, so a failure on one tab does not stop the others.
            Dim oUIManager As UserInterfaceManager = myInventor.UserInterfaceManager
            If oUIManager.InterfaceStyle = InterfaceStyleEnum.kRibbonInterface Then
                Dim oRibbons As Ribbons = oUIManager.Ribbons
                Dim oRibbonPanel As RibbonPanel

                '===========================================================================================================================================
                ' You can use a collection to pass multiple objects around.

                Dim oCommandDefinitions As ObjectCollection = myInventor.TransientObjects.CreateObjectCollection()

                ' The ribbon and tab lookups sit outside the Try blocks, so a missing ribbon or
                ' tab is raised to the caller.
                Dim oRibbon As Ribbon = oRibbons("Part")
                Dim oRibbonTabs As RibbonTabs = oRibbon.RibbonTabs
                Dim oModelTab As RibbonTab = oRibbonTabs("id_TabModel")
                Dim oRibbonPanels As RibbonPanels = oModelTab.RibbonPanels
                Try
                    ' The panel is inserted before id_PanelP_ShowPanels. If Add throws because the
                    ' panel already exists, the Catch skips AddButton, so a rerun does not add a
                    ' second button.
                    oRibbonPanel = _
                   oRibbonPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", _
                                     myAddInCLSIDString, "id_PanelP_ShowPanels", True)

                    If Not oRibbonPanel Is Nothing Then
                        ' Add a command to the panel.
                        oRibbonPanel.CommandControls.AddButton(myFolderCmd.ButtonDefinition, True, True, "", False)
                    End If
                Catch ex As Exception
                End Try

                ' oRibbon still refers to the Part ribbon here. Only the tab changes, to sheet
                ' metal.
                oModelTab = oRibbonTabs("id_TabSheetMetal")
                oRibbonPanels = oModelTab.RibbonPanels
                Try
                    oRibbonPanel = _
                   oRibbonPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", _
                                     myAddInCLSIDString, "id_PanelP_ShowPanels", True)

                    If Not oRibbonPanel Is Nothing Then
                        ' Add a command to the panel.
                        oRibbonPanel.CommandControls.AddButton(myFolderCmd.ButtonDefinition, True, True, "", False)
                    End If
                Catch ex As Exception
                End Try


                ' Switches to the Assembly ribbon, so the ribbon, tabs and panels are all
                ' reloaded.
                oRibbon = oRibbons.Item("Assembly")
                oRibbonTabs = oRibbon.RibbonTabs
                oModelTab = oRibbonTabs.Item("id_TabAssemble")
                oRibbonPanels = oModelTab.RibbonPanels
                Try
                    oRibbonPanel = _
                   oRibbonPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", _
                                     myAddInCLSIDString, "id_PanelP_ShowPanels", True)


                    If Not oRibbonPanel Is Nothing Then
                        ' Add a command to the panel.
                        oRibbonPanel.CommandControls.AddButton(myFolderCmd.ButtonDefinition, True, True, "", False)
                    End If
                Catch ex As Exception
                End Try

                ' Drawing gets its panel only here, on the place views tab.
                oRibbon = oRibbons.Item("Drawing")
                oRibbonTabs = oRibbon.RibbonTabs
                oModelTab = oRibbonTabs.Item("id_TabPlaceViews")
                oRibbonPanels = oModelTab.RibbonPanels
                Try
                    oRibbonPanel = _
                   oRibbonPanels.Add("NORVALIO", "NORVALIO:NORVALIO_ModDialogFolder:NORVALIO_ModDialogFolder_RibbonPanel", _
                                     myAddInCLSIDString, "id_PanelP_ShowPanels", True)

                    If Not oRibbonPanel Is Nothing Then
                        ' Add a command to the panel.
                        oRibbonPanel.CommandControls.AddButton(myFolderCmd.ButtonDefinition, True, True, "", False)
                    End If
                Catch ex As Exception
                End Try


                '=============================================================================================================================================
            End If
        End Sub

#End Region
    End Class
End Namespace
