''' <summary>
''' Shows Inventor's file-open dialog with a fixed list of file-type filters and opens the chosen
''' file as a visible document. The starting folder comes from the OpenPath held by the shared Basic
''' object. When that is empty, it is seeded from the active design project's workspace, and nothing
''' here writes the chosen folder back. Every failure inside Execute is caught and shown through
''' Basic.MessageBoxError instead of reaching the caller.
''' </summary>
Friend Class ModOpenDialog
    Private myBasic As Basic
    Private myInventor As Inventor.Application
    Private myAddInCLSIDString As String
    Private myFileDialog As Inventor.FileDialog

    Public Sub New(oBasic As Basic)
        myBasic = oBasic
        myInventor = myBasic.InventorApplication
        ' Stays Nothing until Execute, where CreateFileDialog fills it through its ByRef argument,
        ' and each Execute call replaces it with a fresh dialog.
        myFileDialog = Nothing
    End Sub

    ''' <summary>
    ''' Each call builds and configures a new dialog, shows it, and opens at most one file, since
    ''' there is a single Documents.Open call.
    ''' </summary>
    Public Sub Execute()
        Try
            'create the dialog
            myInventor.CreateFileDialog(myFileDialog)

            'see if we have already a workspacepath, if not, take the activeproject workspace
            If myBasic.OpenPath = "" Then
                ' Runs only while OpenPath is empty; once it is seeded, later dialogs built from
                ' the same Basic skip this project lookup.
                Dim myDesignProjectManager As Inventor.DesignProjectManager = myInventor.DesignProjectManager
                Dim myDesignProject As Inventor.DesignProject = myDesignProjectManager.ActiveDesignProject
                myBasic.OpenPath = myDesignProject.WorkspacePath
            End If
            ' OpenPath is shared through myBasic, so every dialog starts in the same folder no
            ' matter where the last file was picked.
            myFileDialog.InitialDirectory = myBasic.OpenPath

            'restore options checkbox checked state
            myFileDialog.OptionsEnabled = True
            'select all file filter
            myFileDialog.FilterIndex = 0

            ' With CancelError off, cancelling is not raised as an error; the empty-FileName check
            ' after ShowOpen handles that case instead.
            myFileDialog.CancelError = False
            'all file types
            'unfortunately we can not use the system wide defined filters, so they would be
            'e.g. different if we do dialogs in Japanese!
            myFileDialog.Filter = "Autodesk Inventor-Dateien (*.iam;*.ipt;*.ipn;*.dwg;*.idw;*.ide)|*.iam;*.ipt;*.ipn;*.dwg;*.idw;*.ide|" &
                                  "Autodesk Inventor-Baugruppen (*.iam)|*.iam|" &
                                  "Autodesk Inventor-Bauteile (*.ipt)|*.ipt|" &
                                  "Autodesk Inventor-Präsentationen (*.ipn)|*.ipn|" &
                                  "Autodesk Inventor-Zeichnungen (*.dwg; *.idw)|*.dwg;*.idw|" &
                                  "Autodesk Inventor-iFeatures (*.ide)|*.ide|" &
                                  "Alias-Dateien (*.wire)|*.wire|" &
                                  "AutoCAD DWG-Dateien (*.dwg)|*.dwg|" &
                                  "CATIA V4-Dateien (*.model;*.session;*.exp;*.dlv3)|*.model;*.session;*.exp;*.dlv3|" &
                                  "CATIA V5-Dateien (*.CATPart;*.CATProduct;*.cgr)|*.catpart;*.catproduct;*.cgr|" &
                                  "DWF-Markierungsdateien (*.dwf;*.dwfx)|*.dwf;*.dwfx|" &
                                  "DXF-Dateien (*.dxf)|*.dxf|" &
                                  "Fusion-Dateien (*.fusiondesign)|**.fusiondesign|" &
                                  "IDF-Board-Dateien (*.brd;*.emn;*.bdf;*.idb)|*.brd;*.emn;*.bdf;*.idb|" &
                                  "IGES-Dateien (*.igs;*.ige;*.iges)|*.igs;*.ige;*.iges|" &
                                  "JT-Dateien (*.jt)|*.jt|" &
                                  "NX-Dateien (*.prt)|*.prt|" &
                                  "OBJ-Dateien (*.obj)|*.obj|" &
                                  "Parasolid-Binärdateien (*.x_b)|*.x_b|" &
                                  "Parasolid-Textdateien (*.x_t)|*.x_t|" &
                                  "Pro/ENGINEER Granite-Dateien (*.g)|*.g|" &
                                  "Pro/ENGINEER Neutral-Dateien (*.neu*)|*.neu*|" &
                                  "Pro/ENGINEER- und Creo Parametric-Dateien (*.prt*;*.asm*)|*.prt*;*.asm*|" &
                                  "Revit-Projektdateien (*.rvt)|*.rvt|" &
                                  "Rhino-Dateien (*.3dm)|*.3dm|" &
                                  "SAT-Dateien (*.sat)|*.sat|" &
                                  "SMT-Dateien (*.smt)|*.smt|" &
                                  "STEP-Dateien (*.stp;*.ste;*.step;*.stpz)|*.stp;*.ste;*.step;*.stpz|" &
                                  "STL-Dateien (*.stl;*.stla;*.stlb)|*.stl;*.stla;*.stlb|" &
                                  "Solid Edge-Dateien (*.par;*.psm;*.asm)|**.par;*.psm;*.asm|" &
                                  "SolidWorks-Dateien (*.prt;*.sldprt;*.asm;*.sldasm)|*.prt;*.sldprt;*.asm;*.sldasm|" &
                                  "Alle Dateien (*.*)|*.*"

            myFileDialog.DialogTitle = "Öffnen (modifiziert)"

            'Now show the dialog
            myFileDialog.ShowOpen()

            'open file if selected
            If Not myFileDialog.FileName = "" Then
                ' True opens the document visibly, as a window the user can work in.
                'this opens the document and shows it - simple, hu?!
                myInventor.Documents.Open(myFileDialog.FileName, True)
            End If

        Catch exc As Exception
            ' Shows the short message followed by the full exception text with its stack trace,
            ' covering failures in dialog creation, the project lookup and Documents.Open alike.
            myBasic.MessageBoxError(exc.Message & vbCrLf & vbCrLf & exc.ToString(), Nothing)
        End Try
    End Sub
End Class
