Partial Friend Class ModOpenDlgCmd
    Inherits Command

    Public Sub New()
    End Sub

    'User-Defined Method
    Public Overrides Sub ExecuteCommand()
        Try
            ' starting a transaction not only gives the possibility of undo/redo
            ' but also to simply encapsulate a modified function (command)
            ' name of the transaction will be ToolTip of your ButtonDefinition
            Dim transMgr As Inventor.TransactionManager = myInventor.TransactionManager
            ' The transaction is bound to the active edit document and named after the button's
            ' description text.
            Dim trans As Inventor.Transaction = transMgr.StartTransaction(myInventor.ActiveEditDocument, ButtonDefinition.DescriptionText)
            'start modified func to create the ModOpenDialog
            Dim currDialog As New ModOpenDialog(myBasic)
            ' Execute shows its own errors in a message box and does not rethrow them, so End is
            ' still reached.
            currDialog.Execute()
            'done with the modified func so we can end the transaction
            trans.End()
        Catch e As Exception
            myBasic.MessageBoxError(e.Message & vbCrLf & vbCrLf & e.ToString(), Nothing)
        End Try
    End Sub
End Class
