Option Compare Text

''' <summary>
''' Base class for every border piece: an owned, layered tool window that draws part of the frame of
''' the target window.
''' </summary>
Public Class SkinBorder
    Inherits Form
    Public hWndParent As IntPtr
    Public Type As Globals.BorderID

    Public Sub New(ByVal SkinType As Globals.BorderID, ByVal CursorsType As Cursor, ByVal hWnd As IntPtr)
        Type = SkinType
        hWndParent = hWnd
        ' The resize cursor is shown only when the target window has a sizing frame.
        If (GetWindowLong(hWndParent, GetWindowLongFlags.Style) And WindowStyles.Sizebox) <> 0 Then
            Me.Cursor = CursorsType
        End If
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ' The style becomes Popup alone. The extended style makes the window layered, so its
        ' pixels come only from UpdateLayeredWindow, and a tool window, so it stays off the
        ' taskbar. The target window becomes the owner, so the border stays above it and is
        ' hidden and destroyed together with it.
        SetWindowLong(Me.Handle, GetWindowLongFlags.Style, New IntPtr(WindowStyles.Popup))
        SetWindowLong(Me.Handle, GetWindowLongFlags.ExStyle, New IntPtr(WindowExStyles.Layered Or WindowExStyles.ToolWindow Or WindowExStyles.NoParentnotify))
        SetWindowLong(Me.Handle, GetWindowLongFlags.hWndParent, hWnd)
    End Sub

    Public Sub EnterState(ByVal HitTest As HitTestValues)
        ' Capture is released first so that the parent's own move or size loop receives the mouse.
        ReleaseCapture()
        SetWindowPos(hWndParent, hWndInsertAfterFlags.Top, 0, 0, 0, 0, SetWindowPosFlags.NoZOrder Or SetWindowPosFlags.NoMove Or SetWindowPosFlags.NoSize)
        ' The parent behaves as if its own frame had been pressed at the given hit-test area.
        SendMessageTimeout(hWndParent, WindowMessages.Nclbuttondown, New IntPtr(HitTest), IntPtr.Zero, SendMessageTimeOutFlags.AbortIfHang, 0, Nothing)
    End Sub

    Public Sub UpdateLayered(ByVal Skin As BSSkin, ByVal Pos As Drawing.Point, ByVal SrcRect As Drawing.Rectangle)
        ' Pixels come from Settings.GSkin's buffer, starting at SrcRect's location. The window is
        ' sized to SrcRect, placed at Pos in screen coordinates, and blended with per-pixel alpha.
        UpdateLayeredWindow(Me.Handle, Skin.Buffer.DC, Pos, New Drawing.Size(SrcRect.Width, SrcRect.Height), Settings.GSkin.Buffer.DC, New Point(SrcRect.X, SrcRect.Y), 0, Settings.GSkin.Buffer.pBlend, UpdateLayeredWindowFlags.Alpha)
    End Sub

    ''' <summary>
    ''' Queried again on every read. If GetWindowRect fails, all four edges stay zero.
    ''' </summary>
    Public ReadOnly Property Pos As Rect
        Get
            Dim ret As New Rect
            GetWindowRect(Me.Handle, ret)
            Return ret
        End Get
    End Property
End Class
