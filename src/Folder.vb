' Runs a lookup of a working directory inside one Inventor transaction named after the button's
' description, with user interaction disabled while it runs. FolderCmd executes immediately on
' button press instead of starting an interaction, and builds a Folder from the shared helper.
' Folder takes the directory of a given or the active document, falls back to the active design
' project's workspace path, and stores the result in the helper's OpenPath. Both levels report
' errors through the helper's error message box.
Option Strict Off

Imports System.Runtime.InteropServices
Imports Inventor
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms

Class FolderCmd

    Inherits Command

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Unlike the base, which calls StartCommand, this runs the work at once; a running command is
    ''' still stopped first.
    ''' </summary>
    Protected Overrides Sub ButtonDefinition_OnExecute(ByVal context As Inventor.NameValueMap)
        If myCommandIsRunning Then
            StopCommand()
        End If
        ExecuteCommand()
    End Sub

    ''' <summary>
    ''' Help always opens at the fixed keyword set below, whichever button raised it.
    ''' </summary>
    Protected Overrides Sub ButtonDefinition_OnHelp(ByVal context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum)
        HandlingCode = HandlingCodeEnum.kEventHandled
        Dim con As System.Windows.Forms.Control = New System.Windows.Forms.Control
        con.Name = "ModDialogFolder"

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

    Public Overrides Sub ExecuteCommand()
        Try
            ' Folder.Execute catches its own exceptions, so re-enabling user interaction and
            ' ending the transaction normally still run after it.
            Dim oTransactionMgr As TransactionManager = myInventor.TransactionManager

            Dim oTrans As Transaction = oTransactionMgr.StartTransaction(Me.myInventor.ActiveDocument, Me.ButtonDefinition.DescriptionText)

            myInventor.UserInterfaceManager.UserInteractionDisabled = True
            Dim oFolder As New Folder(Me.myBasic)
            oFolder.Execute()
            myInventor.UserInterfaceManager.UserInteractionDisabled = False

            oTrans.End()
        Catch ex As Exception
            myBasic.MessageBoxError(ex.Message & vbCrLf & vbCrLf & ex.ToString(), myBasic.Caption)
        End Try
    End Sub

End Class

Class Folder
    Private myBasic As Basic

    Private myInventor As Inventor.Application
    Private myDoc As Inventor.Document

    ''' <summary>
    ''' oDoc is optional; when it is Nothing, Execute picks the active document at run time rather
    ''' than at construction.
    ''' </summary>
    Public Sub New(ByVal oBasic As Basic, Optional ByVal oDoc As Inventor.Document = Nothing)
        myBasic = oBasic
        myInventor = myBasic.InventorApplication
        myDoc = oDoc
    End Sub

    Friend Sub Execute()
        Try
            ' With no open documents nothing changes, and OpenPath keeps its previous value.
            If myInventor.Documents.Count = 0 Then Exit Sub
            If myDoc Is Nothing Then myDoc = myInventor.ActiveDocument
            ' An unsaved document has no full file name and so no directory; the user is asked to
            ' save first and the lookup stops.
            If myDoc.FullDocumentName = "" Then
                myBasic.MessageBoxError("Bitte Speichern Sie zuerst das aktive Dokument", myBasic.Caption)
                Exit Sub
            End If

            Dim sPath As String
            sPath = GetDocPath(myDoc)
            ' GetDocPath gives an empty string on failure, so the active project's workspace path
            ' is used instead; if that is empty too, OpenPath is left unchanged.
            If sPath = "" Then
                Dim oDesignProjectManager As DesignProjectManager
                oDesignProjectManager = myInventor.DesignProjectManager

                Dim oDesignProject As DesignProject
                oDesignProject = oDesignProjectManager.ActiveDesignProject

                sPath = oDesignProject.WorkspacePath
            End If
            If sPath <> "" Then
                myBasic.OpenPath = sPath
            End If

        Catch ex As Exception
            myBasic.MessageBoxError("Das Verzeichnis konnte nicht ermittelt werden." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.ToString(), myBasic.Caption)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the directory of the document's full file name, e.g. D\part.ipt gives D; any failure
    ''' to read the file info yields an empty string.
    ''' </summary>
    Private Function GetDocPath(ByVal myDoc As Inventor.Document) As String
        Dim oFile As FileInfo
        Try
            oFile = My.Computer.FileSystem.GetFileInfo(myDoc.FullDocumentName)
            Return oFile.DirectoryName
        Catch
            Return ""
        End Try
    End Function

End Class
