' Stand-in for the CAD host's API (the host itself is not rebuilt here): documents with their user
' parameters, property sets, sketches and work features, held as plain data.

Public Enum DocumentTypeEnum
    kPartDocumentObject
    kAssemblyDocumentObject
    kDrawingDocumentObject
End Enum

Public Enum UnitsTypeEnum
    kMillimeterLengthUnits = 11269
End Enum

Public Enum CustomPropertyTypeEnum
    kTextPropertyType
    kNumberPropertyType
End Enum

Public Enum CustomPropertyPrecisionEnum
    kZeroDecimalPlacePrecision
    kOneDecimalPlacePrecision
End Enum

Public Class Documents
    Inherits NamedCollection(Of Document)
    Private ReadOnly myApplication As Application

    Friend Sub New(ByVal application As Application)
        MyBase.New(Function(document, name) document.FullDocumentName = name)
        myApplication = application
    End Sub

    ''' <summary>
    ''' The file must exist; its extension gives the kind of document. The opened document becomes
    ''' the active one.
    ''' </summary>
    Public Function Open(ByVal fullDocumentName As String, Optional ByVal openVisible As Boolean = True) As Document
        If Not IO.File.Exists(fullDocumentName) Then Throw New IO.FileNotFoundException("Die Datei wurde nicht gefunden: " & fullDocumentName, fullDocumentName)
        Select Case IO.Path.GetExtension(fullDocumentName).ToLowerInvariant()
            Case ".ipt"
                Return Activate(New PartDocument(fullDocumentName))
            Case ".iam"
                Return Activate(New AssemblyDocument(fullDocumentName))
            Case ".idw", ".dwg"
                Return Activate(New DrawingDocument(fullDocumentName))
        End Select
        Throw New ArgumentException("Kein Dokument: " & fullDocumentName)
    End Function

    ''' <summary>
    ''' A new document, not saved yet, so its FullDocumentName is empty.
    ''' </summary>
    Public Function Add(ByVal documentType As DocumentTypeEnum) As Document
        Select Case documentType
            Case DocumentTypeEnum.kAssemblyDocumentObject
                Return Activate(New AssemblyDocument(""))
            Case DocumentTypeEnum.kDrawingDocumentObject
                Return Activate(New DrawingDocument(""))
        End Select
        Return Activate(New PartDocument(""))
    End Function

    ''' <summary>
    ''' Open and Add both end here, so the new document always becomes active and openVisible is
    ''' ignored. In the host, a document opened with openVisible False stays hidden and does not
    ''' become the active document.
    ''' </summary>
    Private Function Activate(ByVal document As Document) As Document
        myItems.Add(document)
        myApplication.ActiveDocument = document
        Return document
    End Function
End Class

Public Interface _Document
End Interface

Public Class Document
    Implements _Document
    Public ReadOnly Property FullDocumentName As String
    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property PropertySets As New PropertySets
    Public ReadOnly Property ComponentDefinition As Object

    Public Sub New(ByVal fullDocumentName As String, ByVal componentDefinition As Object)
        Me.FullDocumentName = fullDocumentName
        ' For a new document the name is empty, so DisplayName is empty too; the host gives an
        ' unsaved document a generated name such as Part1 instead.
        DisplayName = IO.Path.GetFileName(fullDocumentName)
        Me.ComponentDefinition = componentDefinition
    End Sub
End Class

Public Class PartDocument
    Inherits Document

    Public Sub New(ByVal fullDocumentName As String)
        MyBase.New(fullDocumentName, New PartComponentDefinition)
    End Sub

    Public Shadows ReadOnly Property ComponentDefinition As PartComponentDefinition
        Get
            Return CType(MyBase.ComponentDefinition, PartComponentDefinition)
        End Get
    End Property
End Class

Public Class AssemblyDocument
    Inherits Document

    Public Sub New(ByVal fullDocumentName As String)
        MyBase.New(fullDocumentName, New AssemblyComponentDefinition)
    End Sub

    Public Shadows ReadOnly Property ComponentDefinition As AssemblyComponentDefinition
        Get
            Return CType(MyBase.ComponentDefinition, AssemblyComponentDefinition)
        End Get
    End Property
End Class

''' <summary>
''' A drawing holds its parameters on the document itself.
''' </summary>
Public Class DrawingDocument
    Inherits Document
    Public ReadOnly Property Parameters As New Parameters

    Public Sub New(ByVal fullDocumentName As String)
        MyBase.New(fullDocumentName, Nothing)
    End Sub
End Class

Public Class ComponentDefinition
    Public ReadOnly Property Parameters As New Parameters
End Class

Public Class AssemblyComponentDefinition
    Inherits ComponentDefinition
End Class

Public Class PartComponentDefinition
    Inherits ComponentDefinition
    ''' <summary>
    ''' These are plain lists counted from 0, unlike the host's collections of sketches and work
    ''' features, whose Item counts from 1.
    ''' </summary>
    Public ReadOnly Property Sketches As New List(Of Sketch)
    Public ReadOnly Property Sketches3D As New List(Of Sketch3D)
    Public ReadOnly Property WorkAxes As New List(Of WorkAxis)
    Public ReadOnly Property WorkPlanes As New List(Of WorkPlane)
    Public ReadOnly Property WorkPoints As New List(Of WorkPoint)
    Public ReadOnly Property WorkSurfaces As New List(Of WorkSurface)
End Class

''' <summary>
''' What a part's browser shows by name and can hide.
''' </summary>
Public MustInherit Class BrowserObject
    Public Property Name As String
    Public Property Visible As Boolean = True
End Class

Public Class Sketch
    Inherits BrowserObject
End Class

Public Class Sketch3D
    Inherits BrowserObject
End Class

Public Class WorkAxis
    Inherits BrowserObject
End Class

Public Class WorkPlane
    Inherits BrowserObject
End Class

Public Class WorkPoint
    Inherits BrowserObject
End Class

Public Class SurfaceBody
    Inherits BrowserObject
End Class

Public Class WorkSurface
    Public ReadOnly Property SurfaceBodies As New List(Of SurfaceBody)
End Class

Public Class Parameters
    Public ReadOnly Property UserParameters As New UserParameters
End Class

Public Class UserParameters
    Inherits NamedCollection(Of UserParameter)

    Public Sub New()
        MyBase.New(Function(parameter, name) parameter.Name = name)
    End Sub

    ''' <summary>
    ''' Refuses a name that is taken or that is no parameter name (a letter or _ first, then
    ''' letters, digits and _). The units are kept as given, as text.
    ''' </summary>
    Public Function AddByValue(ByVal name As String, ByVal value As Object, ByVal unitsSpecifier As Object) As UserParameter
        If IndexOf(name) >= 0 OrElse Not Text.RegularExpressions.Regex.IsMatch(name, "^[^\W\d]\w*$") Then
            Throw New ArgumentException("Der Parametername ist nicht gültig: " & name)
        End If
        Dim parameter As New UserParameter(Me) With {.Name = name, .Value = CDbl(value), .Units = CStr(unitsSpecifier)}
        myItems.Add(parameter)
        Return parameter
    End Function
End Class

Public Class UserParameter
    Private ReadOnly myOwner As UserParameters
    Public Property Name As String
    Public Property Value As Double
    Public Property Units As String
    Public Property Comment As String = ""
    Public Property ExposedAsProperty As Boolean
    Public ReadOnly Property CustomPropertyFormat As New CustomPropertyFormat

    Friend Sub New(ByVal owner As UserParameters)
        myOwner = owner
    End Sub

    Public Sub Delete()
        myOwner.myItems.Remove(Me)
    End Sub
End Class

Public Class CustomPropertyFormat
    Public Property PropertyType As CustomPropertyTypeEnum
    Public Property Precision As CustomPropertyPrecisionEnum
    Public Property ShowTrailingZeros As Boolean
    Public Property ShowUnitsString As Boolean
    Public Property Units As String
End Class

''' <summary>
''' Every document has the user-defined set and the design tracking set, whose Description has
''' the property id 29. Item finds a set by its name or its internal name.
''' </summary>
Public Class PropertySets
    Inherits NamedCollection(Of PropertySet)

    Public Sub New()
        MyBase.New(Function(propertySet, name) propertySet.Name = name OrElse propertySet.InternalName = name)
        ' There are only these two sets, and design tracking holds only Description. In the host,
        ' a document also has the summary information sets, and design tracking holds many more
        ' properties.
        myItems.Add(New PropertySet("Inventor User Defined Properties", "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"))
        Dim designTracking As New PropertySet("Design Tracking Properties", "{32853F0F-3444-11D1-9E93-0060B03C1CA6}")
        designTracking.myItems.Add(New [Property](designTracking) With {.Name = "Description", .PropId = 29, .Value = ""})
        myItems.Add(designTracking)
    End Sub
End Class

Public Class PropertySet
    Inherits NamedCollection(Of [Property])
    Public ReadOnly Property Name As String
    Public ReadOnly Property InternalName As String
    Private myNextPropId As Integer = 2

    Public Sub New(ByVal name As String, ByVal internalName As String)
        MyBase.New(Function([property], propertyName) [property].Name = propertyName)
        Me.Name = name
        Me.InternalName = internalName
    End Sub

    ''' <summary>
    ''' Throws when the name is taken. A new property takes the next free property id.
    ''' </summary>
    Public Function Add(ByVal propValue As Object, ByVal name As String) As [Property]
        If IndexOf(name) >= 0 Then Throw New ArgumentException("Die Eigenschaft gibt es schon: " & name)
        Dim newProperty As New [Property](Me) With {.Name = name, .Value = propValue, .PropId = myNextPropId}
        myNextPropId += 1
        myItems.Add(newProperty)
        Return newProperty
    End Function

    Public Function ItemByPropId(ByVal propId As Integer) As [Property]
        Dim found As [Property] = myItems.Find(Function(candidate) candidate.PropId = propId)
        If found Is Nothing Then Throw New ArgumentException("Keine Eigenschaft mit der Id " & propId)
        Return found
    End Function
End Class

Public Class [Property]
    Private ReadOnly mySet As PropertySet
    Public Property Name As String
    Public Property Value As Object
    Public Property PropId As Integer

    Friend Sub New(ByVal propertySet As PropertySet)
        mySet = propertySet
    End Sub

    Public Sub Delete()
        mySet.myItems.Remove(Me)
    End Sub
End Class

''' <summary>
''' An edge with the faces beside it; each face knows its area.
''' </summary>
Public Class Edge
    Public ReadOnly Property Faces As New NamedCollection(Of Face)

    Public Sub New(ParamArray faces() As Face)
        Me.Faces.myItems.AddRange(faces)
    End Sub
End Class

Public Class Face
    Public ReadOnly Property Evaluator As SurfaceEvaluator

    Public Sub New(ByVal area As Double)
        Evaluator = New SurfaceEvaluator With {.Area = area}
    End Sub
End Class

Public Class SurfaceEvaluator
    Public Property Area As Double
End Class
