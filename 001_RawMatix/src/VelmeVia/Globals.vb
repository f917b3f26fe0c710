' Holds the shared Inventor application reference, builds the add-in client ID from the GUID
' attribute on StandardAddInServer, and supplies helpers for native interop. WindowWrapper exposes
' a raw window handle as an IWin32Window. PictureDispConverter turns a .NET icon or bitmap into an
' OLE IPictureDisp. It does this by filling a sequential PICTDESC class and passing it to
' OleCreatePictureIndirect.
Imports Inventor
Imports System.Runtime.InteropServices
Imports stdole
Imports System.Drawing

Namespace VelmeVia
Public Module Globals

    ' Inventor application object.
    Public g_inventorApplication As Inventor.Application

    ' Classe do Nome do Addin
    Public Function AddInClientID() As String
        ' If reading the attribute fails, the empty Catch lets this initial value be returned
        ' unchanged.
        Dim clientId As String = ""

        'Acquire client ID needed for creating ribbon panel.
        Try
            'Get the GUID from the DLL.
            Dim customAttributes() As Object
            Dim guidAttribute As GuidAttribute
            ' Index 0 assumes the GuidAttribute is present; if it is missing, the resulting
            ' exception is swallowed by the Catch.
            customAttributes = GetType(VelmeVia.VelmeViaApp.StandardAddInServer).GetCustomAttributes(GetType(GuidAttribute), False)
            guidAttribute = DirectCast(customAttributes(0), GuidAttribute)

            ' The ribbon calls that take the client ID receive it in braces, e.g.
            ' "{7a784852-e0db-4400-b4b0-d90b04402efd}".
            clientId = "{" + guidAttribute.Value + "}"
        Catch
        End Try

        Return clientId
    End Function

#Region "Conversor"

    'Global class to convert between "stdole" and "Drawing.Image"

    Public Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window

        ''' <summary>
        ''' Stores the handle unchanged, so the wrapper is only valid while the native window lives.
        ''' </summary>
        Public Sub New(ByVal handle As IntPtr)
            _hwnd = handle
        End Sub
        Private _hwnd As IntPtr
        Public ReadOnly Property Handle() As IntPtr _
            Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _hwnd
            End Get
        End Property
    End Class


    ''' <summary>Convert between Drawing.Image and stdole.IPictureDisp.</summary>
    Public NotInheritable Class PictureDispConverter

        'IPictureDisp GUID
        Private Shared iPictureDispGuid As System.Guid = GetType(stdole.IPictureDisp).GUID

        ''' <summary>Convert Drawing.Icon to stdole.IPictureDisp.</summary>
        Public Shared Function ToIPictureDisp(ByVal icon As Drawing.Icon) As stdole.IPictureDisp
            Dim pictIcon As New PICTDESC.Icon(icon)
            ' fOwn True gives the new picture ownership of the icon handle, so it is released
            ' together with the picture.
            Return OleCreatePictureIndirect(pictIcon, iPictureDispGuid, True)
        End Function

        ''' <summary>Convert Drawing.Bitmap to stdole.IPictureDisp.</summary>
        Public Shared Function ToIPictureDisp(ByVal bmp As Drawing.Bitmap) As stdole.IPictureDisp
            Dim pictBmp As New PICTDESC.Bitmap(bmp)
            Return OleCreatePictureIndirect(pictBmp, iPictureDispGuid, True)
        End Function

        ''' <summary>Type of PICTDESC.</summary>
        Private NotInheritable Class PICTDESC
            ''' <summary>
            ''' These values go into picType and must equal the native PICTYPE codes.
            ''' </summary>
            Public Const PICTYPE_BITMAP As Short = 1
            Public Const PICTYPE_ICON As Short = 3

            Private Sub New()
            End Sub

            ''' <summary>PICTDESC for an Icon.</summary>
            <StructLayout(LayoutKind.Sequential)>
            Public Class Icon
                ''' <summary>
                ''' Sequential layout and this field order must mirror the native PICTDESC;
                ''' reordering would break marshaling.
                ''' </summary>
                Friend cbSizeOfStruct As Integer
                Friend picType As Integer
                Friend hicon As IntPtr = IntPtr.Zero
                Friend unused1 As Integer
                Friend unused2 As Integer

                Friend Sub New(ByVal icon As Drawing.Icon)
                    ' The native call reads cbSizeOfStruct to recognise the struct, so it must be
                    ' the marshaled size.
                    Me.cbSizeOfStruct = Marshal.SizeOf(GetType(PICTDESC.Icon))
                    Me.picType = PICTDESC.PICTYPE_ICON
                    ' The icon is drawn into a bitmap first, and a fresh HICON is taken from that
                    ' bitmap.
                    Me.hicon = icon.ToBitmap().GetHicon()
                End Sub
            End Class

            ''' <summary>PICTDESC for a Bitmap.</summary>
            <StructLayout(LayoutKind.Sequential)>
            Public Class Bitmap
                Friend cbSizeOfStruct As Integer
                Friend picType As Integer
                Friend hbitmap As IntPtr = IntPtr.Zero
                Friend hpal As IntPtr = IntPtr.Zero
                Friend unused As Integer

                Friend Sub New(ByVal bitmap As Drawing.Bitmap)
                    Me.cbSizeOfStruct = Marshal.SizeOf(GetType(PICTDESC.Bitmap))
                    Me.picType = PICTDESC.PICTYPE_BITMAP
                    ' GetHbitmap creates a new GDI handle, which the picture then owns because
                    ' fOwn is True.
                    Me.hbitmap = bitmap.GetHbitmap()
                End Sub
            End Class

        End Class

        ''' <summary>
        ''' PreserveSig False turns a failing HRESULT into an exception. AsAny lets either PICTDESC
        ''' class be marshaled by its layout.
        ''' </summary>
        <Runtime.InteropServices.DllImport("OleAut32.dll", EntryPoint:="OleCreatePictureIndirect", ExactSpelling:=True, PreserveSig:=False)>
        Private Shared Function OleCreatePictureIndirect(
         <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.AsAny)> ByVal picdesc As Object,
         ByRef iid As System.Guid,
         <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Bool)> ByVal fOwn As Boolean) _
         As stdole.IPictureDisp
        End Function
    End Class

#End Region

End Module
End Namespace
