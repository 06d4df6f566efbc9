' Stand-in for the CAD host's API (the host itself is not rebuilt here): the plain collections and
' value types that the add-in's code hands around.

''' <summary>
''' Base of the stand-in's collections: a list counted from 1, also found by name. A missing item
''' throws, as in the host.
''' </summary>
Public Class NamedCollection(Of T)
    Implements IEnumerable

    Friend ReadOnly myItems As New List(Of T)
    Private ReadOnly myIsNamed As Func(Of T, String, Boolean)

    Public Sub New(Optional ByVal isNamed As Func(Of T, String, Boolean) = Nothing)
        myIsNamed = isNamed
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return myItems.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Object) As T
        Get
            If TypeOf index Is String Then
                Dim found As Integer = IndexOf(CStr(index))
                If found < 0 Then Throw New ArgumentException("Nicht gefunden: " & CStr(index))
                Return myItems(found)
            End If
            Return myItems(CInt(index) - 1)
        End Get
    End Property

    Friend Function IndexOf(ByVal name As String) As Integer
        Return myItems.FindIndex(Function(candidate) myIsNamed(candidate, name))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return myItems.GetEnumerator()
    End Function
End Class

''' <summary>
''' Named values in the order they were added; Item takes the 1-based index or the name.
''' </summary>
Public Class NameValueMap
    Private ReadOnly myNames As New List(Of String)
    Private ReadOnly myValues As New List(Of Object)

    Public Sub Add(ByVal name As String, ByVal value As Object)
        myNames.Add(name)
        myValues.Add(value)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Object) As Object
        Get
            If TypeOf index Is String Then Return myValues(myNames.IndexOf(CStr(index)))
            Return myValues(CInt(index) - 1)
        End Get
    End Property
End Class

Public Class ObjectCollection
End Class

Public Class ObjectsEnumerator
End Class

Public Class Point
End Class

Public Class Point2d
End Class

Public Class View
End Class

Public Class Matrix
End Class

Public Enum HandlingCodeEnum
    kEventNotHandled
    kEventHandled
    kEventCanceled
End Enum

Public Enum EventTimingEnum
    kBefore
    kAfter
End Enum

Public Enum CommandTypesEnum
    kNonShapeEditCmdType
    kFileOperationsCmdType
End Enum

Public Enum SelectionDeviceEnum
    kGraphicsWindowSelection
End Enum

Public Enum MouseButtonEnum
    kLeftMouseButton
End Enum

Public Enum ShiftStateEnum
    kShiftStateNone
End Enum

Public Enum TriadSegmentEnum
    kOriginSegment
End Enum
