Imports Inventor
Imports System.Runtime.InteropServices

Public Module Globals
    ' Inventor application object.
    Public g_inventorApplication As Inventor.Application


    ' Get the automation GUID for the addin.  
    ' This can be used in Application.ClientId property.
    Function AddInClientID() As String
        ' Stays empty if reading the attribute fails, and callers receive that empty string.
        Dim sGuid As String = ""
        Try
            ' Get the GUID from the GuidAttribute applied to the addin class.
            Dim objType As System.Type = GetType(Global.ModDialogFolder.ModDialogFolder.StandardAddInServer)
            ' The False argument means only attributes declared directly on StandardAddInServer
            ' are searched.
            Dim attributes() As Object = objType.GetCustomAttributes(GetType(GuidAttribute), False)
            ' Throws if the attribute is absent. The Catch then leaves sGuid empty.
            Dim guidType As GuidAttribute = CType(attributes(0), GuidAttribute)
            ' For example, a GUID a4781f18-279d-4413-8fab-e3774d6d17bc becomes
            ' "{a4781f18-279d-4413-8fab-e3774d6d17bc}".
            sGuid = "{" & guidType.Value & "}"
        Catch
        End Try
        Return sGuid
    End Function

    ' Example code for converting an icon to an IPictureDisp object.
    ' This is useful for creating the button definitions
    ' used when creating the user interface.
    ''' <summary>
    ''' Sealed Class for converting between different image types.
    ''' </summary>
    Public NotInheritable Class PictureDispConverter
        ''' <summary>
        ''' With PreserveSig False, a failing HRESULT is raised as an exception instead of being
        ''' returned.
        ''' </summary>
        <DllImport("OleAut32.dll", EntryPoint:="OleCreatePictureIndirect", ExactSpelling:=True, PreserveSig:=False)> _
        Private Shared Function OleCreatePictureIndirect(<MarshalAs(UnmanagedType.AsAny)> ByVal picdesc As Object, ByRef iid As Guid, <MarshalAs(UnmanagedType.Bool)> ByVal fOwn As Boolean) As stdole.IPictureDisp
        End Function

        ''' <summary>
        ''' The interface id requested from OleCreatePictureIndirect, computed once for all
        ''' conversions.
        ''' </summary>
        Shared iPictureDispGuid As Guid = GetType(stdole.IPictureDisp).GUID

        ''' <summary>
        ''' Convert an Icon to an IPictureDisp object.
        ''' </summary>
        ''' <returns>An IPictureDisp object that can be used as an icon in
        ''' UserInterfaceManager methods.</returns>
        Public Shared Function ToIPictureDisp(ByVal icon As System.Drawing.Icon) As stdole.IPictureDisp

            Dim pictDesc As PICTDESC.Icon = New PICTDESC.Icon(icon)

            ' fOwn True hands the icon handle to the picture object, which destroys it when the
            ' picture is released.
            Return OleCreatePictureIndirect(pictDesc, iPictureDispGuid, True)
        End Function

        ''' <summary>
        ''' Convert a Bitmap to an IPictureDisp object.
        ''' </summary>
        ''' <returns>An IPictureDisp object that can be used as an icon in
        ''' UserInterfaceManager methods.</returns>
        Public Shared Function ToIPictureDisp(ByVal bmp As System.Drawing.Bitmap) As stdole.IPictureDisp

            Dim pictDesc As PICTDESC.Bitmap = New PICTDESC.Bitmap(bmp)

            ' The new GDI bitmap handle is likewise owned and freed by the returned picture.
            Return OleCreatePictureIndirect(pictDesc, iPictureDispGuid, True)
        End Function

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Wrapper class for the PICTDESC structure.
        ''' </summary>
        Private NotInheritable Class PICTDESC
            ''' <summary>
            ''' These OLE picture type codes select which union member of the native PICTDESC is
            ''' read.
            ''' </summary>
            Public Const PICTYPE_BITMAP As Short = 1
            Public Const PICTYPE_ICON As Short = 3

            '''<summary>
            ''' Private constructor to have only Friend constructors on the class.
            '''</summary>
            Private Sub New()

            End Sub

            ''' <summary>
            ''' Convenience class for ICON
            ''' </summary>
            <StructLayout(LayoutKind.Sequential)> Class Icon
                ''' <summary>
                ''' Sequential layout marshals the fields in the order declared, so this order must
                ''' not change. cbSizeOfStruct must equal the marshaled size of this class.
                ''' </summary>
                Friend cbSizeOfStruct As Integer = Marshal.SizeOf(GetType(PICTDESC.Icon))
                Friend picType As Integer = PICTYPE_ICON
                Friend hicon As IntPtr = IntPtr.Zero
                Friend unused1 As Integer
                ''' <summary>
                ''' The trailing fields stay zero and count toward the marshaled size.
                ''' </summary>
                Friend unused2 As Integer

                Friend Sub New(ByVal icon As System.Drawing.Icon)
                    ' The icon is converted to a bitmap first, and a new icon handle is taken from
                    ' that bitmap.
                    Me.hicon = icon.ToBitmap.GetHicon
                End Sub
            End Class

            ''' <summary>
            ''' Convenience class for bitmap
            ''' </summary>
            <StructLayout(LayoutKind.Sequential)> Class Bitmap
                Friend cbSizeOfStruct As Integer = Marshal.SizeOf(GetType(PICTDESC.Bitmap))
                Friend picType As Integer = PICTYPE_BITMAP
                Friend hbitmap As IntPtr = IntPtr.Zero
                Friend hpal As IntPtr = IntPtr.Zero
                Friend unused As Integer

                Friend Sub New(ByVal bitmap As System.Drawing.Bitmap)
                    ' GetHbitmap creates a new GDI bitmap, independent of the managed Bitmap's
                    ' lifetime.
                    Me.hbitmap = bitmap.GetHbitmap
                End Sub
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Generic Wrapper class for the IWin32Window interface.
    ''' </summary>
    Public Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window

        ''' <summary>
        ''' Wraps a raw window handle so it can be passed as the owner to Windows Forms calls that
        ''' take an IWin32Window.
        ''' </summary>
        Public Sub New(ByVal handle As IntPtr)
            _hwnd = handle
        End Sub

        Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _hwnd
            End Get
        End Property

        Private _hwnd As IntPtr
    End Class

End Module
