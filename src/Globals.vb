''' <summary>
''' Types and theme-file helpers shared by the skin classes. The nested types are reached bare
''' through the project-wide import of BorderSkin.Globals.
''' </summary>
Public Class Globals
    Public Enum BorderID
        Top
        Left
        Right
        Bottom
        MaximizedTop
    End Enum
    ''' <summary>
    ''' The frame of a theme image: 0 for the active look, 1 for the inactive one.
    ''' </summary>
    Public Enum ImgState
        Activate = 0
        DeActivate = 1
    End Enum
    Public Enum BtnState
        Normal = 0
        Hover = 1
        Pressed = 2
    End Enum
    ''' <summary>
    ''' What lies under the pointer on the top border: the caption itself or one of the buttons.
    ''' </summary>
    Public Enum BtnTest
        TopBorder
        Min
        Max
        Res
        Help
        Close
    End Enum
    Public Enum BlurAlign
        Horizontal
        Vertical
    End Enum
    Public Enum Alignment
        Left
        Center
        Right
    End Enum
    Public Enum SetWindowPosFlags As UInteger
        SWP_NOSIZE = &H1
        SWP_NOMOVE = &H2
    End Enum
    ''' <summary>
    ''' The caption buttons a window has, and which one the pointer is over in which state.
    ''' </summary>
    Public Structure BorderBtns
        Public HelpBox As Boolean
        Public MinBox As Boolean
        Public MaxBox As Boolean
        Public ResBox As Boolean
        Public MouseOver As BtnTest
        Public OverState As BtnState
    End Structure

    Public Shared Function GetPoint(ByVal IniFile As IniFile, ByVal Section As String) As Point
        Return New Point(IniFile.GetInteger(Section, "PosX", 0), IniFile.GetInteger(Section, "PosY", 0))
    End Function
    ''' <summary>
    ''' Writes the position used while the window is maximized, under the keys SkinItem reads.
    ''' </summary>
    Public Shared Sub SetMaxPoint(ByVal IniFile As IniFile, ByVal Section As String, ByVal Point As Point)
        IniFile.WriteValue(Section, "MaximizedPosX", Point.X)
        IniFile.WriteValue(Section, "MaximizedPosY", Point.Y)
    End Sub
    Public Shared Sub SetMargins(ByVal IniFile As IniFile, ByVal Section As String, ByVal Margins As WinAPI.Rect)
        IniFile.WriteValue(Section, "Left", Margins.Left)
        IniFile.WriteValue(Section, "Top", Margins.Top)
        IniFile.WriteValue(Section, "Right", Margins.Right)
        IniFile.WriteValue(Section, "Bottom", Margins.Bottom)
    End Sub
    ''' <summary>
    ''' Position is Left, Center or Right; anything else counts as Left.
    ''' </summary>
    Public Shared Function GetPosition(ByVal IniFile As IniFile, ByVal Section As String) As Alignment
        Select Case IniFile.GetString(Section, "Position", "Left").ToLowerInvariant
            Case "center" : Return Alignment.Center
            Case "right" : Return Alignment.Right
        End Select
        Return Alignment.Left
    End Function
    ''' <summary>
    ''' Center stays centred; Right, Bottom and Far give Far; anything else gives Near.
    ''' </summary>
    Public Shared Function GetFontAlign(ByVal IniFile As IniFile, ByVal Section As String, ByVal Key As String) As StringAlignment
        Select Case IniFile.GetString(Section, Key, "Near").ToLowerInvariant
            Case "center" : Return StringAlignment.Center
            Case "right", "bottom", "far" : Return StringAlignment.Far
        End Select
        Return StringAlignment.Near
    End Function
End Class
