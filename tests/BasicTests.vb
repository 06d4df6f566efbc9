''' <summary>
''' Basic's public calls on the stand-in host's documents.
''' </summary>
Public Class BasicTests
    ''' <summary>
    ''' Property set key where the tests expect user properties to land; ReadPropertyValue with this
    ''' key must return what WriteUserPropertyValue stored, and the drawing's set under it must hold
    ''' exactly one entry.
    ''' </summary>
    Private Const UserSet As String = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"
    Private ReadOnly myApplication As New Inventor.Application("/workspace")
    ''' <summary>
    ''' One Basic instance is shared by every test in the class and bound to the application created
    ''' just above.
    ''' </summary>
    Private ReadOnly myBasic As New Global.ModDialogFolder.Basic(myApplication, Global.ModDialogFolder.AddInClientID(), "Test")

    Private Function NewDocument(ByVal type As Inventor.DocumentTypeEnum) As Inventor.Document
        Return myApplication.Documents.Add(type)
    End Function

    <Fact>
    Public Sub WriteUserParameter_CreatesThenUpdatesInAnyLetterCase_OnEveryKindOfDocument()
        ' The same create-then-update sequence runs once for each of the part, assembly and
        ' drawing document kinds, so each kind gets a fresh document.
        For Each type As Inventor.DocumentTypeEnum In {Inventor.DocumentTypeEnum.kPartDocumentObject, Inventor.DocumentTypeEnum.kAssemblyDocumentObject, Inventor.DocumentTypeEnum.kDrawingDocumentObject}
            Dim document As Inventor.Document = NewDocument(type)
            ' A new parameter created with exposure requested must come back exposed as a number
            ' property; for the value 2.5 the expected precision is one decimal place.
            Dim created As Inventor.UserParameter = myBasic.WriteUserParameter(document, "Laenge", 2.5, Inventor.UnitsTypeEnum.kMillimeterLengthUnits, True, "alt")
            Assert.True(created.ExposedAsProperty)
            Assert.Equal(Inventor.CustomPropertyTypeEnum.kNumberPropertyType, created.CustomPropertyFormat.PropertyType)
            Assert.Equal(Inventor.CustomPropertyPrecisionEnum.kOneDecimalPlacePrecision, created.CustomPropertyFormat.Precision)

            ' An update that names the parameter in a different letter case must find the existing
            ' object rather than add a second one, and leave no value in its comment.
            Dim updated As Inventor.UserParameter = myBasic.WriteUserParameter(document, "LAENGE", 4.0, Inventor.UnitsTypeEnum.kMillimeterLengthUnits)
            Assert.Same(created, updated)
            Assert.Equal(4.0, myBasic.ReadUserParameterValue(document, "laenge"))
            Assert.Equal("", updated.Comment)
            ' The stored name keeps the casing it was created with, not the casing used by the
            ' update.
            Assert.Equal("Laenge", updated.Name)
        Next
    End Sub

    <Fact>
    Public Sub WriteUserParameter_ShowsItsMessage_WhenTheHostRefusesTheParameter()
        ' The part has an empty file name, which is why the expected message has nothing between
        ' "in" and "konnte".
        Dim part As Inventor.PartDocument = New Inventor.PartDocument("")
        Using boxes As New MessageBoxes
            ' A name the host refuses makes WriteUserParameter return Nothing instead of throwing.
            Assert.Null(myBasic.WriteUserParameter(part, "2 Laenge", 1.0, Inventor.UnitsTypeEnum.kMillimeterLengthUnits))
            ' Exactly one message box must be shown, and its text starts with the German failure
            ' sentence.
            Assert.StartsWith("Der fx-Parameter 2 Laenge in  konnte nicht erstellt werden.", Assert.Single(boxes.Texts))
        End Using
        ' A refused creation must not leave a partial parameter behind.
        Assert.Equal(0, part.ComponentDefinition.Parameters.UserParameters.Count)
    End Sub

    <Fact>
    Public Sub UserParameter_ReadCheckExportFormatAndDelete()
        Dim part As Inventor.PartDocument = New Inventor.PartDocument("")
        ' This overload takes the unit as a string; the unit then reads back unchanged, and later
        ' lookups ignore letter case.
        myBasic.WriteUserParameter(part, "Breite", 3.0, "mm")
        Assert.Equal("mm", myBasic.ReadUserParameterUnits(part, "breite"))
        Assert.True(myBasic.CheckExistUserParameter(part, "BREITE"))

        ' On an existing parameter the export check returns True and switches its format to a text
        ' property with zero decimal places; on a missing name it returns False.
        Assert.True(myBasic.CheckUserParameterExportOptions(CType(part, Inventor.Document), "Breite"))
        Dim format As Inventor.CustomPropertyFormat = part.ComponentDefinition.Parameters.UserParameters("Breite").CustomPropertyFormat
        Assert.Equal(Inventor.CustomPropertyTypeEnum.kTextPropertyType, format.PropertyType)
        Assert.Equal(Inventor.CustomPropertyPrecisionEnum.kZeroDecimalPlacePrecision, format.Precision)
        Assert.False(myBasic.CheckUserParameterExportOptions(part, "Hoehe"))

        ' Deletion also matches regardless of case; a second delete returns False, and reading a
        ' missing parameter's value yields 0.0.
        Assert.True(myBasic.DeleteUserParameter(CType(part, Inventor.Document), "breite"))
        Assert.False(myBasic.CheckExistUserParameter(part, "Breite"))
        Assert.False(myBasic.DeleteUserParameter(part, "Breite"))
        Assert.Equal(0.0, myBasic.ReadUserParameterValue(part, "Breite"))
    End Sub

    <Fact>
    Public Sub UserProperty_WriteReadCheckDelete()
        Dim drawing As Inventor.Document = NewDocument(Inventor.DocumentTypeEnum.kDrawingDocumentObject)
        Assert.True(myBasic.WriteUserPropertyValue(drawing, "Kunde", "A"))
        ' Writing with a different casing overwrites the same property, so the set still holds a
        ' single entry named "Kunde".
        Assert.True(myBasic.WriteUserPropertyValue(drawing, "KUNDE", "B"))
        Assert.Equal("B", myBasic.ReadUserPropertyValue(drawing, "kunde"))
        Assert.Equal("B", myBasic.ReadPropertyValue(drawing, UserSet, "Kunde"))
        Assert.Equal("Kunde", Assert.Single(drawing.PropertySets(UserSet).Cast(Of Inventor.Property)).Name)
        Assert.True(myBasic.CheckExistUserProperty(drawing, "Kunde"))
        ' A property that does not exist reads as an empty string, both before creation and after
        ' deletion.
        Assert.Equal("", myBasic.ReadUserPropertyValue(drawing, "Lieferant"))

        Assert.True(myBasic.DeleteUserProperty(drawing, "kunde"))
        Assert.False(myBasic.CheckExistUserProperty(drawing, "Kunde"))
        Assert.Equal("", myBasic.ReadUserPropertyValue(drawing, "Kunde"))
        Assert.False(myBasic.DeleteUserProperty(drawing, "Kunde"))
    End Sub

    <Fact>
    Public Sub UpdateDesignTrackingPropertyValue_ChangesOnlyAnExistingProperty()
        Dim part As New Inventor.PartDocument("")
        ' The lowercase name matches the document's existing description entry;
        ' GetPropertyDescription reads the new value back.
        Assert.True(myBasic.UpdateDesignTrackingPropertyValue(part, "description", "Welle"))
        Assert.Equal("Welle", myBasic.GetPropertyDescription(part))
        ' Updating never creates: an absent design tracking property makes the call return False
        ' and stays unreadable.
        Assert.False(myBasic.UpdateDesignTrackingPropertyValue(part, "Werkstoff", "Stahl"))
        Assert.Equal("", myBasic.ReadPropertyValue(part, "Design Tracking Properties", "Werkstoff"))
    End Sub

    <Fact>
    Public Sub GetDocumentName_IsTheFileNameWithoutItsExtension()
        ' The folder and the ".ipt" extension are both stripped.
        Assert.Equal("Bolt", myBasic.GetDocumentName(New Inventor.PartDocument("C:\Work\Bolt.ipt")))
    End Sub

    <Fact>
    Public Sub SetVisible_RestoresExactlyWhatSetUnvisibleHid()
        Dim part As New Inventor.PartDocument("")
        Dim definition As Inventor.PartComponentDefinition = part.ComponentDefinition
        ' Each browser object kind gets at least one visible item, and the sketches and work axes
        ' also get an already hidden item, so the test can tell restored items from untouched
        ' ones.
        definition.Sketches.Add(New Inventor.Sketch With {.Name = "Skizze1"})
        definition.Sketches.Add(New Inventor.Sketch With {.Name = "Skizze2", .Visible = False})
        definition.Sketches3D.Add(New Inventor.Sketch3D With {.Name = "3D-Skizze1"})
        definition.WorkAxes.Add(New Inventor.WorkAxis With {.Name = "X-Achse", .Visible = False})
        definition.WorkPlanes.Add(New Inventor.WorkPlane With {.Name = "Arbeitsebene1"})
        definition.WorkPoints.Add(New Inventor.WorkPoint With {.Name = "Arbeitspunkt1"})
        Dim surface As New Inventor.WorkSurface
        surface.SurfaceBodies.Add(New Inventor.SurfaceBody With {.Name = "Fläche1"})
        definition.WorkSurfaces.Add(surface)
        ' Order of the flattened list: Skizze1, Skizze2, 3D-Skizze1, X-Achse, Arbeitsebene1,
        ' Arbeitspunkt1, Fläche1.
        Dim all As Inventor.BrowserObject() = definition.Sketches.Cast(Of Inventor.BrowserObject).Concat(definition.Sketches3D).Concat(definition.WorkAxes).Concat(definition.WorkPlanes).Concat(definition.WorkPoints).Concat(surface.SurfaceBodies).ToArray()

        Dim hidden As ArrayList = myBasic.SetUnvisible(part)
        ' Only the five items that were visible are reported; Skizze2 and X-Achse were hidden
        ' already, so they are not listed.
        Assert.Equal({"Skizze1", "3D-Skizze1", "Arbeitsebene1", "Arbeitspunkt1", "Fläche1"}, hidden.Cast(Of String))
        Assert.All(all, Sub(item) Assert.False(item.Visible))

        myBasic.SetVisible(part, hidden)
        ' Against the flattened order, only Skizze2 and X-Achse stay hidden, matching the False
        ' entries in positions two and four.
        Assert.Equal({True, False, True, False, True, True, True}, all.Select(Function(item) item.Visible))
    End Sub

    <Fact>
    Public Sub GetSmallerFace_TakesTheSmallerOfTwoFaces_AndWarnsOtherwise()
        Dim small As New Inventor.Face(2.0), large As New Inventor.Face(5.0)
        ' The larger face is passed first, so the result cannot come from argument position alone.
        Assert.Same(small, myBasic.GetSmallerFace(New Inventor.Edge(large, small)))
        Using boxes As New MessageBoxes
            ' An edge with a single neighbouring face yields Nothing plus one warning box.
            Assert.Null(myBasic.GetSmallerFace(New Inventor.Edge(small)))
            Assert.Equal({"Die Kante soll zwei Nachbarflächen besitzen!"}, boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub GetRegistryString_ReadsTheCodeBaseUnderTheClientId()
        Dim keyName As String = "CLSID\" & myBasic.ClientId
        ' The key is removed first (False suppresses an error if it is absent), so the
        ' empty-string result for a missing key is checked from a known state.
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(keyName, False)
        Assert.Equal("", myBasic.GetRegistryString())
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(keyName & "\InprocServer32")
            key.SetValue("CodeBase", "file:///addins/ModDialogFolder.dll")
        End Using
        Try
            Assert.Equal("file:///addins/ModDialogFolder.dll", myBasic.GetRegistryString())
        Finally
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(keyName, False)
        End Try
    End Sub
End Class
