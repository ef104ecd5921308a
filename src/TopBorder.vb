' Handles the mouse on a borderless strip drawn along the top of another window, so that it acts
' as that window's title bar. Each mouse event asks the skin's HitTest which caption button, or
' plain border, lies under the pointer. It records hover and pressed state in ParentBtns and
' raises BtnStateChanged so listeners can repaint. Clicks become messages to the parent window:
' caption drags, double-click maximize or restore, minimize, help, close and the system menu. A
' button acts in a press-then-release pair: MouseDown records PressedBtn, and MouseUp acts only if
' the release lands on that same button.
Option Compare Text

Imports System.Runtime.InteropServices

<ComVisible(False)> Public Class TopBorder
    Inherits SkinBorder
    Public ParentBtns As Globals.BorderBtns
    Public ParentIcon As Icon
    Public ParentTitle As String
    Public Event BtnStateChanged()
    Public Skin As BSSkin
    ''' <summary>
    ''' Part that was under the pointer at the last left press; it is reset to TopBorder after each
    ''' left release, so a stray release never matches an old press.
    ''' </summary>
    Dim PressedBtn As Globals.BtnTest

    Public Sub New(ByVal hWndParent As IntPtr, ByVal Theme As BSSkin)
        MyBase.New(Globals.BorderID.Top, Cursors.Arrow, hWndParent)
        ParentIcon = Nothing
        ParentTitle = ""
        Skin = Theme
        ' These four flags are read once, at construction.
        Me.ParentBtns.HelpBox = ((GetWindowLong(hWndParent, GetWindowLongFlags.ExStyle) And WindowExStyles.ContextHelp) <> 0)
        Me.ParentBtns.MinBox = ((GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.MinimizeBox) <> 0)
        Me.ParentBtns.MaxBox = ((GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.MaximizeBox) <> 0)
        ' ResBox reflects the parent's maximized state only at construction; every HitTest call
        ' below passes the current state, read again from the parent's style.
        Me.ParentBtns.ResBox = ((GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.Maximize) <> 0)
    End Sub
    Public Sub TopMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim r As Globals.BtnTest = Skin.HitTest(e.Location, Me.Pos.Size, ParentBtns, (GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.Maximize) <> 0)
            ' A double click off the buttons is forwarded as a caption double-click, so the parent
            ' decides on its own whether to maximize or restore.
            If e.Clicks = 2 And r = Globals.BtnTest.TopBorder Then
                ReleaseCapture()
                MouseDblClick()
            ElseIf ParentBtns.MouseOver = Globals.BtnTest.TopBorder Then
                EnterState(HitTestValues.Caption)
            Else
                ParentBtns.MouseOver = r
                PressedBtn = r
                ParentBtns.OverState = Globals.BtnState.Pressed
                RaiseEvent BtnStateChanged()
            End If
        End If
        If e.Button = MouseButtons.Right Then
            ' The screen cursor position is packed with X in the low word and Y in the high word.
            ' AbortIfHang returns at once instead of blocking on a hung parent.
            SendMessageTimeout(hWndParent, WindowMessages.Getsysmenu, IntPtr.Zero,
                                       MakeDWord(Cursor.Position.X, Cursor.Position.Y), SendMessageTimeOutFlags.AbortIfHang, 0, Nothing)
        End If
    End Sub

    Public Sub TopMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        ' Hover is cleared and the state set back to Normal on every button release, before any
        ' command is sent, so the repaint shows no button still pressed.
        ParentBtns.MouseOver = Globals.BtnTest.TopBorder
        ParentBtns.OverState = Globals.BtnState.Normal
        RaiseEvent BtnStateChanged()
        Dim ResBox As Boolean = (GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.Maximize) <> 0
        If e.Button = MouseButtons.Left Then
            ReleaseCapture()
            ' The pressed button acts only when the release point is over that same button.
            Dim Released As Globals.BtnTest = Skin.HitTest(e.Location, Me.Pos.Size, ParentBtns, ResBox)
            If Released <> PressedBtn Then Released = Globals.BtnTest.TopBorder
            PressedBtn = Globals.BtnTest.TopBorder
            Select Case Released
                Case Globals.BtnTest.Min
                    SendMessageTimeout(hWndParent, WindowMessages.SysCommand, New IntPtr(SystemCommands.Minimize), IntPtr.Zero, SendMessageTimeOutFlags.AbortIfHang, 0, Nothing)
                ' Both maximize and restore go through the caption double-click, leaving the
                ' parent to decide which applies.
                Case Globals.BtnTest.Max, Globals.BtnTest.Res
                    MouseDblClick()
                Case Globals.BtnTest.Help
                    SendMessageTimeout(hWndParent, WindowMessages.SysCommand, New IntPtr(SystemCommands.ContextHelp), IntPtr.Zero, SendMessageTimeOutFlags.AbortIfHang, 0, Nothing)
                Case Globals.BtnTest.Close
                    SendMessageTimeout(hWndParent, WindowMessages.SysCommand, New IntPtr(SystemCommands.Close), IntPtr.Zero, SendMessageTimeOutFlags.AbortIfHang, 0, Nothing)
            End Select
        End If
    End Sub

#Region "Mouse Interaction"
    Public Sub MouseDblClick()
        SendMessageTimeout(hWndParent, WindowMessages.NclButtonDblClk, New IntPtr(HitTestValues.Caption), IntPtr.Zero, SendMessageTimeOutFlags.AbortIfHang, 0, Nothing)
    End Sub
    Public Sub TopMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' The position comes from Cursor.Position converted to client coordinates, not from
        ' e.Location.
        Dim t As Globals.BtnTest = Skin.HitTest(Me.PointToClient(Cursor.Position), Me.Pos.Size, ParentBtns, (GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.Maximize) <> 0)
        ' While a button is held, MouseOver follows the pointer and OverState stays Pressed until
        ' MouseUp. Otherwise an event is raised only when the part under the pointer changes, and
        ' that change sets Hover.
        If ParentBtns.OverState = Globals.BtnState.Pressed Then
            ParentBtns.MouseOver = t
            RaiseEvent BtnStateChanged()
        ElseIf ParentBtns.MouseOver <> t Then
            ParentBtns.MouseOver = t
            ParentBtns.OverState = Globals.BtnState.Hover
            RaiseEvent BtnStateChanged()
        End If
    End Sub

    Public Sub TopMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ' OverState is left unchanged here; only MouseOver returns to plain border.
        ParentBtns.MouseOver = Globals.BtnTest.TopBorder
        RaiseEvent BtnStateChanged()
    End Sub
#End Region

End Class
