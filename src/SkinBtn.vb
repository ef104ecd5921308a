' A skin image whose frames are picked by two states and placed by its layout item; the same
' placement is used to draw the button and to test the mouse against HitRect.
Partial Public Class SkinBtn
    Inherits SkinImg
    Public Info As SkinItem
    Public BtnHeight As Int32
    Public HitRect As Rectangle
    Public PressedState As Boolean
    ''' <summary>
    ''' Returns a source Y offset into the image. With Height 20, ImageState 1 and ButtonState 2,
    ''' unpressed gives 20*1*2+20*2 = 80 and pressed gives 20*1*3+40 = 100.
    ''' </summary>
    Default Public ReadOnly Property BtnState(ByVal ImageState As ImgState, ByVal ButtonState As BtnState) As Int32
        Get
            If Me.PressedState Then
                Return (Me.GetState(ImageState) * 3) + (Me.Height * ButtonState)
            Else
                Return (Me.GetState(ImageState) * 2) + (Me.Height * ButtonState)
            End If
        End Get
    End Property
    Public ReadOnly Property X(ByVal TotalWidth As Int32, Optional ByVal Maximized As Boolean = False) As Int32
        Get
            Return Me.Info.X(TotalWidth, Me.Width, Maximized)
        End Get
    End Property
    Public ReadOnly Property Y(Optional ByVal Maximized As Boolean = False) As Int32
        Get
            Return Me.Info.Y(Maximized)
        End Get
    End Property
    Public ReadOnly Property IsHover(ByVal MousePos As Point, ByVal Block As Size, Optional ByVal Maximized As Boolean = False) As Boolean
        Get
            ' HitRect is relative to the button's placed origin, and both edges count, so a point
            ' exactly at origin + HitRect.Right still hovers.
            If MousePos.X >= Me.X(Block.Width, Maximized) + Me.HitRect.X And MousePos.X <= Me.X(Block.Width, Maximized) + Me.HitRect.Right And MousePos.Y >= Me.Y(Maximized) + Me.HitRect.Y And MousePos.Y <= Me.Y(Maximized) + Me.HitRect.Bottom Then Return True Else Return False
        End Get
    End Property
End Class
