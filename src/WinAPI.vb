' Collects the Win32 structures, constants and user32, gdi32 and psapi declarations that the
' border windows use. These cover window styles, message IDs, hit-test codes, system commands and
' per-pixel alpha blending for layered windows. The structures mirror native layouts field by
' field and are passed ByRef so the API can fill them. A few helpers pack and unpack the 16-bit
' halves of message parameters, such as the screen point sent with the system menu message.
Option Compare Text


Public Module WinAPI
#Region "Public Structs"
    ''' <summary>
    ''' Mirrors WINDOWPLACEMENT; length must hold the structure's size before GetWindowPlacement is
    ''' called. Win32 fills normalPosition as left, top, right, bottom, so Rectangle's Width and
    ''' Height receive the right and bottom edges.
    ''' </summary>
    Public Structure WindowPlacement
        Dim length As Integer
        Dim flags As Integer
        Dim showCmd As Integer
        Dim minPosition As Drawing.Point
        Dim maxPosition As Drawing.Point
        Dim normalPosition As Drawing.Rectangle
    End Structure
    ''' <summary>
    ''' Mirrors WINDOWPOS, the data carried in lParam of window-position messages; cx and cy are the
    ''' width and height, not a right or bottom edge.
    ''' </summary>
    Structure WindowPos
        Dim hwnd As IntPtr
        Dim hwndInsertAfter As IntPtr
        Dim x As Integer
        Dim y As Integer
        Dim cx As Integer
        Dim cy As Integer
        Dim flags As Integer
    End Structure
    ''' <summary>
    ''' Four bytes in the BLENDFUNCTION order. A SourceConstantAlpha of 255 leaves opacity to the
    ''' per-pixel alpha alone, and lower values fade the whole image on top of it.
    ''' </summary>
    Structure BlendFunction
        Dim BlendOp As Byte
        Dim BlendFlags As Byte
        Dim SourceConstantAlpha As Byte
        Dim AlphaFormat As Byte

        Sub New(ByVal Op As Byte, ByVal Flags As Byte, ByVal Alpha As Byte, ByVal Format As AlphaFormatFlags)
            BlendOp = Op
            BlendFlags = Flags
            SourceConstantAlpha = Alpha
            AlphaFormat = Format
        End Sub
    End Structure
    ''' <summary>
    ''' Mirrors the Win32 RECT, with edges rather than a size. For Left 10, Top 20, Right 110 and
    ''' Bottom 70, Width is 100 and Height is 50. GetWindowRect fills it in screen coordinates, as
    ''' SkinBorder.Pos does.
    ''' </summary>
    Structure Rect
        Sub New(ByVal pLeft As Integer, ByVal pTop As Integer, ByVal pRight As Integer, ByVal pBottom As Integer)
            Left = pLeft
            Top = pTop
            Right = pRight
            Bottom = pBottom
        End Sub

        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public ReadOnly Property Height As Integer
            Get
                Return Bottom - Top
            End Get
        End Property
        Public ReadOnly Property Width As Integer
            Get
                Return Right - Left
            End Get
        End Property
        Public ReadOnly Property Size As Drawing.Size
            Get
                Return New Drawing.Size(Width, Height)
            End Get
        End Property

        Public ReadOnly Property Location As Drawing.Point
            Get
                Return New Drawing.Point(Left, Top)
            End Get
        End Property
    End Structure
#End Region

#Region "Public Enum"
    ''' <summary>
    ''' nCmdShow values for ShowWindow. Max shares the value 11 with ForceMinimize as the highest
    ''' defined command.
    ''' </summary>
    Public Enum ShowWindowFlags As Integer
        Hide = 0
        Normal = 1
        ShowMinimized = 2
        ShowMaximized = 3
        ShowNoActivate = 4
        Show = 5
        Minimize = 6
        ShowMinNoActive = 7
        ShowNA = 8
        Restore = 9
        ShowDefault = 10
        ForceMinimize = 11
        Max = 11
    End Enum
    ''' <summary>
    ''' Bit flags combined with Or for AnimateWindow; Hide with Blend fades a window out, and
    ''' Activate with Blend fades it in.
    ''' </summary>
    Public Enum AnimateWindowFlags As Integer
        HOR_POSITIVE = &H1
        HOR_NEGATIVE = &H2
        VER_POSITIVE = &H4
        VER_NEGATIVE = &H8
        Center = &H10
        Hide = &H10000
        Activate = &H20000
        Slide = &H40000
        Blend = &H80000
    End Enum
    ''' <summary>
    ''' With Alpha, UpdateLayeredWindow blends through the pblend argument; with ColorKey, it makes
    ''' the crKey color transparent instead.
    ''' </summary>
    Public Enum UpdateLayeredWindowFlags As Integer
        ColorKey = &H1
        Alpha = &H2
        Opaque = &H4
    End Enum
    ''' <summary>
    ''' Alpha tells the blend that the source bitmap carries its own per-pixel alpha channel, which
    ''' GDI expects to be premultiplied.
    ''' </summary>
    Public Enum AlphaFormatFlags As Byte
        Over = 0
        Alpha = &H1
    End Enum
    Public Enum SystemMetrics As Integer
        CYCAPTION = 4
        CXDLGFRAME = 7
    End Enum
    ''' <summary>
    ''' Negative byte offsets into a window's data for GetWindowLong and SetWindowLong. On a
    ''' top-level window, hWndParent sets the owner rather than a true parent, which is how
    ''' SkinBorder ties itself to its target.
    ''' </summary>
    Public Enum GetWindowLongFlags As Integer
        ID = (-12)
        Style = (-16)
        ExStyle = (-20)
        hWndParent = (-8)
    End Enum
    Public Enum GetClassLongFlags As Integer
        hIconSm = -34
        hIcon = -14
    End Enum

    ''' <summary>
    ''' Message IDs written in decimal: 161 is &amp;HA1, 163 is &amp;HA3 and 274 is &amp;H112. IDs
    ''' from User upward form the range free for private messages.
    ''' </summary>
    Public Enum WindowMessages As Integer
        Geticon = 127
        Getsysmenu = 787
        Lbuttondblclk = 515
        Lbuttondown = 513
        Lbuttonup = 514
        NclButtonDblClk = 163
        Nclbuttondown = 161
        Querydragicon = 55
        SysCommand = 274
        Themechanged = 794

        User = &H400
    End Enum

    ''' <summary>
    ''' Codes a window returns from nonclient hit testing and receives as wParam of nonclient mouse
    ''' messages. TopBorder sends Caption so the parent reacts as if its own title bar had been
    ''' clicked.
    ''' </summary>
    Public Enum HitTestValues As Integer
        HTerror = (-2)
        Transparent = (-1)
        NoWhere = 0
        Client = 1
        Caption = 2
        Sysmenu = 3
        GrowBox = 4
        Menu = 5
        HScroll = 6
        VScroll = 7
        MinButton = 8
        MaxButton = 9
        Left = 10
        Right = 11
        Top = 12
        TopLeft = 13
        TopRight = 14
        Bottom = 15
        BottomLeft = 16
        BottomRight = 17
        Border = 18
        Htobject = 19
        Close = 20
        Help = 21
    End Enum
    ''' <summary>
    ''' wParam values for WM_SYSCOMMAND. A window receiving them should mask wParam with &amp;HFFF0
    ''' before comparing, because the system uses the low four bits.
    ''' </summary>
    Enum SystemCommands As Integer
        Close = &HF060
        ContextHelp = &HF180
        Sc_Default = &HF160
        HotKey = &HF150
        HScroll = &HF080
        KeyMenu = &HF100
        Maximize = &HF030
        Minimize = &HF020
        MonitorPower = &HF170
        MouseMenu = &HF090
        Move = &HF010
        NextWindow = &HF040
        PrevWindow = &HF050
        Restore = &HF120
        ScreenSave = &HF140
        Size = &HF000
        TaskList = &HF130
        VScroll = &HF070
    End Enum

#End Region

#Region "Layouts"
    Enum Layout
        Rtl = 1
    End Enum
#End Region

#Region "Keys"
    ''' <summary>
    ''' Bits for the uFlags argument of SetWindowPos, combined with Or; NoMove and NoSize make the
    ''' position and size arguments ignored.
    ''' </summary>
    Enum SetWindowPosFlags As UInteger
        NoSize = &H1
        NoMove = &H2
        NoZOrder = &H4
        NoRedraw = &H8
        NoActivate = &H10
        FrameChanged = &H20
        ShowWindow = &H40
        HideWindow = &H80
        NoCopyBits = &H100
        NoOwnerZOrder = &H200
        NoSendChanging = &H400
    End Enum
    ''' <summary>
    ''' Special handle values passed as hWndInsertAfter; Top is zero, so it equals a null window
    ''' handle.
    ''' </summary>
    Enum hWndInsertAfterFlags As Integer
        Bottom = 1
        NoTopMost = -2
        Top = 0
        TopMost = -1
    End Enum
#End Region

#Region "Window Styles"
    ''' <summary>
    ''' Several names share bits: MinimizeBox equals Group, MaximizeBox equals TabStop, Sizebox
    ''' equals ThickFrame, and Iconic equals Minimize. Caption is two bits, Border and DlgFrame, so
    ''' testing it needs (style And Caption) = Caption, not merely a non-zero result. Popup sets the
    ''' sign bit and is therefore negative as an Integer.
    ''' </summary>
    Enum WindowStyles As Integer
        OverLapped = &H0
        Popup = &H80000000
        Child = &H40000000
        Minimize = &H20000000
        Visible = &H10000000
        Disabled = &H8000000
        ClipSiblings = &H4000000
        ClipChildren = &H2000000
        Maximize = &H1000000
        Border = &H800000
        DlgFrame = &H400000
        VScroll = &H200000
        HScroll = &H100000
        SysMenu = &H80000
        ThickFrame = &H40000
        Group = &H20000
        TabStop = &H10000

        MinimizeBox = &H20000
        MaximizeBox = &H10000

        Caption = &HC00000 'Border Or DLGFRAME
        Tiled = &H0
        Iconic = &H20000000
        Sizebox = &H40000
        Tiledwindow = &HCF0000
        Overlappedwindow = &HCF0000
        PopupWindow = &H80880000
        ChildWindow = &H40000000
    End Enum
    ''' <summary>
    ''' Declared as UInteger; the combined members OverLappedWindow and PaletteWindow are built from
    ''' the single-bit members that follow.
    ''' </summary>
    Enum WindowExStyles As UInteger
        AcceptFiles = &H10
        AppWindow = &H40000
        ClientEdge = &H200
        Composited = &H2000000
        ContextHelp = &H400
        ControlParent = &H10000
        DlgModalFrame = &H1
        LayoutRtl = &H400000
        Left = &H0
        LeftScrollBar = &H4000
        LtrReading = &H0
        Layered = &H80000
        MdiChild = &H40
        NoActivate = &H8000000
        NoInheritlayout = &H100000
        NoParentnotify = &H4
        OverLappedWindow = WindowEdge Or ClientEdge
        PaletteWindow = WindowEdge Or ToolWindow Or TopMost
        Right = &H1000
        RightScrollbar = &H0
        RtlReading = &H2000
        StaticEdge = &H20000
        ToolWindow = &H80
        TopMost = &H8
        Transparent = &H20
        WindowEdge = &H100
    End Enum
#End Region

#Region "API Constants"
    ''' <summary>
    ''' With AbortIfHang, SendMessageTimeout returns without waiting when the receiving thread is
    ''' judged hung, so a frozen target window cannot stall the skin's thread.
    ''' </summary>
    Public Enum SendMessageTimeOutFlags As Integer
        Normal = &H0
        Block = &H1
        AbortIfHang = &H2
        NoTimeOutIfNotHung = &H8
    End Enum
    ''' <summary>
    ''' Plain Integer copies of values that the enums above also hold, for code that passes raw
    ''' numbers.
    ''' </summary>
    Public Const GWL_STYLE As Integer = -16
    Public Const GWL_EXSTYLE As Integer = -20
    Public Const GWLP_HWNDPARENT As Integer = -8
    Public Const WS_MAXIMIZE As Integer = &H1000000
    Public Const WS_EX_TOPMOST As Integer = &H8
    Public Const WM_GETICON As Integer = &H7F
    Public Const WM_QUERYDRAGICON As Integer = &H37
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_FRAMECHANGED As Integer = &H20
    Public Const ULW_ALPHA As Integer = &H2
    Public Const AW_HIDE As Integer = &H10000
    Public Const AW_BLEND As Integer = &H80000
#End Region

#Region "API Functions"
    ''' <summary>
    ''' Auto marshals strings as Unicode on Windows NT-based systems and selects the matching A or W
    ''' export.
    ''' </summary>
    Public Declare Auto Function GetForegroundWindow Lib "user32.dll" Alias "GetForegroundWindow" () As IntPtr
    Public Declare Auto Function AnimateWindow Lib "user32.dll" Alias "AnimateWindow" (ByVal hwnd As IntPtr, ByVal time As Integer, ByVal flags As Integer) As Boolean
    Public Declare Auto Function ShowWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Public Declare Auto Function IsChild Lib "user32" (ByVal hWndParent As IntPtr, ByVal hWnd As IntPtr) As Boolean
    Public Declare Auto Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    ''' <summary>
    ''' hdcSrc is the memory DC holding the bitmap to show, pprSrc the point in it where copying
    ''' starts, pptDst the new screen position and psize the window size. Passing a null pptDst or
    ''' psize keeps the current value.
    ''' </summary>
    Public Declare Auto Function UpdateLayeredWindow Lib "user32" Alias "UpdateLayeredWindow" (ByVal hwnd As IntPtr, ByVal hdcDst As IntPtr, ByRef pptDst As Drawing.Point, ByRef psize As Drawing.Size,
                                                                                               ByVal hdcSrc As IntPtr, ByRef pprSrc As Drawing.Point, ByVal crKey As Integer,
                                                                                               ByRef pblend As WinAPI.BlendFunction, ByVal dwFlags As Integer) As Boolean
    Public Declare Auto Function GetDC Lib "user32" Alias "GetDC" (ByVal hWnd As IntPtr) As IntPtr
    Public Declare Auto Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Boolean
    Public Declare Auto Function CreateCompatibleDC Lib "gdi32.dll" Alias "CreateCompatibleDC" (ByVal hDC As IntPtr) As IntPtr
    Public Declare Auto Function CreateCompatibleBitmap Lib "gdi32.dll" Alias "CreateCompatibleBitmap" (ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
    Public Declare Auto Function DeleteDC Lib "gdi32.dll" Alias "DeleteDC" (ByVal hDC As IntPtr) As Boolean
    Public Declare Auto Function SelectObject Lib "gdi32.dll" Alias "SelectObject" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Public Declare Auto Function DeleteObject Lib "gdi32.dll" Alias "DeleteObject" (ByVal hObject As IntPtr) As Boolean
    Public Declare Auto Function BitBlt Lib "gdi32.dll" Alias "BitBlt" (ByVal hdc As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Drawing.CopyPixelOperation) As Boolean
    Public Declare Auto Function AlphaBlend Lib "gdi32.dll" Alias "GdiAlphaBlend" (ByVal hdcDest As IntPtr, ByVal nXOriginDest As Integer, ByVal nYOriginDest As Integer, ByVal nWidthDest As Integer, ByVal nHeightDest As Integer, ByVal hdcSrc As IntPtr, ByVal nXOriginSrc As Integer, ByVal nYOriginSrc As Integer, ByVal nWidthSrc As Integer, ByVal nHeightSrc As Integer, ByVal blendFunction As BlendFunction) As Boolean
    ''' <summary>
    ''' Takes a process handle; it trims that process's working set, and its pages fault back in on
    ''' use.
    ''' </summary>
    Public Declare Auto Function EmptyWorkingSet Lib "psapi.dll" Alias "EmptyWorkingSet" (ByVal hwnd As IntPtr) As Boolean
    ''' <summary>
    ''' Every call with the same string returns the same ID across processes in the session, in the
    ''' range &amp;HC000 to &amp;HFFFF, so separate programs can agree on the message Settings
    ''' registers.
    ''' </summary>
    Public Declare Auto Function RegisterWindowMessage Lib "user32.dll" Alias "RegisterWindowMessage" (ByVal lpString As String) As Integer
    Public Declare Auto Function ReleaseCapture Lib "user32.dll" Alias "ReleaseCapture" () As Boolean
        Public Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        ''' <summary>
        ''' Returns non-zero on success; when the call times out or the target is hung, it returns
        ''' zero and result is not set.
        ''' </summary>
        Public Declare Auto Function SendMessageTimeout Lib "user32.dll" Alias "SendMessageTimeout" (windowHandle As IntPtr, Msg As Integer, wParam As IntPtr, lParam As IntPtr, flags As SendMessageTimeOutFlags, timeout As Integer, ByRef result As IntPtr) As IntPtr
    Public Declare Auto Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Int32, ByVal X As Int32, ByVal Y As Int32, ByVal cx As Int32, ByVal cy As Int32, ByVal uFlags As UInteger) As Boolean
    ''' <summary>
    ''' Returns the previous value at that offset, or zero on failure.
    ''' </summary>
    Public Declare Auto Function SetWindowLong Lib "User32.Dll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As IntPtr) As Integer
    Public Declare Auto Function GetWindowLong Lib "User32.Dll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer

    Public Declare Auto Function FindWindow Lib "User32.Dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    ''' <summary>
    ''' These aliases of FindWindow type the unused argument as IntPtr, so IntPtr.Zero passes a null
    ''' pointer rather than an empty string.
    ''' </summary>
    Public Declare Auto Function FindWindowByClass Lib "User32.Dll" Alias "FindWindow" (ByVal lpClassName As String, ByVal zero As IntPtr) As IntPtr
    Public Declare Auto Function FindWindowByCaption Lib "User32.Dll" Alias "FindWindow" (ByVal zero As IntPtr, ByVal lpWindowName As String) As IntPtr

    Public Declare Auto Function GetClassLong Lib "user32.dll" Alias "GetClassLong" (ByVal hwnd As IntPtr, ByVal index As Integer) As IntPtr
    Public Declare Auto Function IsWindow Lib "user32.dll" Alias "IsWindow" (ByVal hWnd As IntPtr) As Boolean
    ''' <summary>
    ''' lpString must have a capacity of at least cch characters; the return value is the number of
    ''' characters copied, without the terminator.
    ''' </summary>
    Public Declare Auto Function GetWindowText Lib "user32.dll" Alias "GetWindowText" (ByVal hwnd As IntPtr, ByVal lpString As Text.StringBuilder, ByVal cch As Integer) As Integer
    Public Declare Auto Function SetWindowRgn Lib "user32.dll" Alias "SetWindowRgn" (ByVal hWnd As IntPtr, ByVal hRgn As IntPtr, ByVal bRedraw As Boolean) As IntPtr
    Public Declare Auto Function GetWindowPlacement Lib "user32.dll" Alias "GetWindowPlacement" (ByVal hWnd As IntPtr, ByRef lpwndpl As WindowPlacement) As Boolean
    ''' <summary>
    ''' The rectangle covers the whole window, nonclient area included, in screen coordinates.
    ''' </summary>
    Public Declare Auto Function GetWindowRect Lib "user32.dll" Alias "GetWindowRect" (ByVal hWnd As IntPtr, ByRef lpRect As Rect) As Boolean
    Public Declare Auto Function GetSystemMetrics Lib "user32.dll" Alias "GetSystemMetrics" (ByVal smIndex As SystemMetrics) As Integer
    Public Declare Auto Function IsWindowVisible Lib "user32.dll" Alias "IsWindowVisible" (ByVal hwnd As IntPtr) As Boolean

#End Region

#Region "Functions to Handle multiple word types"

    ''' <summary>
    ''' The first argument goes to the low 16 bits and the second to the high 16. Callers pass
    ''' (X, Y), so X lands low and Y high. For example, MakeDWord(100, 200)
    ''' = 200 * 65536 Or 100 = &amp;HC80064. The second argument must lie in -32768..32767 or the
    ''' multiplication overflows Integer.
    ''' </summary>
    Public Function MakeDWord(ByVal LoWord As Integer, ByVal HiWord As Integer) As IntPtr
        ' Masking the low word keeps a negative X from spreading into the high half. For example,
        ' MakeDWord(-5, 10) gives 10 * 65536 Or 65531 = 720891. A negative Y, such as -1, makes
        ' the whole Integer negative, and it is then sign-extended into the IntPtr.
        MakeDWord = (HiWord * 65536) Or (LoWord And 65535)
    End Function
    Public Function LoWord(ByRef pIntValue As Integer) As Integer
        ' The mask gives an unsigned 0..65535 result, so a packed -5 comes back as 65531. For
        ' &HC80064, the result is 100.
        LoWord = pIntValue And &HFFFF&
    End Function
    ''' <summary>
    ''' The result is always the unsigned high 16 bits, 0..65535. For example, &amp;HC80064 takes
    ''' the Else branch and gives &amp;HC80000 \ 65536 = 200.
    ''' </summary>
    Public Function HiWord(ByRef pIntValue As Integer) As Integer
        ' This branch handles the sign bit. For &HFFFF0000, And &H7FFF0000 leaves 32767 after
        ' division, and Or &H8000 restores bit 15, giving 65535. Dividing the negative value
        ' directly would give a negative result instead.
        If (pIntValue And &H80000000) = &H80000000 Then
            HiWord = (pIntValue And &H7FFF0000) \ 65536 Or &H8000
        Else
            HiWord = (pIntValue And &HFFFF0000) \ 65536
        End If
    End Function
#End Region

End Module
