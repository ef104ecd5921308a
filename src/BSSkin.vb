Imports System.IO
''' <summary>
''' A theme folder: Skin.ini and the images the TTSkin converter produces, drawn into one shared
''' buffer that every border window copies its slice from.
''' </summary>
Public Class BSSkin
    Public Buffer As SkinBuffer
    Public TopImg, MaximizedTopImg, LeftImg, RightImg, BottomImg As SkinImg
    Dim MinBtn, MaxBtn, ResBtn, CloseBtn, Close2Btn, HelpBtn As SkinBtn
    Dim ReflectionImg As SkinImg
    Dim Caption As SkinFont
    Dim IconItem As SkinIcon

    Public Sub New(ByVal ThemeFolder As String)
        Dim ThemeFile As New IniFile(Path.Combine(ThemeFolder, "Skin.ini"))
        TopImg = New SkinImg(Path.Combine(ThemeFolder, "Top.png"))
        MaximizedTopImg = New SkinImg(Path.Combine(ThemeFolder, "MaximizedTop.png"))
        LeftImg = New SkinImg(Path.Combine(ThemeFolder, "Left.png"))
        RightImg = New SkinImg(Path.Combine(ThemeFolder, "Right.png"))
        BottomImg = New SkinImg(Path.Combine(ThemeFolder, "Bottom.png"))
        MinBtn = New SkinBtn(ThemeFile, "MIN-BUTTON", Path.Combine(ThemeFolder, "Min-Button.png"))
        MaxBtn = New SkinBtn(ThemeFile, "MAX-BUTTON", Path.Combine(ThemeFolder, "Max-Button.png"))
        ResBtn = New SkinBtn(ThemeFile, "RES-BUTTON", Path.Combine(ThemeFolder, "Res-Button.png"))
        CloseBtn = New SkinBtn(ThemeFile, "CLOSE-BUTTON", Path.Combine(ThemeFolder, "Close-Button.png"))
        Close2Btn = New SkinBtn(ThemeFile, "CLOSE2-BUTTON", Path.Combine(ThemeFolder, "Close2-Button.png"))
        HelpBtn = New SkinBtn(ThemeFile, "HELP-BUTTON", Path.Combine(ThemeFolder, "Help-Button.png"))
        ReflectionImg = New SkinImg(Path.Combine(ThemeFolder, "Reflection.png"), 1)
        Caption = New SkinFont(ThemeFile)
        IconItem = New SkinIcon(ThemeFile)
        ' Large enough for a maximized frame, or a window as large as the screen with its borders.
        Buffer = New SkinBuffer(Screen.PrimaryScreen.Bounds.Width + LeftImg.Width + RightImg.Width, Screen.PrimaryScreen.Bounds.Height + TopImg.Height + BottomImg.Height)
    End Sub

    ''' <summary>
    ''' The buttons the window has, in drawing order. Close2 stands alone on a window that has
    ''' neither a minimize nor a maximize or restore button.
    ''' </summary>
    Private Function Buttons(ByVal Btns As BorderBtns) As Dictionary(Of BtnTest, SkinBtn)
        Buttons = New Dictionary(Of BtnTest, SkinBtn)
        If Btns.MinBox Then Buttons.Add(BtnTest.Min, MinBtn)
        If Btns.MaxBox Then Buttons.Add(BtnTest.Max, MaxBtn)
        If Btns.ResBox Then Buttons.Add(BtnTest.Res, ResBtn)
        If Btns.HelpBox Then Buttons.Add(BtnTest.Help, HelpBtn)
        Buttons.Add(BtnTest.Close, If(Btns.MinBox Or Btns.MaxBox Or Btns.ResBox, CloseBtn, Close2Btn))
    End Function

    Public Function HitTest(ByVal Point As Point, ByVal Size As Size, ByVal Btns As BorderBtns, ByVal Maximized As Boolean) As BtnTest
        For Each Btn As KeyValuePair(Of BtnTest, SkinBtn) In Buttons(Btns)
            If Btn.Value.IsHover(Point, Size, Maximized) Then Return Btn.Key
        Next
        Return BtnTest.TopBorder
    End Function

    Public Sub DrawBorder(ByVal ID As BorderID, ByVal State As ImgState, ByVal Rect As Rectangle)
        Select Case ID
            Case BorderID.Top : Buffer.DrawPart(TopImg, State, Rect)
            Case BorderID.MaximizedTop : Buffer.DrawPart(MaximizedTopImg, State, Rect)
            Case BorderID.Left : Buffer.DrawPart(LeftImg, State, Rect)
            Case BorderID.Right : Buffer.DrawPart(RightImg, State, Rect)
            Case BorderID.Bottom : Buffer.DrawPart(BottomImg, State, Rect)
        End Select
    End Sub

    ''' <summary>
    ''' The sides blur vertically, the top and bottom horizontally.
    ''' </summary>
    Public Sub DrawBlur(ByVal ID As BorderID, ByVal ScreenRect As Rectangle, ByVal BufferPoint As Point)
        If ID = BorderID.Left Or ID = BorderID.Right Then
            Buffer.DrawBlur(BlurAlign.Vertical, ScreenRect, BufferPoint)
        Else
            Buffer.DrawBlur(BlurAlign.Horizontal, ScreenRect, BufferPoint)
        End If
    End Sub

    ''' <summary>
    ''' Draws over the top the part of the reflection image that lies at the window's screen
    ''' position, clipped to the image.
    ''' </summary>
    Public Sub DrawReflection(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Maximized As Boolean)
        Dim Part As Rectangle = Rectangle.Intersect(New Rectangle(X, Y, Width, Height), New Rectangle(0, 0, ReflectionImg.Width, ReflectionImg.Height))
        If Part.IsEmpty Then Exit Sub
        AlphaBlend(Buffer.DC, Part.X - X, Part.Y - Y, Part.Width, Part.Height, ReflectionImg.DC, Part.X, Part.Y, Part.Width, Part.Height, Buffer.pBlend)
    End Sub

    ''' <summary>
    ''' Draws the icon, the caption text and each button the window has. The button named by
    ''' MouseOver takes OverState; a pressed look needs a 3State button, else it shows hover.
    ''' </summary>
    Public Sub DrawTitle(ByVal Title As String, ByVal Rect As Rectangle, ByVal Icon As Icon, ByVal Btns As BorderBtns, ByVal State As ImgState, ByVal Maximized As Boolean)
        Dim G As Graphics = Buffer.HBuffer.DCGraphics
        If Icon IsNot Nothing Then G.DrawIcon(Icon, New Rectangle(Rect.X + IconItem.X(Rect.Width, Maximized), Rect.Y + IconItem.Y(Maximized), IconItem.Width, IconItem.Height))
        Dim TextX As Integer = Caption.X(Maximized)
        G.DrawString(Title, Caption.Font, Caption(Maximized), New RectangleF(Rect.X + TextX, Rect.Y + Caption.Y(Maximized), Rect.Width - 2 * TextX, Rect.Height - Caption.Y(Maximized)), Caption.Format)
        For Each Btn As KeyValuePair(Of BtnTest, SkinBtn) In Buttons(Btns)
            Dim BtState As BtnState = BtnState.Normal
            If Btns.MouseOver = Btn.Key Then BtState = Btns.OverState
            If BtState = BtnState.Pressed And Not Btn.Value.PressedState Then BtState = BtnState.Hover
            Buffer.DrawButton(Btn.Value, State, BtState, Rect.Width, Maximized)
        Next
    End Sub
End Class
