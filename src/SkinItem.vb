''' <summary>
''' Position and alignment of a skin element read from a theme section, with separate coordinates
''' for the maximized window.
''' </summary>
Public Class SkinItem
    Public Pos As Point
    Public MaxPos As Point
    Public Align As Alignment
    Public Sub New(ByVal ThemeFile As IniFile, ByVal Section As String)
        Me.Pos.X = ThemeFile.GetInteger(Section, "PosX", 0)
        Me.Pos.Y = ThemeFile.GetInteger(Section, "PosY", 0)
        Me.MaxPos.X = ThemeFile.GetInteger(Section, "MaximizedPosX", 0)
        Me.MaxPos.Y = ThemeFile.GetInteger(Section, "MaximizedPosY", 0)
        Me.Align = GetPosition(ThemeFile, Section)
    End Sub
    ''' <summary>
    ''' Left uses the stored X, Right measures it from the right edge, and Center ignores it. With
    ''' TotalWidth 300, ObjectWidth 40 and X 10, Right gives 250 and Center gives 130. Any other
    ''' alignment returns 0.
    ''' </summary>
    Default Public ReadOnly Property X(ByVal TotalWidth As Int32, ByVal ObjectWidth As Int32, Optional ByVal Maximized As Boolean = False) As Int32
        Get
            Dim Pt As Point = Me.Pos
            If Maximized = True Then Pt = Me.MaxPos
            Select Case Me.Align
                Case Alignment.Left
                    X = Pt.X
                Case Alignment.Center
                    X = TotalWidth / 2 - ObjectWidth / 2
                Case Alignment.Right
                    X = TotalWidth - (ObjectWidth + Pt.X)
            End Select
        End Get
    End Property
    Public ReadOnly Property Y(Optional ByVal Maximized As Boolean = False) As Int32
        Get
            If Maximized = True Then Return Me.MaxPos.Y Else Return Me.Pos.Y
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored X without applying alignment.
    ''' </summary>
    Default Public ReadOnly Property X(ByVal Maximized As Boolean) As Int32
        Get
            If Maximized = True Then Return Me.MaxPos.X Else Return Me.Pos.X
        End Get
    End Property


End Class
