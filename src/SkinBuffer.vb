' Holds an off-screen 32-bit surface that skin frames are alpha-blended into and screen regions
' are blurred into. It is built once at frame size. Part and button draws each turn an image state
' into a source Y offset before the shared AlphaBlend call. Blur calls copy from the screen
' through a pair of bitmaps for the chosen direction and write the result into the same DC.
Imports System.Runtime.InteropServices
Public Class SkinBuffer
    Public DC As IntPtr
    Private HBitmap As IntPtr
    Public VBuffer As BlurBuffer
    Public HBuffer As BlurBuffer
    Public pBlend As WinAPI.BlendFunction
    ''' <summary>
    ''' A memory DC with a 32-bit ARGB bitmap of the given size selected. Both blur buffers are as
    ''' large, so any part of the frame can be blurred.
    ''' </summary>
    Public Sub New(ByVal Width As Int32, ByVal Height As Int32)
        ' The DC selects this bitmap handle, so draws through DC or the blur buffers' DCGraphics
        ' land in it.
        Me.HBitmap = New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb).GetHbitmap(Color.FromArgb(0))
        Me.DC = CreateCompatibleDC(IntPtr.Zero)
        SelectObject(Me.DC, Me.HBitmap)
        Me.HBuffer = New BlurBuffer(Me.DC, Width, Height)
        Me.VBuffer = New BlurBuffer(Me.DC, Width, Height)
        ' One blend setting, shared by every AlphaBlend call here, that uses the per-pixel alpha
        ' of the source.
        Me.pBlend = New WinAPI.BlendFunction(0, 0, 255, AlphaFormatFlags.Alpha)
    End Sub
    Public Sub DrawPart(ByRef Img As SkinImg, ByVal State As ImgState, ByRef Block As Size)
        Me.DrawPart(Img, Img.GetState(State), New Rectangle(0, 0, Block.Width, Block.Height))
    End Sub
    Public Sub DrawPart(ByRef Img As SkinImg, ByVal State As ImgState, ByRef Rect As Rectangle)
        Me.DrawPart(Img, Img.GetState(State), Rect)
    End Sub
    Public Sub DrawButton(ByRef Btn As SkinBtn, ByVal State As ImgState, ByVal BtState As BtnState, ByVal TotalWidth As Int32, Optional ByVal Maximized As Boolean = False)
        Dim BX As Int32 = Btn.X(TotalWidth, Maximized)
        Dim BY As Int32 = Btn.Y(Maximized)
        Me.DrawPart(Btn, Btn(State, BtState), New Rectangle(BX, BY, Btn.Width, Btn.Height))
    End Sub
    Public Sub DrawPart(ByVal Img As SkinImg, ByVal State As Int32, ByRef Rect As Rectangle)
        ' Takes one frame starting at source row State and stretches it to Rect, so State must
        ' already be a pixel offset.
        AlphaBlend(DC, Rect.X, Rect.Y, Rect.Width, Rect.Height, Img.DC, 0, State, Img.Width, Img.Height, pBlend)
    End Sub
    Public Sub DrawBlur(ByVal Type As BlurAlign, ByVal Src As Rectangle, ByVal DestPos As Point)
        Dim BlurBuf As SkinBuffer.BlurBuffer = Me.HBuffer
        ' Any type other than Vertical uses the horizontal buffer.
        If Type = Globals.BlurAlign.Vertical Then BlurBuf = Me.VBuffer
        ' The region is copied to the buffer's origin, and anything beyond the buffer's size is
        ' cut off.
        BlurBuf.MainGraphics.CopyFromScreen(Src.X, Src.Y, 0, 0, New Size(Src.Width, Src.Height))
        Dim SrcRect As New Rectangle(0, 0, Src.Width, Src.Height)
        ' Shrinking by BlurValue and then stretching back with bilinear interpolation makes the
        ' blur. A 200x100 source with BlurValue 4 becomes 50x25 and is drawn again at 200x100.
        Dim DestRect As New Rectangle(0, 0, SrcRect.Width / Settings.BlurValue, SrcRect.Height / Settings.BlurValue)
        BlurBuf.CloneGraphics.DrawImage(BlurBuf.MainImg, DestRect, SrcRect, GraphicsUnit.Pixel)
        BlurBuf.DCGraphics.DrawImage(BlurBuf.CloneImg, New Rectangle(DestPos, SrcRect.Size), DestRect, GraphicsUnit.Pixel)
    End Sub
    Public Class BlurBuffer
        Public MainGraphics As Drawing.Graphics
        Public CloneImg As Bitmap
        Public CloneGraphics As Drawing.Graphics
        Public DCGraphics As Drawing.Graphics
        Public MainImg As Bitmap
        Public Sub New(ByVal DC As IntPtr, ByVal Width As Int32, ByVal Height As Int32)
            'Blur Adjustment
            Me.MainImg = New Bitmap(Width, Height)
            Me.MainGraphics = Drawing.Graphics.FromImage(Me.MainImg)

            Me.CloneImg = New Bitmap(Width, Height)
            Me.CloneGraphics = Drawing.Graphics.FromImage(Me.CloneImg)

            ' Bound to the owner's DC, so the final stretch writes straight into the frame bitmap.
            Me.DCGraphics = Drawing.Graphics.FromHdc(DC)

            '--Set Graphics
            Me.MainGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            Me.CloneGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            Me.DCGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            Me.DCGraphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighSpeed
            Me.DCGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        End Sub
    End Class
End Class
