Partial Public Class SkinBtn
    ''' <summary>
    ''' Reads one button section of the theme. The image holds two image states, each a block of
    ''' normal, hover and, with 3State, pressed frames. Rect is the hit area, "X,Y,Width,Height"
    ''' from the button's placed position.
    ''' </summary>
    Public Sub New(ByVal ThemeFile As IniFile, ByVal Section As String, ByVal ImageFile As String)
        MyBase.New(ImageFile, 2 * If(ThemeFile.GetBoolean(Section, "3State", False), 3, 2))
        Me.PressedState = ThemeFile.GetBoolean(Section, "3State", False)
        Me.Info = New SkinItem(ThemeFile, Section)
        Dim Rect() As String = ThemeFile.GetString(Section, "Rect", "0,0,0,0").Split(",")
        Me.HitRect = New Rectangle(Rect(0), Rect(1), Rect(2), Rect(3))
        Me.BtnHeight = Me.Height
    End Sub
End Class
