' Helper routines for an Inventor add-in: reading the add-in's COM registration, waiting and
' string comparison, hiding and restoring construction geometry, and creating, reading, checking
' and deleting user parameters and custom properties on part, assembly and drawing documents. Most
' operations come as one typed overload per document kind, plus an Inventor.Document overload that
' TryCasts and forwards to the matching typed one. Name lookups walk the collection and compare
' upper-cased names, so matching ignores case. Nearly every method catches all exceptions and
' signals failure through its return value ("", 0, False or Nothing). WriteUserParameter and
' GetSmallerFace also show an error box through MessageBoxError, whose default title is the
' caption fixed in the constructor.
Imports Microsoft.Win32
Imports System.Text
Public Class Basic
    ''' <summary>
    ''' Application object passed to the constructor and handed out again through
    ''' InventorApplication; no method here calls into it.
    ''' </summary>
    Private myInventor As Inventor.Application
    Private ReadOnly myClientId As String
    ''' <summary>
    ''' Default title for every MessageBox helper; set once in the constructor and then read-only.
    ''' </summary>
    Private ReadOnly myCaption As String
    Private ReadOnly mySnapSpacing As String
    Private myStampPosition As Inventor.Point2d
    Private ReadOnly KeyHandle, Ergebnis, Result As Long
    Private myOnsave As Boolean
    Private myOpenPath As String
    Public keys As New List(Of Byte())
    Public contexts As New List(Of Integer)

#Region "Declarations and Initializations Registry-Key"
    ''' <summary>
    ''' Win32 registry query declared with Unicode string marshaling; lpData is a caller-sized
    ''' StringBuilder, and lpcbData goes in as the buffer size in bytes and comes back as the size
    ''' written.
    ''' </summary>
    Friend Declare Unicode Function RegQueryValueEx Lib "advapi32.dll" _
        Alias "RegQueryValueEx" (ByVal hKey As IntPtr, ByVal lpValueName As String, _
        ByVal lpReserved As Int32, ByRef lpType As Int32, _
        ByVal lpData As StringBuilder, ByRef lpcbData As Int32) As Int32

#End Region

#Region "INIT"
    ''' <summary>
    ''' Only stores its arguments; it opens nothing and checks nothing. sClientId must be the
    ''' registered class id text, because GetRegistryString uses it as a registry key name.
    ''' </summary>
    Public Sub New(ByVal oInventorApplication As Inventor.Application, _
                   ByVal sClientId As String, Optional ByVal sCaption As String = Nothing)
        myInventor = oInventorApplication
        myClientId = sClientId
        ' The = comparison treats an empty string as equal to Nothing, so both "" and an omitted
        ' caption fall back to the assembly name. The MessageBox helpers test with Is Nothing
        ' instead, so a "" passed to them is shown as an empty title.
        If sCaption = Nothing Then
            myCaption = My.Application.Info.AssemblyName
        Else
            myCaption = sCaption
        End If
    End Sub

#End Region


    Public ReadOnly Property InventorApplication() As Inventor.Application
        Get
            Return myInventor
        End Get
    End Property

    Public ReadOnly Property ClientId() As String
        Get
            Return myClientId
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return myCaption
        End Get
    End Property

    Public Property OpenPath() As String
        Get
            Return myOpenPath
        End Get
        Set(ByVal value As String)
            myOpenPath = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the CodeBase value registered under
    ''' HKEY_CLASSES_ROOT\CLSID\&lt;ClientId&gt;\InprocServer32. myClientId is used verbatim as the
    ''' key name, so it must match the registered CLSID text exactly. A missing key or value gives
    ''' "". The key is opened read-only.
    ''' </summary>
    Public Function GetRegistryString() As String
        Try
            ' These locals KeyHandle and Ergebnis shadow the class fields of the same names, so
            ' the fields are neither read nor changed here. If the subkey is absent, OpenSubKey
            ' gives Nothing and the next line throws, which ends in the "" branch.
            Dim KeyHandle As RegistryKey = My.Computer.Registry.ClassesRoot.OpenSubKey("CLSID\" & myClientId & "\InprocServer32")
            Dim Ergebnis As String = KeyHandle.GetValue("CodeBase", "").ToString
            KeyHandle.Close()
            GetRegistryString = Ergebnis
        Catch ex As Exception
            GetRegistryString = ""
        End Try
    End Function

    ''' <summary>
    ''' Blocks the caller for about iMilliseconds while keeping the message loop running, so the UI
    ''' stays responsive. Other event handlers, including ones in this add-in, can run during the
    ''' wait. Zero or a negative value returns at once.
    ''' </summary>
    Public Sub Wait(ByVal iMilliseconds As Integer)
        Dim oStopwatch As New Diagnostics.Stopwatch
        oStopwatch.Start()
        ' Busy loop without sleeping: each pass pumps pending window messages and then reads the
        ' stopwatch again, so the actual delay is the requested time plus at most one DoEvents
        ' pass.
        Do While oStopwatch.ElapsedMilliseconds < iMilliseconds
            ' Aktualisiert Parent
            Windows.Forms.Application.DoEvents()
        Loop
        oStopwatch.Stop()
    End Sub

    ''' <summary>
    ''' Compares two strings ignoring case and surrounding whitespace. For example " abc" and "ABC "
    ''' both become "ABC" and give True.
    ''' </summary>
    Public Function CheckStrings(ByVal sStringOne As String, ByVal sStringTwo As String) As Boolean
        Try
            ' ToUpper uses the current culture, so case folding follows the user's locale
            ' settings.
            If sStringOne.ToUpper.Trim = sStringTwo.ToUpper.Trim Then
                CheckStrings = True
            Else
                CheckStrings = False
            End If
        Catch ex As Exception
            ' A Nothing argument throws inside ToUpper and lands here, so any comparison involving
            ' Nothing, even Nothing against Nothing, gives False.
            CheckStrings = False
        End Try
    End Function

    ''' <summary>
    ''' Picks the adjacent face with the smaller area for an edge that joins exactly two faces; an
    ''' edge with one face or more than two gets an error box and Nothing.
    ''' </summary>
    Public Function GetSmallerFace(ByVal oEdge As Inventor.Edge) As Inventor.Face
        Try
            ' Only the count is checked; the two faces can be of any kind.
            If Not oEdge.Faces.Count = 2 Then
                MessageBoxError("Die Kante soll zwei Nachbarflächen besitzen!")
                Return Nothing
            End If
            ' Inventor collections are 1-based, so Item(1) and Item(2) are the two neighbours.
            ' Ties go to Item(2): with areas 4.0 and 4.0 the first test is False and the second
            ' face is returned.
            If oEdge.Faces.Item(1).Evaluator.Area < oEdge.Faces.Item(2).Evaluator.Area Then
                Return oEdge.Faces.Item(1)
            Else
                Return oEdge.Faces.Item(2)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#Region "Sichtbarkeit - Allgemein"

    ''' <summary>
    ''' Hides every visible sketch, 3D sketch, work axis, work plane, work point and work-surface
    ''' body of the part, and returns the names of the objects it hid so that SetVisible can show
    ''' them again. Objects that were already hidden are not listed, so restoring brings back only
    ''' the state before this call.
    ''' </summary>
    Public Function SetUnvisible(ByVal oPartDoc As Inventor.PartDocument) As ArrayList
        Dim oVisibleArrayList As New ArrayList
        ' If any step throws, the catch still returns the list, which then holds only what was
        ' hidden before the failure. That keeps the SetVisible round trip consistent for those
        ' objects.
        Try
            'Sketches
            For Each oSketch As Inventor.Sketch In oPartDoc.ComponentDefinition.Sketches
                ' Each name is added only after Visible is set to False, so the list never names
                ' an object that stayed visible.
                If oSketch.Visible = True Then
                    oSketch.Visible = False
                    oVisibleArrayList.Add(oSketch.Name)
                End If
            Next
            'Sketches 3D
            For Each oSketch3D As Inventor.Sketch3D In oPartDoc.ComponentDefinition.Sketches3D
                If oSketch3D.Visible = True Then
                    oSketch3D.Visible = False
                    oVisibleArrayList.Add(oSketch3D.Name)
                End If
            Next
            'Ebenen Achsen
            For Each oWorkAxis As Inventor.WorkAxis In oPartDoc.ComponentDefinition.WorkAxes
                If oWorkAxis.Visible = True Then
                    oWorkAxis.Visible = False
                    oVisibleArrayList.Add(oWorkAxis.Name)
                End If
            Next
            'Ebenen
            For Each oWorkPlane As Inventor.WorkPlane In oPartDoc.ComponentDefinition.WorkPlanes
                If oWorkPlane.Visible = True Then
                    oWorkPlane.Visible = False
                    oVisibleArrayList.Add(oWorkPlane.Name)
                End If
            Next
            'Entwurfspunkte
            For Each oWorkPoints As Inventor.WorkPoint In oPartDoc.ComponentDefinition.WorkPoints
                If oWorkPoints.Visible = True Then
                    oWorkPoints.Visible = False
                    oVisibleArrayList.Add(oWorkPoints.Name)
                End If
            Next
            'Flächen
            For Each oWorkSurface As Inventor.WorkSurface In oPartDoc.ComponentDefinition.WorkSurfaces
                ' Work surfaces have no Visible setting here; visibility is switched on each
                ' surface body, and the body name is what gets recorded.
                For Each oSurfaceBody As Inventor.SurfaceBody In oWorkSurface.SurfaceBodies
                    If oSurfaceBody.Visible = True Then
                        oSurfaceBody.Visible = False
                        oVisibleArrayList.Add(oSurfaceBody.Name)
                    End If
                Next
            Next

            SetUnvisible = oVisibleArrayList
        Catch ex As Exception
            SetUnvisible = oVisibleArrayList
        End Try
    End Function

    ''' <summary>
    ''' Makes visible again every object whose name appears in the list, usually the list
    ''' SetUnvisible returned for the same part. All categories share one flat list of names, so a
    ''' name recorded for one kind of object also re-shows any object of another kind with the same
    ''' name.
    ''' </summary>
    Public Sub SetVisible(ByVal oPartDoc As Inventor.PartDocument, ByVal oVisibleArrayList As ArrayList)
        Try
            'Sketches
            For Each oSketch As Inventor.Sketch In oPartDoc.ComponentDefinition.Sketches
                ' ArrayList.Contains compares strings exactly, so matching here is case-sensitive,
                ' unlike the parameter and property lookups in this class. An object renamed
                ' between the two calls is not restored.
                If oVisibleArrayList.Contains(oSketch.Name) Then
                    oSketch.Visible = True
                End If
            Next
            'Sketches 3D
            For Each oSketch3D As Inventor.Sketch3D In oPartDoc.ComponentDefinition.Sketches3D
                If oVisibleArrayList.Contains(oSketch3D.Name) Then
                    oSketch3D.Visible = True
                End If
            Next
            'Ebenen Achsen
            For Each oWorkAxis As Inventor.WorkAxis In oPartDoc.ComponentDefinition.WorkAxes
                If oVisibleArrayList.Contains(oWorkAxis.Name) Then
                    oWorkAxis.Visible = True
                End If
            Next
            'Ebenen
            For Each oWorkPlane As Inventor.WorkPlane In oPartDoc.ComponentDefinition.WorkPlanes
                If oVisibleArrayList.Contains(oWorkPlane.Name) Then
                    oWorkPlane.Visible = True
                End If
            Next
            'Entwurfspunkte
            For Each oWorkPoints As Inventor.WorkPoint In oPartDoc.ComponentDefinition.WorkPoints
                If oVisibleArrayList.Contains(oWorkPoints.Name) Then
                    oWorkPoints.Visible = True
                End If
            Next
            'Flächen
            For Each oWorkSurface As Inventor.WorkSurface In oPartDoc.ComponentDefinition.WorkSurfaces
                For Each oSurfaceBody As Inventor.SurfaceBody In oWorkSurface.SurfaceBodies
                    ' Any exception is swallowed, so a failure part-way leaves the later
                    ' categories hidden with no error shown.
                    If oVisibleArrayList.Contains(oSurfaceBody.Name) Then
                        oSurfaceBody.Visible = True
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "fx-Parameter - Schreiben"

    ''' <summary>
    ''' Creates or updates a user parameter on a part with a unit from UnitsTypeEnum. An existing
    ''' parameter (name matched without case) gets a new value, unit and comment. A new one is added
    ''' and, when exported, receives the custom-property format as well. dParameterValue is passed
    ''' straight to Value or AddByValue with no unit conversion here.
    ''' </summary>
    Public Function WriteUserParameter(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String, ByVal dParameterValue As Double, ByVal oUnits As Inventor.UnitsTypeEnum, Optional ByVal bExportParameter As Boolean = True, Optional ByVal sComment As String = "", Optional ByVal bShowUnits As Boolean = True, Optional sPrecision As Inventor.CustomPropertyPrecisionEnum = Inventor.CustomPropertyPrecisionEnum.kOneDecimalPlacePrecision) As Inventor.UserParameter
        Try
            Dim oUserParameter As Inventor.UserParameter
            ' With no user parameters the loop is skipped and the code goes straight to creating
            ' the parameter.
            If oPartDoc.ComponentDefinition.Parameters.UserParameters.Count > 0 Then
                For Each oUserParameter In oPartDoc.ComponentDefinition.Parameters.UserParameters
                    ' UCase on both sides makes the lookup ignore case, so "Length" updates an
                    ' existing "LENGTH" instead of trying to add a second parameter.
                    If UCase(oUserParameter.Name) = UCase(sParameterName) Then
                        ' Value is assigned before Units on the existing parameter; the new value
                        ' goes in as the same raw Double that AddByValue would get.
                        oUserParameter.Value = dParameterValue
                        oUserParameter.Units = oUnits
                        ' On the update path bExportParameter can only turn export on; passing
                        ' False leaves an already exported parameter exported. The precision, type
                        ' and unit format is not reapplied to existing parameters.
                        If bExportParameter = True Then
                            oUserParameter.ExposedAsProperty = True
                        End If
                        ' The comment is always overwritten, so calling with the default "" clears
                        ' an existing comment.
                        oUserParameter.Comment = sComment
                        WriteUserParameter = oUserParameter
                        Exit Function
                    End If
                Next
            End If
            ' Reached only when no name matched, or when the collection was empty.
            oUserParameter = oPartDoc.ComponentDefinition.Parameters.UserParameters.AddByValue(sParameterName, dParameterValue, oUnits)
            oUserParameter.Comment = sComment
            ' The format settings below apply only to a newly created parameter that is exported;
            ' a non-exported new parameter keeps Inventor's defaults.
            If bExportParameter = True Then
                oUserParameter.ExposedAsProperty = True
                ' The precision and the number property type decide how the exported custom
                ' property shows the value; sPrecision defaults to one decimal place.
                oUserParameter.CustomPropertyFormat.Precision = sPrecision
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kNumberPropertyType
                oUserParameter.CustomPropertyFormat.ShowTrailingZeros = True
                oUserParameter.CustomPropertyFormat.ShowUnitsString = bShowUnits
                ' The exported property uses the unit the parameter actually ended up with, not
                ' the requested one, so the two cannot differ.
                oUserParameter.CustomPropertyFormat.Units = oUserParameter.Units
            End If
            WriteUserParameter = oUserParameter
        Catch ex As Exception
            ' Any failure on either path, for example when AddByValue rejects a name that is
            ' already taken, shows this error box naming the parameter and document and then
            ' returns Nothing. Callers must check for Nothing before using the result.
            MessageBoxError("Der fx-Parameter " & sParameterName & " in " & oPartDoc.DisplayName & " konnte nicht erstellt werden." & vbCrLf & vbCrLf & "Bitte prüfen Sie, ob versehentlich ein gleichnamiger fx-Parameter über eine abgeleitete Komponente importiert wurde.")
            WriteUserParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same create-or-update logic as the part overload above, but the unit is given as a unit
    ''' string that Inventor parses. A string it does not accept throws and ends in the error box.
    ''' </summary>
    Public Function WriteUserParameter(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String, ByVal dParameterValue As Double, ByVal sUnits As String, Optional ByVal bExportParameter As Boolean = True, Optional ByVal sComment As String = "", Optional ByVal bShowUnits As Boolean = True, Optional sPrecision As Inventor.CustomPropertyPrecisionEnum = Inventor.CustomPropertyPrecisionEnum.kOneDecimalPlacePrecision) As Inventor.UserParameter
        Try
            Dim oUserParameter As Inventor.UserParameter = Nothing
            If oPartDoc.ComponentDefinition.Parameters.UserParameters.Count > 0 Then
                For Each oUserParameter In oPartDoc.ComponentDefinition.Parameters.UserParameters
                    If UCase(oUserParameter.Name) = UCase(sParameterName) Then
                        oUserParameter.Value = dParameterValue
                        ' An existing parameter takes the unit string as given, so a case-only
                        ' name match can also change its unit.
                        oUserParameter.Units = sUnits
                        If bExportParameter = True Then
                            oUserParameter.ExposedAsProperty = True
                        End If
                        oUserParameter.Comment = sComment
                        WriteUserParameter = oUserParameter
                        Exit Function
                    End If
                Next
            End If
            oUserParameter = oPartDoc.ComponentDefinition.Parameters.UserParameters.AddByValue(sParameterName, dParameterValue, sUnits)
            oUserParameter.Comment = sComment
            If bExportParameter = True Then
                oUserParameter.ExposedAsProperty = True
                oUserParameter.CustomPropertyFormat.Precision = sPrecision
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kNumberPropertyType
                oUserParameter.CustomPropertyFormat.ShowTrailingZeros = True
                oUserParameter.CustomPropertyFormat.ShowUnitsString = bShowUnits
                oUserParameter.CustomPropertyFormat.Units = oUserParameter.Units
            End If
            WriteUserParameter = oUserParameter
        Catch ex As Exception
            MessageBoxError("Der fx-Parameter " & sParameterName & " in " & oPartDoc.DisplayName & " konnte nicht erstellt werden." & vbCrLf & vbCrLf & "Bitte prüfen Sie, ob versehentlich ein gleichnamiger fx-Parameter über eine abgeleitete Komponente importiert wurde.")
            WriteUserParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Drawing version of the create-or-update logic; drawings have no ComponentDefinition, so the
    ''' user parameters are reached directly through the document's Parameters.
    ''' </summary>
    Public Function WriteUserParameter(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sParameterName As String, ByVal dParameterValue As Double, ByVal oUnits As Inventor.UnitsTypeEnum, Optional ByVal bExportParameter As Boolean = True, Optional ByVal sComment As String = "", Optional ByVal bShowUnits As Boolean = True, Optional sPrecision As Inventor.CustomPropertyPrecisionEnum = Inventor.CustomPropertyPrecisionEnum.kOneDecimalPlacePrecision) As Inventor.UserParameter
        Try
            Dim oUserParameter As Inventor.UserParameter
            ' An empty collection skips the search, and the parameter is created below.
            If oDrawDoc.Parameters.UserParameters.Count > 0 Then
                For Each oUserParameter In oDrawDoc.Parameters.UserParameters
                    If UCase(oUserParameter.Name) = UCase(sParameterName) Then
                        oUserParameter.Value = dParameterValue
                        oUserParameter.Units = oUnits
                        If bExportParameter = True Then
                            oUserParameter.ExposedAsProperty = True
                        End If
                        oUserParameter.Comment = sComment
                        WriteUserParameter = oUserParameter
                        Exit Function
                    End If
                Next
            End If
            oUserParameter = oDrawDoc.Parameters.UserParameters.AddByValue(sParameterName, dParameterValue, oUnits)
            oUserParameter.Comment = sComment
            If bExportParameter = True Then
                oUserParameter.ExposedAsProperty = True
                oUserParameter.CustomPropertyFormat.Precision = sPrecision
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kNumberPropertyType
                oUserParameter.CustomPropertyFormat.ShowTrailingZeros = True
                oUserParameter.CustomPropertyFormat.ShowUnitsString = bShowUnits
                oUserParameter.CustomPropertyFormat.Units = oUserParameter.Units
            End If
            WriteUserParameter = oUserParameter
        Catch ex As Exception
            MessageBoxError("Der fx-Parameter " & sParameterName & " in " & oDrawDoc.DisplayName & " konnte nicht erstellt werden." & vbCrLf & vbCrLf & "Bitte prüfen Sie, ob versehentlich ein gleichnamiger fx-Parameter über eine abgeleitete Komponente importiert wurde.")
            WriteUserParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Assembly version of the create-or-update logic, reached through the assembly's
    ''' ComponentDefinition like the part overload.
    ''' </summary>
    Public Function WriteUserParameter(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sParameterName As String, ByVal dParameterValue As Double, ByVal oUnits As Inventor.UnitsTypeEnum, Optional ByVal bExportParameter As Boolean = True, Optional ByVal sComment As String = "", Optional ByVal bShowUnits As Boolean = True, Optional sPrecision As Inventor.CustomPropertyPrecisionEnum = Inventor.CustomPropertyPrecisionEnum.kOneDecimalPlacePrecision) As Inventor.UserParameter
        Try
            Dim oUserParameter As Inventor.UserParameter
            ' The lookup and the update rules match the part overload, including export being only
            ' switched on for existing parameters.
            If oAssyDoc.ComponentDefinition.Parameters.UserParameters.Count > 0 Then
                For Each oUserParameter In oAssyDoc.ComponentDefinition.Parameters.UserParameters
                    If UCase(oUserParameter.Name) = UCase(sParameterName) Then
                        oUserParameter.Value = dParameterValue
                        oUserParameter.Units = oUnits
                        If bExportParameter = True Then
                            oUserParameter.ExposedAsProperty = True
                        End If
                        oUserParameter.Comment = sComment
                        WriteUserParameter = oUserParameter
                        Exit Function
                    End If
                Next
            End If
            oUserParameter = oAssyDoc.ComponentDefinition.Parameters.UserParameters.AddByValue(sParameterName, dParameterValue, oUnits)
            oUserParameter.Comment = sComment
            If bExportParameter = True Then
                oUserParameter.ExposedAsProperty = True
                oUserParameter.CustomPropertyFormat.Precision = sPrecision
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kNumberPropertyType
                oUserParameter.CustomPropertyFormat.ShowTrailingZeros = True
                oUserParameter.CustomPropertyFormat.ShowUnitsString = bShowUnits
                oUserParameter.CustomPropertyFormat.Units = oUserParameter.Units
            End If
            WriteUserParameter = oUserParameter
        Catch ex As Exception
            MessageBoxError("Der fx-Parameter " & sParameterName & " in " & oAssyDoc.DisplayName & " konnte nicht erstellt werden." & vbCrLf & vbCrLf & "Bitte prüfen Sie, ob versehentlich ein gleichnamiger fx-Parameter über eine abgeleitete Komponente importiert wurde.")
            WriteUserParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a general document to the typed overload. Only the UnitsTypeEnum form is offered
    ''' here; there is no general-document form taking a unit string.
    ''' </summary>
    Public Function WriteUserParameter(ByVal oDoc As Inventor.Document,
                                       ByVal sParameterName As String, ByVal dParameterValue As Double, ByVal oUnits As Inventor.UnitsTypeEnum,
                                       Optional ByVal bExportParameter As Boolean = True, Optional ByVal sComment As String = "", Optional ByVal bShowUnits As Boolean = True,
                                       Optional sPrecision As Inventor.CustomPropertyPrecisionEnum = Inventor.CustomPropertyPrecisionEnum.kOneDecimalPlacePrecision) As Inventor.UserParameter
        Try
            Dim oUserParameter As Inventor.UserParameter = Nothing
            ' A document is only one of these kinds, so at most one of the three branches runs.
            ' Any other kind, for example a presentation, matches none and gets Nothing with no
            ' error box.
            Dim oPartDoc As Inventor.PartDocument = TryCast(oDoc, Inventor.PartDocument)
            If Not oPartDoc Is Nothing Then
                oUserParameter = WriteUserParameter(oPartDoc, sParameterName, dParameterValue, oUnits, bExportParameter, sComment, bShowUnits, sPrecision)
            End If
            Dim oAssyDoc As Inventor.AssemblyDocument = TryCast(oDoc, Inventor.AssemblyDocument)
            If Not oAssyDoc Is Nothing Then
                oUserParameter = WriteUserParameter(oAssyDoc, sParameterName, dParameterValue, oUnits, bExportParameter, sComment, bShowUnits, sPrecision)
            End If
            Dim oDrawDoc As Inventor.DrawingDocument = TryCast(oDoc, Inventor.DrawingDocument)
            If Not oDrawDoc Is Nothing Then
                oUserParameter = WriteUserParameter(oDrawDoc, sParameterName, dParameterValue, oUnits, bExportParameter, sComment, bShowUnits, sPrecision)
            End If
            ' Each typed overload catches its own exceptions and shows its own message, so a
            ' failure there gives Nothing without a second box from this method.
            Return oUserParameter
        Catch ex As Exception
            ' Reached only for a failure in this method itself, such as oDoc being Nothing;
            ' oDoc.DisplayName then throws again inside the catch, and that exception goes to the
            ' caller.
            MessageBoxError("Der fx-Parameter " & sParameterName & " in " & oDoc.DisplayName & " konnte nicht erstellt werden." & vbCrLf & vbCrLf & "Bitte prüfen Sie, ob versehentlich ein gleichnamiger fx-Parameter über eine abgeleitete Komponente importiert wurde.")
            Return Nothing
        End Try
    End Function

#End Region

#Region "fx-Parameter - Export Einstellungen ändern"

    ''' <summary>
    ''' Switches an existing user parameter's exported custom property to text type with zero
    ''' decimal places. True means no exception occurred, not that anything changed.
    ''' </summary>
    Public Function CheckUserParameterExportOptions(ByVal oDoc As Inventor.Document, ByVal sParameterName As String) As Boolean
        Try
            ' set a reference to the part document
            Dim oCompDef As Inventor.PartComponentDefinition = TryCast(oDoc.componentdefinition, Inventor.PartComponentDefinition)
            ' oDoc.componentdefinition is resolved at run time, so an assembly gives a non-part
            ' definition that TryCast turns into Nothing and returns True untouched. A drawing has
            ' no such member, so the call throws and the result is False.
            If Not oCompDef Is Nothing Then
                ' Item looks the parameter up by name; an unknown name throws and gives False.
                Dim oUserParameter As Inventor.UserParameter
                ' set reference to the user parameter
                oUserParameter = oCompDef.Parameters.UserParameters.Item(sParameterName)
                ' set CustomPropertyFormat parameters for desired state
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kTextPropertyType
                ' Unlike the typed overloads, this version does not check CustomPropertyFormat for
                ' Nothing; if it is missing the access throws and the result is False.
                oUserParameter.CustomPropertyFormat.Precision = Inventor.CustomPropertyPrecisionEnum.kZeroDecimalPlacePrecision
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Part version: an unknown name throws in Item and gives False. A parameter without a
    ''' custom-property format is left alone and still gives True.
    ''' </summary>
    Public Function CheckUserParameterExportOptions(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String) As Boolean
        Try
            ' set reference to the user parameter
            Dim oUserParameter As Inventor.UserParameter
            oUserParameter = oPartDoc.ComponentDefinition.Parameters.UserParameters.Item(sParameterName)
            ' set CustomPropertyFormat parameters for desired state
            If oUserParameter.CustomPropertyFormat IsNot Nothing Then
                ' Type and precision are set in this order on the existing format; no other format
                ' setting (units, trailing zeros) is changed.
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kTextPropertyType
                oUserParameter.CustomPropertyFormat.Precision = Inventor.CustomPropertyPrecisionEnum.kZeroDecimalPlacePrecision
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drawing version; the parameter comes from the document's own Parameters because drawings
    ''' have no component definition.
    ''' </summary>
    Public Function CheckUserParameterExportOptions(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sParameterName As String) As Boolean
        Try
            ' set reference to the user parameter
            Dim oUserParameter As Inventor.UserParameter
            oUserParameter = oDrawDoc.Parameters.UserParameters.Item(sParameterName)

            ' set CustomPropertyFormat parameters for desired state
            If oUserParameter.CustomPropertyFormat IsNot Nothing Then
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kTextPropertyType
                oUserParameter.CustomPropertyFormat.Precision = Inventor.CustomPropertyPrecisionEnum.kZeroDecimalPlacePrecision
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Assembly version, reached through the assembly's ComponentDefinition; the results match the
    ''' part overload.
    ''' </summary>
    Public Function CheckUserParameterExportOptions(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sParameterName As String) As Boolean
        Try
            ' set reference to the user parameter
            Dim oUserParameter As Inventor.UserParameter
            oUserParameter = oAssyDoc.ComponentDefinition.Parameters.UserParameters.Item(sParameterName)

            ' set CustomPropertyFormat parameters for desired state
            If oUserParameter.CustomPropertyFormat IsNot Nothing Then
                oUserParameter.CustomPropertyFormat.PropertyType = Inventor.CustomPropertyTypeEnum.kTextPropertyType
                oUserParameter.CustomPropertyFormat.Precision = Inventor.CustomPropertyPrecisionEnum.kZeroDecimalPlacePrecision
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "fx-Parameter - Allgemein"

    ''' <summary>
    ''' Dispatches to the typed overload matching the document's kind. Any other kind of document
    ''' gives False, the same as a name that is not found.
    ''' </summary>
    Public Function CheckExistUserParameter(ByVal oDoc As Inventor.Document, ByVal sParameterName As String) As Boolean
        Try
            Dim oPartDoc As Inventor.PartDocument = TryCast(oDoc, Inventor.PartDocument)
            If Not oPartDoc Is Nothing Then
                Return CheckExistUserParameter(oPartDoc, sParameterName)
            End If
            Dim oAssyDoc As Inventor.AssemblyDocument = TryCast(oDoc, Inventor.AssemblyDocument)
            If Not oAssyDoc Is Nothing Then
                Return CheckExistUserParameter(oAssyDoc, sParameterName)
            End If
            Dim oDrawDoc As Inventor.DrawingDocument = TryCast(oDoc, Inventor.DrawingDocument)
            If Not oDrawDoc Is Nothing Then
                Return CheckExistUserParameter(oDrawDoc, sParameterName)
            End If
            ' Reached only when none of the three casts succeeded.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scans all user parameters and stops at the first one whose upper-cased name equals the
    ''' upper-cased search name; an empty collection gives False.
    ''' </summary>
    Public Function CheckExistUserParameter(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String) As Boolean
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oPartDoc.ComponentDefinition.Parameters.UserParameters
                ' A Nothing search name throws in ToUpper and is reported as False by the catch.
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CheckExistUserParameter(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sParameterName As String) As Boolean
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oDrawDoc.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CheckExistUserParameter(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sParameterName As String) As Boolean
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oAssyDoc.ComponentDefinition.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a user parameter's value for any supported document kind. 0 stands for not found,
    ''' unsupported document and error alike, so callers that must tell these apart from a real zero
    ''' should ask CheckExistUserParameter first.
    ''' </summary>
    Public Function ReadUserParameterValue(ByVal oDoc As Inventor.Document, ByVal sParameterName As String) As Double
        Try
            Dim oPartDoc As Inventor.PartDocument = TryCast(oDoc, Inventor.PartDocument)
            If Not oPartDoc Is Nothing Then
                Return ReadUserParameterValue(oPartDoc, sParameterName)
            End If
            Dim oAssyDoc As Inventor.AssemblyDocument = TryCast(oDoc, Inventor.AssemblyDocument)
            If Not oAssyDoc Is Nothing Then
                Return ReadUserParameterValue(oAssyDoc, sParameterName)
            End If
            Dim oDrawDoc As Inventor.DrawingDocument = TryCast(oDoc, Inventor.DrawingDocument)
            If Not oDrawDoc Is Nothing Then
                Return ReadUserParameterValue(oDrawDoc, sParameterName)
            End If
            ' A document of another kind falls through to 0.
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw Value of the first case-insensitive name match, converted to Double; no unit
    ''' conversion takes place here.
    ''' </summary>
    Public Function ReadUserParameterValue(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String) As Double
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oPartDoc.ComponentDefinition.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    ' With several parameters differing only in case, the first in collection
                    ' order wins.
                    Return oUserParameter.Value
                End If
            Next
            ' A missing name gives 0, just like a parameter whose value is really zero.
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ReadUserParameterValue(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sParameterName As String) As Double
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oDrawDoc.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    Return oUserParameter.Value
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ReadUserParameterValue(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sParameterName As String) As Double
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oAssyDoc.ComponentDefinition.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    Return oUserParameter.Value
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Part-only lookup of a parameter's unit string. Unlike the value readers, it returns Nothing
    ''' rather than "" when the name is missing or an error occurs.
    ''' </summary>
    Public Function ReadUserParameterUnits(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String) As String
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oPartDoc.ComponentDefinition.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    Return oUserParameter.Units
                End If
            Next
            ' Nothing here lets callers tell "not found" apart from any unit string.
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes a user parameter from any supported document kind. False covers not found,
    ''' unsupported document and a failed Delete.
    ''' </summary>
    Public Function DeleteUserParameter(ByVal oDoc As Inventor.Document, ByVal sParameterName As String) As Boolean
        Try
            Dim oPartDoc As Inventor.PartDocument = TryCast(oDoc, Inventor.PartDocument)
            If Not oPartDoc Is Nothing Then
                Return DeleteUserParameter(oPartDoc, sParameterName)
            End If
            Dim oAssyDoc As Inventor.AssemblyDocument = TryCast(oDoc, Inventor.AssemblyDocument)
            If Not oAssyDoc Is Nothing Then
                Return DeleteUserParameter(oAssyDoc, sParameterName)
            End If
            Dim oDrawDoc As Inventor.DrawingDocument = TryCast(oDoc, Inventor.DrawingDocument)
            If Not oDrawDoc Is Nothing Then
                Return DeleteUserParameter(oDrawDoc, sParameterName)
            End If
            ' A document of another kind deletes nothing and gives False.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the first user parameter whose name matches without regard to case; only one
    ''' parameter is removed even if several differ only in case.
    ''' </summary>
    Public Function DeleteUserParameter(ByVal oPartDoc As Inventor.PartDocument, ByVal sParameterName As String) As Boolean
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oPartDoc.ComponentDefinition.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    ' The method returns at once after Delete, so the For Each never moves on over
                    ' the changed collection. If Delete throws, the catch gives False.
                    oUserParameter.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DeleteUserParameter(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sParameterName As String) As Boolean
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oDrawDoc.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    oUserParameter.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DeleteUserParameter(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sParameterName As String) As Boolean
        Try
            Dim oUserParameter As Inventor.UserParameter
            For Each oUserParameter In oAssyDoc.ComponentDefinition.Parameters.UserParameters
                If oUserParameter.Name.ToUpper = sParameterName.ToUpper Then
                    oUserParameter.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Benutzereigenschaften - Allgemein"

    ''' <summary>
    ''' Removes the first property whose name matches without case from the property set selected by
    ''' the fixed GUID key. The same set is used by every user-property method below, and any
    ''' document type with that set works here.
    ''' </summary>
    Public Function DeleteUserProperty(ByVal oDoc As Inventor.Document, ByVal sPropertyName As String) As Boolean
        Try
            ' Item throws if the document has no set with this key, which ends in False.
            Dim oPropertySet As Inventor.PropertySet = oDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    ' Returning right after Delete avoids continuing the enumeration over a set
                    ' that has just changed.
                    oProperty.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Typed copy of the general-document version with identical behaviour: first case-insensitive
    ''' match deleted, False when not found or on error.
    ''' </summary>
    Public Function DeleteUserProperty(ByVal oPartDoc As Inventor.PartDocument, ByVal sPropertyName As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oPartDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    oProperty.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Assembly copy of the same delete logic on the same property set.
    ''' </summary>
    Public Function DeleteUserProperty(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sPropertyName As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oAssyDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    oProperty.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drawing copy of the same delete logic on the same property set.
    ''' </summary>
    Public Function DeleteUserProperty(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sPropertyName As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oDrawDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    oProperty.Delete()
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Benutzereigenschaften - Lesen\Schreiben"

    ''' <summary>
    ''' Reads a property from the GUID-keyed set for any supported document kind and returns its
    ''' value as text. Unsupported kinds, missing properties and errors all give "".
    ''' </summary>
    Public Function ReadUserPropertyValue(ByVal oDoc As Inventor.Document, ByVal sPropertyName As String) As String
        Try
            ' Sets the default result first, so a document matching none of the casts returns "".
            ReadUserPropertyValue = ""
            Dim oPartDoc As Inventor.PartDocument = TryCast(oDoc, Inventor.PartDocument)
            If Not oPartDoc Is Nothing Then
                ' At most one of the three typed calls runs, because a document is only one kind,
                ' so later branches never overwrite an earlier result.
                ReadUserPropertyValue = ReadUserPropertyValue(oPartDoc, sPropertyName)
            End If
            Dim oAssyDoc As Inventor.AssemblyDocument = TryCast(oDoc, Inventor.AssemblyDocument)
            If Not oAssyDoc Is Nothing Then
                ReadUserPropertyValue = ReadUserPropertyValue(oAssyDoc, sPropertyName)
            End If
            Dim oDrawDoc As Inventor.DrawingDocument = TryCast(oDoc, Inventor.DrawingDocument)
            If Not oDrawDoc Is Nothing Then
                ReadUserPropertyValue = ReadUserPropertyValue(oDrawDoc, sPropertyName)
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the first case-insensitive match's value via ToString, so numbers, dates and
    ''' booleans come back as their string forms in the current culture.
    ''' </summary>
    Public Function ReadUserPropertyValue(ByVal oPartDoc As Inventor.PartDocument, ByVal sPropertyName As String) As String
        Try
            Dim oPropertySet As Inventor.PropertySet = oPartDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    ' A property whose Value is Nothing throws in ToString and is reported as "",
                    ' the same as a missing property.
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadUserPropertyValue(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sPropertyName As String) As String
        Try
            Dim oPropertySet As Inventor.PropertySet = oAssyDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadUserPropertyValue(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sPropertyName As String) As String
        Try
            Dim oPropertySet As Inventor.PropertySet = oDrawDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Creates or updates a text property in the GUID-keyed set. The lookup ignores case, so
    ''' writing "material" updates an existing "Material" instead of adding a second property.
    ''' </summary>
    Public Function WriteUserPropertyValue(ByVal oDoc As Inventor.Document, ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            ' This overload works for any document type carrying that set; the typed overloads
            ' below do the same.
            Dim oPropertySet As Inventor.PropertySet = oDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    ' An existing property gets the string as its new Value whatever type it had
                    ' before; if Inventor refuses the assignment, the result is False.
                    oProperty.Value = sPropertyValue
                    Return True
                End If
            Next
            ' Add takes the value first and the name second. The new property is created from a
            ' String, so it starts out as a text property. Both the update and the add path give
            ' True.
            oPropertySet.Add(sPropertyValue, sPropertyName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drawing copy of the create-or-update logic on the same property set.
    ''' </summary>
    Public Function WriteUserPropertyValue(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oDrawDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    oProperty.Value = sPropertyValue
                    Return True
                End If
            Next
            oPropertySet.Add(sPropertyValue, sPropertyName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function WriteUserPropertyValue(ByVal oPartDoc As Inventor.PartDocument, ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oPartDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    oProperty.Value = sPropertyValue
                    Return True
                End If
            Next
            oPropertySet.Add(sPropertyValue, sPropertyName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function WriteUserPropertyValue(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oAssyDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    oProperty.Value = sPropertyValue
                    Return True
                End If
            Next
            oPropertySet.Add(sPropertyValue, sPropertyName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Prüfen Benutzereigenschaften"

    ''' <summary>
    ''' True when the GUID-keyed set holds a property whose name matches without case. A missing set
    ''' or a Nothing name throws and gives False.
    ''' </summary>
    Public Function CheckExistUserProperty(ByVal oDoc As Inventor.Document, ByVal sPropertyName As String) As Boolean
        Try
            ' This general-document version serves every document type; the typed versions below
            ' do the same work.
            Dim oPropertySet As Inventor.PropertySet = oDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CheckExistUserProperty(ByVal oPartDoc As Inventor.PartDocument, ByVal sPropertyName As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oPartDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CheckExistUserProperty(ByVal oAssyDoc As Inventor.AssemblyDocument, ByVal sPropertyName As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oAssyDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CheckExistUserProperty(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sPropertyName As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oDrawDoc.PropertySets.Item("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Eigenschaft auslesen (allgemein)"

    ''' <summary>
    ''' Reads a property by name from any property set the caller names; the set string goes
    ''' straight to PropertySets.Item. The match ignores case, and the value comes back through
    ''' ToString.
    ''' </summary>
    Public Function ReadPropertyValue(ByVal oDoc As Inventor.Document, ByVal sPropertySetName As String, ByVal sPropertyName As String) As String
        Try
            ' An unknown set name throws here, which ends in "", the same result as a missing
            ' property.
            Dim oPropertySet As Inventor.PropertySet = oDoc.PropertySets.Item(sPropertySetName)
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    ' A property with a Nothing value throws in ToString and also gives "".
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Part version of the same lookup; only the document, set name and property name affect the
    ''' result.
    ''' </summary>
    Public Function ReadPropertyValue(ByVal oPartDoc As Inventor.PartDocument, ByVal sPropertySetName As String, ByVal sPropertyName As String, ByVal sPropertyValue As String) As String
        Try
            Dim oPropertySet As Inventor.PropertySet = oPartDoc.PropertySets.Item(sPropertySetName)
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadPropertyValue(ByVal oAssDoc As Inventor.AssemblyDocument, ByVal sPropertySetName As String, ByVal sPropertyName As String, ByVal sPropertyValue As String) As String
        Try
            Dim oPropertySet As Inventor.PropertySet = oAssDoc.PropertySets.Item(sPropertySetName)
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadPropertyValue(ByVal oDrawDoc As Inventor.DrawingDocument, ByVal sPropertySetName As String, ByVal sPropertyName As String, ByVal sPropertyValue As String) As String
        Try
            Dim oPropertySet As Inventor.PropertySet = oDrawDoc.PropertySets.Item(sPropertySetName)
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    Return oProperty.Value.ToString
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Sets a property in the set named Design Tracking Properties only if it already exists; no
    ''' new property is ever added. True means the property was found, whether or not its value
    ''' changed.
    ''' </summary>
    Public Function UpdateDesignTrackingPropertyValue(ByVal oDoc As Inventor.Document, ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim oPropertySet As Inventor.PropertySet = oDoc.PropertySets.Item("Design Tracking Properties")
            For Each oProperty As Inventor.Property In oPropertySet
                If oProperty.Name.ToUpper = sPropertyName.ToUpper Then
                    ' The write is skipped when the string form already equals the new text, so an
                    ' unchanged value is not assigned again. A Nothing value throws in ToString
                    ' and gives False.
                    If Not oProperty.Value.ToString = sPropertyValue Then
                        oProperty.Value = sPropertyValue
                    End If
                    Return True
                End If
            Next
            ' No property with that name exists in the set.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Dokumentname auslesen"

    ''' <summary>
    ''' Returns the file name of the document without its path and its last four characters. For
    ''' example, a last path piece "Bracket.ipt" (11 characters) gives Left(…, 7) = "Bracket".
    ''' </summary>
    Public Function GetDocumentName(ByRef oDoc As Inventor.Document) As String
        Try
            Dim sFullPath As String
            Dim sFilename() As String
            ' FullDocumentName is read as is; the document itself is not changed even though it is
            ' passed ByRef.
            sFullPath = oDoc.FullDocumentName
            ' After splitting at each Chr(92) character, UBound points at the last piece, which is
            ' the only one used.
            sFilename = Split(sFullPath, Chr(92))
            ' Exactly four characters are always cut, whatever the extension. A last piece shorter
            ' than four characters makes Left throw, and the catch then returns Nothing.
            GetDocumentName = Left(sFilename(UBound(sFilename)), Len(sFilename(UBound(sFilename))) - 4)
        Catch ex As Exception
            GetDocumentName = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Drawing overload with the same splitting and four-character cut as the general-document
    ''' version above.
    ''' </summary>
    Public Function GetDocumentName(ByRef oDoc As Inventor.DrawingDocument) As String
        Try
            Dim sFullPath As String
            Dim sFilename() As String
            sFullPath = oDoc.FullDocumentName()
            sFilename = Split(sFullPath, Chr(92))
            GetDocumentName = Left(sFilename(UBound(sFilename)), Len(sFilename(UBound(sFilename))) - 4)
        Catch ex As Exception
            GetDocumentName = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the property with id 29 from the set named Design Tracking Properties and returns it
    ''' as text; a missing set, a missing id or a Nothing value gives "".
    ''' </summary>
    Public Function GetPropertyDescription(ByVal oPartDoc As Inventor.PartDocument) As String
        Try
            Dim oPropSet As Inventor.PropertySet = oPartDoc.PropertySets.Item("Design Tracking Properties")
            ' ItemByPropId looks the property up by its numeric id rather than its name, so the
            ' lookup does not depend on the display name.
            Dim oProp As Inventor.Property = oPropSet.ItemByPropId(29)
            Return oProp.Value.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetPropertyDescription(ByVal oAssyDoc As Inventor.AssemblyDocument) As String
        Try
            Dim oPropSet As Inventor.PropertySet = oAssyDoc.PropertySets.Item("Design Tracking Properties")
            Dim oProp As Inventor.Property = oPropSet.ItemByPropId(29)
            Return oProp.Value.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region

#Region "MessageBox-Anzeige"

    ''' <summary>
    ''' Information box with only an OK button, so the result is always the OK value; the caption
    ''' defaults to myCaption.
    ''' </summary>
    Public Function MessageBoxInfo(ByVal sText As String, Optional ByVal sCaption As String = Nothing) As System.Windows.Forms.DialogResult
        ' Only Nothing falls back to the default title; an explicit "" is shown as an empty title.
        If sCaption Is Nothing Then
            sCaption = myCaption
        End If
        Return MessageBox.Show(sText, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function

    ''' <summary>
    ''' Error box with only an OK button; the write and face methods above use it to report failures
    ''' with the default caption.
    ''' </summary>
    Public Function MessageBoxError(ByVal sText As String, Optional ByVal sCaption As String = Nothing) As System.Windows.Forms.DialogResult
        If sCaption Is Nothing Then
            sCaption = myCaption
        End If
        Return MessageBox.Show(sText, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function

    ''' <summary>
    ''' Returns Yes or No; the caller decides what each answer means.
    ''' </summary>
    Public Function MessageBoxQuestionYesNo(ByVal sText As String, Optional ByVal sCaption As String = Nothing) As System.Windows.Forms.DialogResult
        If sCaption Is Nothing Then
            sCaption = myCaption
        End If
        Return MessageBox.Show(sText, sCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' Returns Yes, No or Cancel; closing the box with the window close button also gives Cancel.
    ''' </summary>
    Public Function MessageBoxQuestionYesNoCancel(ByVal sText As String, Optional ByVal sCaption As String = Nothing) As System.Windows.Forms.DialogResult
        If sCaption Is Nothing Then
            sCaption = myCaption
        End If
        Return MessageBox.Show(sText, sCaption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' Shows this assembly's name, version, build and install folder in an information box with the
    ''' default caption.
    ''' </summary>
    Public Sub ShowVersion()
        Dim oVersion As System.Version = My.Application.Info.Version
        Dim sText As String = "Anwendung: " & My.Application.Info.AssemblyName & vbCrLf
        sText = sText & "Version: " & oVersion.Major & "." & oVersion.Minor & "." & oVersion.Build & vbCrLf
        sText = sText & "Build: " & oVersion.Revision & vbCrLf
        sText = sText & "Installationspfad: " & My.Application.Info.DirectoryPath
        MessageBoxInfo(sText)
    End Sub

    ''' <summary>
    ''' Opens a file or path through Process.Start, which hands it to whatever program the system
    ''' links to it; the method does not wait for that program.
    ''' </summary>
    Public Function OpenDocument(ByVal DocName As String) As Boolean
        Try
            ' True means only that the start request succeeded. Any exception, such as a missing
            ' file or no linked program, gives False without a message.
            Call Process.Start(DocName)
            Return True
        Catch
            Return False
        End Try
    End Function

#End Region

End Class
