''' <summary>
''' Frames an existing window, known only by its handle, with four skinned layered windows (top,
''' left, right and bottom) that take the place of the parent's own border. The constructor builds
''' the four pieces, strips the parent's frame, then positions and paints them. After that,
''' ParentMoved, IconChanged, TextChanged, Maximize and Restore bring the frame back in line with
''' the parent's state. Every paint goes through Update, which composes all four pieces into the
''' skin's shared buffer as one frame-sized image, then pushes each slice to its own border window.
''' Pos reads the frame rectangle back from the border windows, so Refresh repaints at the last
''' drawn position.
''' </summary>
Public Class SkinWindow

    ''' <summary>
    ''' The top piece is a TopBorder, whose BtnStateChanged triggers a repaint. The other three
    ''' edges are SkinBorder windows whose MouseDown is forwarded with that edge's hit-test code.
    ''' </summary>
    Public WithEvents Top As TopBorder

    Public WithEvents Left, Right, Bottom As SkinBorder

    ''' <summary>
    ''' True between Maximize and Restore. While it is set, ParentMoved returns at once and Update
    ''' draws the maximized top image instead of the normal one.
    ''' </summary>
    Public Maximized As Boolean
    Dim Skin As BSSkin
    Dim ParentBtns As Globals.BorderBtns
    Dim ParentIcon As Drawing.Icon = Nothing
    ''' <summary>
    ''' ParentTitle is the text drawn in the title bar; hWndParent is the window whose frame this
    ''' object replaces.
    ''' </summary>
    Public ParentTitle As String = "", hWndParent As IntPtr

    ''' <summary>
    ''' This setter and Text both store the value and then repaint, so the title bar shows the
    ''' change at once.
    ''' </summary>
    WriteOnly Property Icon() As Drawing.Icon
        Set(ByVal value As Drawing.Icon)
            ParentIcon = value
            Refresh()
        End Set
    End Property
    WriteOnly Property Text() As String
        Set(ByVal Value As String)
            ParentTitle = Value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to all four pieces so that the whole frame shares one z-order class.
    ''' </summary>
    WriteOnly Property TopMost() As Boolean
        Set(ByVal Value As Boolean)
            Top.TopMost = Value
            Left.TopMost = Value
            Right.TopMost = Value
            Bottom.TopMost = Value
        End Set
    End Property

    WriteOnly Property Visible() As Boolean
        Set(ByVal Value As Boolean)
            Top.Visible = Value
            Left.Visible = Value
            Right.Visible = Value
            Bottom.Visible = Value
        End Set
    End Property

    WriteOnly Property Enabled() As Boolean
        Set(ByVal Value As Boolean)
            Top.Enabled = Value
            Left.Enabled = Value
            Right.Enabled = Value
            Bottom.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the owner of each border window to the given handle through GWLP_HWNDPARENT.
    ''' </summary>
    WriteOnly Property Parent() As IntPtr
        Set(ByVal value As IntPtr)
            WinAPI.SetWindowLong(Top.Handle, WinAPI.GWLP_HWNDPARENT, value)
            WinAPI.SetWindowLong(Right.Handle, WinAPI.GWLP_HWNDPARENT, value)
            WinAPI.SetWindowLong(Left.Handle, WinAPI.GWLP_HWNDPARENT, value)
            WinAPI.SetWindowLong(Bottom.Handle, WinAPI.GWLP_HWNDPARENT, value)
        End Set
    End Property

    ''' <summary>
    ''' Both the top border and this object keep the skin, so a theme change must go through here to
    ''' keep them in step. Nothing is repainted until the next Refresh, Move or Update.
    ''' </summary>
    WriteOnly Property Theme() As BSSkin
        Set(ByVal Value As BSSkin)
            Top.Skin = Value
            Skin = Value
        End Set
    End Property

    Sub New(ByVal hWnd As IntPtr, ByVal Theme As BSSkin)
        Skin = Theme
        hWndParent = hWnd

        Top = New TopBorder(hWnd, Skin)
        Left = New SkinBorder(Globals.BorderID.Left, Cursors.SizeWE, hWnd)
        Right = New SkinBorder(Globals.BorderID.Right, Cursors.SizeWE, hWnd)
        Bottom = New SkinBorder(Globals.BorderID.Bottom, Cursors.SizeNS, hWnd)

        ' If the parent is topmost, the borders are made topmost too, so they are not drawn under
        ' it.
        If (WinAPI.GetWindowLong(hWndParent, WinAPI.GWL_EXSTYLE) And WinAPI.WS_EX_TOPMOST) <> 0 Then
            TopMost = True
        End If

        ' Order matters here. The parent frame is removed and the borders are positioned before
        ' IconChanged and TextChanged run, because their setters call Refresh, and Refresh reads
        ' Pos back from the border windows.
        ParentBorder(ParentBorderFlags.Remove)
        ParentMoved()
        IconChanged()
        TextChanged()

        ' Visibility follows the parent. Maximize runs last so that it overrides the normal layout
        ' that ParentMoved has just drawn.
        Visible = WinAPI.IsWindowVisible(hWndParent)
        If (WinAPI.GetWindowLong(hWndParent, WinAPI.GWL_STYLE) And WinAPI.WS_MAXIMIZE) <> 0 Then
            Maximize()
        End If
    End Sub

    ''' <summary>
    ''' Matches a handle against the four border windows only, not against the parent. Refresh uses
    ''' it so that focus on a border counts as focus on the framed window.
    ''' </summary>
    Overloads Shared Operator =(ByVal Value1 As SkinWindow, ByVal Value2 As IntPtr) As Boolean
        If Value1.Top.Handle = Value2 Then Return True
        If Value1.Left.Handle = Value2 Then Return True
        If Value1.Right.Handle = Value2 Then Return True
        If Value1.Bottom.Handle = Value2 Then Return True

        Return False
    End Operator

    Overloads Shared Operator <>(ByVal Value1 As SkinWindow, ByVal Value2 As IntPtr) As Boolean
        Return Not Value1 = Value2
    End Operator

    ''' <summary>
    ''' Each side passes its own edge's hit-test code to EnterState; the top edge is not wired up
    ''' here.
    ''' </summary>
    Sub LeftMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Left.MouseDown
        Left.EnterState(WinAPI.HitTestValues.Left)
    End Sub
    Sub RightMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Right.MouseDown
        Right.EnterState(WinAPI.HitTestValues.Right)
    End Sub
    Sub BottomMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Bottom.MouseDown
        Bottom.EnterState(WinAPI.HitTestValues.Bottom)
    End Sub

    Sub HoverChanged() Handles Top.BtnStateChanged
        Refresh()
    End Sub

    ''' <summary>
    ''' The side pieces are hidden and the max and restore buttons are swapped. The top is then
    ''' drawn at 0,0 and always sized to the primary screen's bounds.
    ''' </summary>
    Sub Maximize()
        Left.Visible = False
        Right.Visible = False
        Bottom.Visible = False

        Maximized = True
        Top.ParentBtns.MaxBox = False
        Top.ParentBtns.ResBox = True

        Update(Globals.ImgState.Activate, 0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
    End Sub

    ''' <summary>
    ''' Visible re-shows the sides that Maximize hid. Maximized is cleared before ParentMoved,
    ''' because ParentMoved returns early while it is set.
    ''' </summary>
    Sub Restore()
        Visible = True
        Maximized = False
        Top.ParentBtns.MaxBox = True
        Top.ParentBtns.ResBox = False
        ParentMoved()
    End Sub

    Sub ParentMoved()
        If Maximized Then Exit Sub

        Dim r As New WinAPI.Rect
        WinAPI.GetWindowRect(hWndParent, r)

        ' The border-removal message is sent again on every move, not just once in the
        ' constructor.
        ParentBorder(ParentBorderFlags.Remove)

        ' Let f be the dialog-frame metric. Then X = r.Left - LeftImg.Width + f, and Y = r.Top +
        ' (CaptionHeight - TopImg.Height) + f. Width adds (LeftImg.Width - f) + (RightImg.Width -
        ' f). Height takes away the same top offset and adds (BottomImg.Height - f). Example: r at
        ' (100,100), 600x400, side images 8 wide, TopImg 30 high, BottomImg 8 high, caption 23, f
        ' 3. This gives X 95, Y 96, width 610 and height 409.
        Move(r.Left - Skin.LeftImg.Width + WinAPI.GetSystemMetrics(WinAPI.SystemMetrics.CXDLGFRAME), r.Top + ((Windows.Forms.SystemInformation.CaptionHeight - Skin.TopImg.Height) + WinAPI.GetSystemMetrics(WinAPI.SystemMetrics.CXDLGFRAME)), r.Width + Skin.LeftImg.Width - WinAPI.GetSystemMetrics(WinAPI.SystemMetrics.CXDLGFRAME) + (Skin.RightImg.Width - WinAPI.GetSystemMetrics(WinAPI.SystemMetrics.CXDLGFRAME)), r.Height - (Windows.Forms.SystemInformation.CaptionHeight - Skin.TopImg.Height + WinAPI.GetSystemMetrics(WinAPI.SystemMetrics.CXDLGFRAME)) + (Skin.BottomImg.Height - WinAPI.GetSystemMetrics(WinAPI.SystemMetrics.CXDLGFRAME)))
    End Sub

    Sub Refresh()
        Dim State As Globals.ImgState = Globals.ImgState.Activate
        ' Draws the inactive look only when the parent is not active and the foreground window is
        ' not one of this frame's own border windows.
        If GlobalFunc.WinActive(hWndParent) = False And Not Me = WinAPI.GetForegroundWindow Then State = Globals.ImgState.DeActivate
        Update(State, Pos.X, Pos.Y, Pos.Width, Pos.Height)
    End Sub
    Sub Refresh(ByVal State As Globals.ImgState)
        Update(State, Pos.X, Pos.Y, Pos.Width, Pos.Height)
    End Sub

    ''' <summary>
    ''' Always paints in the active state, whatever the current focus.
    ''' </summary>
    Sub Move(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
        Update(Globals.ImgState.Activate, X, Y, Width, Height)
    End Sub

    ''' <summary>
    ''' The buffer is laid out as the whole frame with its origin at 0,0. The source rects pick each
    ''' piece out of it, and the points place that piece on screen. Example: frame 800x600 at
    ''' (100,50), TopImg 30 high, BottomImg 8 high, side images 8 wide. LeftSrcRect is (0,30,8,562),
    ''' RightSrcRect is (792,30,8,562) and BottomSrcRect is (0,592,800,8). LeftPos is (100,80),
    ''' RightPos is (892,80) and BottomPos is (100,642).
    ''' </summary>
    Sub Update(ByVal State As Globals.ImgState, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)

        Dim TopSrcRect As New Rectangle(0, 0, Width, Skin.TopImg.Height)
        Dim MaximizedTopSrcRect As New Rectangle(0, 0, Width, Skin.MaximizedTopImg.Height)
        Dim LeftSrcRect As New Rectangle(0, Skin.TopImg.Height, Skin.LeftImg.Width, Height - (Skin.TopImg.Height + Skin.BottomImg.Height))
        Dim RightSrcRect As New Rectangle(Width - Skin.RightImg.Width, Skin.TopImg.Height, Skin.RightImg.Width, Height - (Skin.TopImg.Height + Skin.BottomImg.Height))
        Dim BottomSrcRect As New Rectangle(0, Height - Skin.BottomImg.Height, Width, Skin.BottomImg.Height)

        Dim TopPos As New Point(X, Y), BottomPos As New Point(X, Y + (Height - Skin.BottomImg.Height))
        Dim LeftPos As New Point(X, Y + Skin.TopImg.Height), RightPos As New Point(X + Width - Skin.RightImg.Width, Y + Skin.TopImg.Height)

        ' Clears the frame-sized area of the buffer to black with a Blackness raster op, so no
        ' pixels from the last paint remain.
        WinAPI.BitBlt(Skin.Buffer.DC, 0, 0, Width, Height, Skin.Buffer.DC, 0, 0, CopyPixelOperation.Blackness)

        If Maximized Then
            If Settings.BlurEnabled Then Skin.DrawBlur(Globals.BorderID.MaximizedTop, MaximizedTopSrcRect, New Point(MaximizedTopSrcRect.X, MaximizedTopSrcRect.Y))
            Skin.DrawBorder(Globals.BorderID.MaximizedTop, State, MaximizedTopSrcRect)
            ' The reflection is drawn only in the active state, and only when Settings.Reflection
            ' is on.
            If Settings.Reflection And State = Globals.ImgState.Activate Then Skin.DrawReflection(X, Y, Width, Skin.MaximizedTopImg.Height, Maximized)
            Skin.DrawTitle(ParentTitle, MaximizedTopSrcRect, ParentIcon, Top.ParentBtns, State, Maximized)
        End If

        If Not Maximized Then
            If Settings.BlurEnabled Then Skin.DrawBlur(Globals.BorderID.Top, New Rectangle(TopPos.X, TopPos.Y, TopSrcRect.Width, TopSrcRect.Height), New Point(TopSrcRect.X, TopSrcRect.Y))
            Skin.DrawBorder(Globals.BorderID.Top, State, TopSrcRect)
            If Settings.Reflection And State = Globals.ImgState.Activate Then Skin.DrawReflection(X, Y, Width, Skin.TopImg.Height, Maximized)
            Skin.DrawTitle(ParentTitle, TopSrcRect, ParentIcon, Top.ParentBtns, State, Maximized)
        End If

        ' The sides and bottom are blurred only when FullBlur is set as well as BlurEnabled. The
        ' top is blurred whenever BlurEnabled is set.
        If Settings.BlurEnabled And Settings.FullBlur Then Skin.DrawBlur(Globals.BorderID.Left, New Rectangle(LeftPos.X, LeftPos.Y, LeftSrcRect.Width, LeftSrcRect.Height), New Point(LeftSrcRect.X, LeftSrcRect.Y))
        Skin.DrawBorder(Globals.BorderID.Left, State, LeftSrcRect)
        If Settings.BlurEnabled And Settings.FullBlur Then Skin.DrawBlur(Globals.BorderID.Right, New Rectangle(RightPos.X, RightPos.Y, RightSrcRect.Width, RightSrcRect.Height), New Point(RightSrcRect.X, RightSrcRect.Y))
        Skin.DrawBorder(Globals.BorderID.Right, State, RightSrcRect)
        If Settings.BlurEnabled And Settings.FullBlur Then Skin.DrawBlur(Globals.BorderID.Bottom, New Rectangle(BottomPos.X, BottomPos.Y, BottomSrcRect.Width, BottomSrcRect.Height), New Point(BottomSrcRect.X, BottomSrcRect.Y))
        Skin.DrawBorder(Globals.BorderID.Bottom, State, BottomSrcRect)

        ' The top window gets the maximized or normal top slice to match what was drawn above. The
        ' side slices are pushed even while they are hidden, which keeps Pos consistent.
        LayeredUpdate(Top.Handle, TopPos, If(Maximized, MaximizedTopSrcRect, TopSrcRect))
        LayeredUpdate(Left.Handle, LeftPos, LeftSrcRect)
        LayeredUpdate(Right.Handle, RightPos, RightSrcRect)
        LayeredUpdate(Bottom.Handle, BottomPos, BottomSrcRect)
    End Sub

    ''' <summary>
    ''' Shows the SrcRect region of the buffer on hWnd at Pos, at the rect's size, using per-pixel
    ''' alpha and the buffer's blend settings.
    ''' </summary>
    Private Sub LayeredUpdate(ByVal hWnd As IntPtr, ByVal Pos As Point, ByVal SrcRect As Rectangle)
        WinAPI.UpdateLayeredWindow(hWnd, Skin.Buffer.DC, Pos, New Size(SrcRect.Width, SrcRect.Height), Skin.Buffer.DC, New Point(SrcRect.X, SrcRect.Y), 0, Skin.Buffer.pBlend, WinAPI.ULW_ALPHA)
    End Sub

    Sub IconChanged()
        ' Clearing the icon first means no stale icon stays if every lookup fails. Each assignment
        ' also triggers a repaint.
        Icon = Nothing

        ' Tries sources in turn until one gives a handle: WM_GETICON small (0), WM_GETICON big
        ' (1), the class small icon, and then WM_QUERYDRAGICON.
        Dim IconHandle As IntPtr = WinAPI.SendMessage(hWndParent, WinAPI.WM_GETICON, IntPtr.Zero, IntPtr.Zero)
        If IconHandle = IntPtr.Zero Then IconHandle = WinAPI.SendMessage(hWndParent, WinAPI.WM_GETICON, New IntPtr(1), IntPtr.Zero)
        If IconHandle = IntPtr.Zero Then IconHandle = WinAPI.GetClassLong(hWndParent, WinAPI.GetClassLongFlags.hIconSm)
        If IconHandle = IntPtr.Zero Then IconHandle = WinAPI.SendMessage(hWndParent, WinAPI.WM_QUERYDRAGICON, New IntPtr(1), IntPtr.Zero)
        If IconHandle <> IntPtr.Zero Then Icon = Drawing.Icon.FromHandle(IconHandle)
    End Sub
    Sub TextChanged()
        ' GetWindowText copies at most the buffer's capacity, so longer titles are cut short.
        Dim x As New System.Text.StringBuilder(4096)
        WinAPI.GetWindowText(hWndParent, x, x.Capacity)
        Text = x.ToString
    End Sub

    ''' <summary>
    ''' Rebuilds the frame rectangle from where Update last placed the border windows: the origin
    ''' comes from Top, the width runs from Left's left edge to Right's right edge, and the height
    ''' runs from Top to Bottom's bottom edge.
    ''' </summary>
    ReadOnly Property Pos() As Rectangle
        Get
            Dim r As Rectangle
            r.X = Top.Pos.Left
            r.Y = Top.Pos.Top
            r.Width = Right.Pos.Right - Left.Pos.Left
            r.Height = Bottom.Pos.Bottom - Top.Pos.Top
            Return r
        End Get
    End Property

    Sub ParentBorder(ByVal Value As ParentBorderFlags)
        Select Case Value
            Case ParentBorderFlags.Remove
                WinAPI.SendMessage(hWndParent, Settings.BorderRemoveMsg, hWndParent, IntPtr.Zero)
            Case ParentBorderFlags.Restore
                ' Clears any window region and re-sends the theme message. SetWindowPos with
                ' FRAMECHANGED then makes the parent recalculate its frame without moving,
                ' resizing or changing z-order.
                WinAPI.SetWindowRgn(hWndParent, IntPtr.Zero, True)
                WinAPI.SendMessage(hWndParent, WinAPI.WindowMessages.Themechanged, IntPtr.Zero, IntPtr.Zero)
                WinAPI.SetWindowPos(hWndParent, WinAPI.hWndInsertAfterFlags.Top, 0, 0, 0, 0, WinAPI.SWP_FRAMECHANGED Or WinAPI.SWP_NOMOVE Or WinAPI.SWP_NOSIZE Or WinAPI.SWP_NOZORDER)
        End Select
    End Sub
    Enum ParentBorderFlags
        Remove = 0
        Restore = 1
    End Enum

    ''' <summary>
    ''' Closes all four border windows.
    ''' </summary>
    Public Sub Dispose()
        Top.Close()
        Right.Close()
        Left.Close()
        Bottom.Close()
        Finalize()
    End Sub
End Class
