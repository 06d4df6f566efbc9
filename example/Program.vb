''' <summary>
''' A short host example: does the host's part and no more. It creates the stand-in application,
''' loads the add-in as the host does and reads commands, one a line: open FILE, new,
''' run INTERNALNAME, env INTERNALNAME, menu, show, quit.
''' </summary>
Module Program
    ''' <summary>
    ''' Plays the host: the first argument, made absolute, is the project's workspace folder, else
    ''' the current folder. The add-in is then loaded, activated and sent Ready. After that each
    ''' input line is one command until quit or end of input, and then the add-in is deactivated.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim workspace As String = If(args.Length > 0, IO.Path.GetFullPath(args(0)), IO.Directory.GetCurrentDirectory())
        Dim application As New Inventor.Application(workspace)
        ' CreateObject makes the add-in through COM by its ProgID, so the add-in must be
        ' registered. This call and Activate run outside the Try, so a failure here ends the
        ' program.
        Dim addIn As Inventor.ApplicationAddInServer = CType(Microsoft.VisualBasic.CreateObject("ModDialogFolder.StandardAddInServer"), Inventor.ApplicationAddInServer)
        addIn.Activate(New Inventor.ApplicationAddInSite(application), True)
        ' Raised after Activate, so OnReady handlers attached during activation receive it.
        application.ApplicationEvents.Ready()
        Do
            Console.Write("> ")
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            ' Splits at the first space only: "open My Part.ipt" gives "open" and "My Part.ipt",
            ' so paths with spaces stay whole.
            Dim words() As String = line.Trim().Split(New Char() {" "c}, 2)
            Dim argument As String = If(words.Length > 1, words(1), "")
            ' A failing command only prints its message and the loop goes on; examples are a
            ' missing file in open or an unknown name in run.
            Try
                Select Case words(0)
                    Case "open"
                        application.Documents.Open(IO.Path.GetFullPath(argument), True)
                    Case "new"
                        application.Documents.Add(Inventor.DocumentTypeEnum.kPartDocumentObject)
                    Case "run"
                        application.CommandManager.ControlDefinitions(argument).Execute()
                    Case "env"
                        application.UserInterfaceManager.ChangeEnvironment(argument)
                    Case "menu"
                        ' A fresh bar for each menu command, so only what the OnContextMenu
                        ' handlers add is printed.
                        Dim contextMenu As New Inventor.CommandBar("temporary_context_menu_commandlist1")
                        application.UserInputEvents.ContextMenu(contextMenu)
                        For Each control As Inventor.CommandBarControl In contextMenu.Controls
                            Console.WriteLine("  " & control.InternalName)
                        Next
                    Case "show"
                        Show(application)
                    Case "quit"
                        Exit Do
                    Case ""
                    Case Else
                        Console.WriteLine("open FILE | new | run INTERNALNAME | env INTERNALNAME | menu | show | quit")
                End Select
            Catch ex As Exception
                Console.WriteLine("Fehler: " & ex.Message)
            End Try
        Loop
        addIn.Deactivate()
    End Sub

    Private Sub Show(ByVal application As Inventor.Application)
        For Each document As Inventor.Document In application.Documents
            ' An unsaved document has an empty name and shows a placeholder; the active one is
            ' found by reference.
            Console.WriteLine("Dokument: " & If(document.FullDocumentName = "", "(nicht gespeichert)", document.FullDocumentName) & If(document Is application.ActiveDocument, " (aktiv)", ""))
        Next
        For Each definition As Inventor.ControlDefinition In application.CommandManager.ControlDefinitions
            If TypeOf definition Is Inventor.ButtonDefinition AndAlso CType(definition, Inventor.ButtonDefinition).Pressed Then Console.WriteLine("Gedrückt: " & definition.InternalName)
        Next
        For Each ribbon As Inventor.Ribbon In application.UserInterfaceManager.Ribbons
            For Each tab As Inventor.RibbonTab In ribbon.RibbonTabs
                For Each panel As Inventor.RibbonPanel In tab.RibbonPanels
                    Console.WriteLine(ribbon.InternalName & "/" & tab.InternalName & ": " & panel.InternalName)
                    For Each control As Inventor.CommandControl In panel.CommandControls
                        Console.WriteLine("  " & control.InternalName)
                    Next
                Next
            Next
        Next
    End Sub
End Module
