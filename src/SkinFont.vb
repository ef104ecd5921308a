''' <summary>
''' Caption text style read from the CAPTION section: a font, a single-line aligned format, and
''' separate brushes for normal and maximized windows, chosen through the default property.
''' </summary>
Public Class SkinFont
    Inherits SkinItem
    Public Font As Font
    Public NormalBrush As SolidBrush
    Private MaxBrush As SolidBrush
    Public Format As StringFormat
    Public Sub New(ByVal ThemeFile As IniFile)
        MyBase.New(ThemeFile, "CAPTION")

        Me.Font = New Font(ThemeFile.GetString("CAPTION", "FontName", ""), ThemeFile.GetInteger("CAPTION", "FontSize", 0), FontStyle.Regular, GraphicsUnit.Point)
        ' Colors are four comma-separated fields in R,G,B,A order, with alpha taken from the
        ' fourth, and the default is opaque white.
        Dim SplitColor() As String = ThemeFile.GetString("CAPTION", "Brush", "255,255,255,255").Split(",")
        Me.NormalBrush = New SolidBrush(Color.FromArgb(SplitColor(3), SplitColor(0), SplitColor(1), SplitColor(2)))
        ' NoWrap together with ellipsis trimming keeps the caption on one line and cuts it with an
        ' ellipsis.
        Me.Format = New StringFormat(StringFormatFlags.NoWrap)
        Me.Format.Alignment = GetFontAlign(ThemeFile, "CAPTION", "HorizontalAlignment")
        Me.Format.LineAlignment = GetFontAlign(ThemeFile, "CAPTION", "VerticalAlignment")
        Me.Format.Trimming = StringTrimming.EllipsisCharacter

        SplitColor = ThemeFile.GetString("CAPTION", "MaximizedBrush", "255,255,255,255").Split(",")
        Me.MaxBrush = New SolidBrush(Color.FromArgb(SplitColor(3), SplitColor(0), SplitColor(1), SplitColor(2)))
    End Sub
    Default Public ReadOnly Property Brush(ByVal Maximized As Boolean) As SolidBrush
        Get
            If Maximized Then Return MaxBrush Else Return NormalBrush
        End Get
    End Property
End Class
