''' <summary>
''' A square icon placed from the ICON section, whose X overload supplies its own width to the base
''' alignment.
''' </summary>
Public Class SkinIcon
    Inherits SkinItem
    Public Width As Int32
    Public Height As Int32
    Public Sub New(ByVal ThemeFile As IniFile)
        MyBase.New(ThemeFile, "ICON")
        Me.Width = ThemeFile.GetInteger("ICON", "Size", 0)
        Me.Height = ThemeFile.GetInteger("ICON", "Size", 0)
    End Sub
    Default Public Overloads ReadOnly Property X(ByVal TotalWidth As Int32, ByVal Maximized As Boolean) As Int32
        Get
            Return MyBase.X(TotalWidth, Me.Width, Maximized)
        End Get
    End Property
End Class
