' Loads an image of ImageCount frames stacked vertically and keeps it selected in a memory DC as
' an AlphaBlend source. Height is one frame, so GetState gives a frame's Y offset. For example, 60
' pixels with three frames gives Height 20, and state 2 starts at row 40.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Public Class SkinImg
    Public DC As IntPtr
    Public HBitmap As IntPtr
    Public Bitmap As Bitmap
    Public Width As Int32
    Public Height As Int32
    Public Sub New(ByVal ImageFile As String, Optional ByVal ImageCount As Int32 = 2)
        ' A missing file yields a 1x1 placeholder instead of an error.
        If IO.File.Exists(ImageFile) = False Then
            Me.Bitmap = New Bitmap(1, 1, Imaging.PixelFormat.Format24bppRgb)
        End If
        If IO.File.Exists(ImageFile) Then
            Me.Bitmap = New Bitmap(ImageFile, True)
        End If
        Me.HBitmap = Me.Bitmap.GetHbitmap(Color.Black)
        Me.Width = Me.Bitmap.Width
        Me.Height = Me.Bitmap.Height / ImageCount
        Me.DC = CreateDC(Me.HBitmap)
    End Sub
    Public Function GetState(ByVal State As ImgState) As Int32
        Return Me.Height * State
    End Function

    Private Function CreateDC(ByVal Bitmap As IntPtr) As IntPtr
        Dim hDC As IntPtr = CreateCompatibleDC(IntPtr.Zero)
        SelectObject(hDC, Bitmap)
        Return hDC
    End Function
End Class
