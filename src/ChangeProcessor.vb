''' <summary>
''' Wraps the host change processor created from a change definition and relays its execute and
''' terminate events to a parent ChangeRequest. The relay methods dereference myParentRequest, so
''' SetParentRequest must come before Connect, the order ChangeRequest.Execute keeps. Disconnect
''' detaches both handlers and drops the host object.
''' </summary>
Friend Class ChangeProcessor
    Private myChangeProcessor As Inventor.ChangeProcessor = Nothing
    Private myParentRequest As ChangeRequest = Nothing

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the host's processor for the change definition, attaches its events and runs it
    ''' on the document.
    ''' </summary>
    Public Sub Connect(application As Inventor.Application, changeDefinition As Object, document As Inventor._Document)
        myChangeProcessor = changeDefinition.CreateChangeProcessor()
        AddHandler myChangeProcessor.OnExecute, AddressOf ChangeProcessorEvents_OnExecute
        AddHandler myChangeProcessor.OnTerminate, AddressOf ChangeProcessorEvents_OnTerminate
        myChangeProcessor.Execute(document)
    End Sub

    Public Sub Disconnect()
        RemoveHandler myChangeProcessor.OnExecute, AddressOf ChangeProcessorEvents_OnExecute
        RemoveHandler myChangeProcessor.OnTerminate, AddressOf ChangeProcessorEvents_OnTerminate
        myChangeProcessor = Nothing
    End Sub

    Public Sub SetParentRequest(parentRequest As ChangeRequest)
        myParentRequest = parentRequest
    End Sub

    Public Sub ChangeProcessorEvents_OnExecute(document As Inventor._Document, context As Inventor.NameValueMap, ByRef succeeded As Boolean)
        ' succeeded is passed ByRef, so whatever the parent's OnExecute sets flows back to the
        ' host.
        myParentRequest.OnExecute(document, context, succeeded)
    End Sub

    Public Sub ChangeProcessorEvents_OnTerminate()
        ' The parent's Terminate calls Disconnect on this object, so a terminate event unhooks and
        ' releases the host processor.
        myParentRequest.Terminate()
    End Sub
End Class
