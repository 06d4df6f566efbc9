Friend Class ChangeRequest
    Private myChangeProcessor As ChangeProcessor = Nothing

    Public Sub New()
    End Sub

    Public Overridable Sub OnExecute(oDocument As Inventor.Document, oContext As Inventor.NameValueMap, ByRef bSucceeded As Boolean)
    End Sub

    ''' <summary>
    ''' Each call first terminates any earlier processor; the new one gets this request as parent
    ''' before Connect, so its events can come back here.
    ''' </summary>
    Public Sub Execute(oApplication As Inventor.Application, oChangeDefinition As Object, oDocument As Inventor._Document)
        Terminate()
        myChangeProcessor = New ChangeProcessor
        myChangeProcessor.SetParentRequest(Me)
        myChangeProcessor.Connect(oApplication, oChangeDefinition, oDocument)
    End Sub

    ''' <summary>
    ''' Calling this again does nothing, because the field is cleared after the single Disconnect.
    ''' </summary>
    Public Sub Terminate()
        If myChangeProcessor IsNot Nothing Then
            myChangeProcessor.Disconnect()
            myChangeProcessor = Nothing
        End If
    End Sub
End Class
