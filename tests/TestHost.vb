<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the add-in loaded into a stand-in application as the host loads it,
''' files made for the run, typed dialog input, and the message boxes the code shows.
''' </summary>
Friend Class TestHost
    Public ReadOnly Application As Inventor.Application
    Public ReadOnly AddIn As New Global.ModDialogFolder.ModDialogFolder.StandardAddInServer

    Public Sub New(Optional ByVal workspace As String = "/workspace")
        Application = New Inventor.Application(workspace)
        AddIn.Activate(New Inventor.ApplicationAddInSite(Application), True)
        Application.ApplicationEvents.Ready()
    End Sub

    ''' <summary>
    ''' Runs a control definition as the user would, with the given lines typed into any dialog it
    ''' shows; returns what it printed.
    ''' </summary>
    Public Function Run(ByVal internalName As String, ParamArray lines() As String) As String
        Return Typed(Sub() Application.CommandManager.ControlDefinitions(internalName).Execute(), lines)
    End Function

    Public Shared Function Typed(ByVal action As Action, ParamArray lines() As String) As String
        Dim output As New IO.StringWriter
        Dim oldIn As IO.TextReader = Console.In, oldOut As IO.TextWriter = Console.Out
        Console.SetIn(New IO.StringReader(String.Join(vbLf, lines) & vbLf))
        Console.SetOut(output)
        Try
            action()
        Finally
            Console.SetIn(oldIn)
            Console.SetOut(oldOut)
        End Try
        Return output.ToString()
    End Function

    ''' <summary>
    ''' A new empty file of that name in a new folder.
    ''' </summary>
    Public Shared Function NewFile(ByVal name As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Dim path As String = IO.Path.Combine(folder, name)
        IO.File.WriteAllText(path, "")
        Return path
    End Function
End Class

''' <summary>
''' Closes every message box shown while it lives, and keeps the boxes' texts.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Private WithEvents myTimer As New Timer With {.Interval = 50}

    Public Sub New()
        myTimer.Start()
    End Sub

    Private Sub myTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles myTimer.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim text As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If text IsNot Nothing Then
                Texts.Add(CStr(text.GetValue(box)))
                box.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        myTimer.Dispose()
    End Sub
End Class
