' Keeps the border skins that follow other top-level windows, plus a hidden tray menu for their
' settings. On load it installs a native hook through the hook DLL, and it removes that hook when
' the form closes. The hook sends messages in the BorderSkinMsg range to this form, and each
' message's LParam holds the handle of the window concerned. WndProc finds the SkinWindow for that
' handle in SkinWindowsArray and passes the event to it. It creates a new skin only on the first
' Activated message, and only when the window's process is not excluded. Each tray item writes to
' Settings and, in most cases, calls RefreshAll so every skin picks up the change.
Option Compare Text
Option Explicit On

Public Class WindowsManager
    Public Declare Auto Function SetHook Lib "Hook DLL.dll" () As Boolean
    Public Declare Auto Function RemoveHook Lib "Hook DLL.dll" () As Boolean
    Public SkinWindowsArray As New ArrayList
    ''' <summary>
    ''' WndProc uses Enum.IsDefined on this enum, so any value listed here is treated as a hook
    ''' message, and all other messages go straight to the base WndProc.
    ''' </summary>
    Public Enum BorderSkinMsg
        Activated = &H401
        TitleChanged = &H402
        IconChanged = &H403
        Closed = &H404
        MinMax = &H405
        Sized = &H406
        Moved = &H407
        DeActivated = &H408
        VisibleChanged = &H40A
        EnabledChanged = &H40B
        NewActivated = 12
    End Enum
    Private Sub WindowsManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetCallWndHook(True)
    End Sub
    Private Sub WindowsManager_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The check on HookState means RemoveHook is only called after SetCallWndHook(True) has
        ' been called.
        If HookState = True Then SetCallWndHook(False)
    End Sub
    Private Sub WindowsManager_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Any attempt to show the form hides it again, so the tray icon is the only visible
        ' interface.
        Me.Visible = False
    End Sub
    ''' <summary>
    ''' ArrayList.Add returns the index of the new entry, so Item(Result) is the skin just built.
    ''' For example, with two skins already held, Add returns 2 and Item(2) is the new one.
    ''' </summary>
    Public Function AddNew(ByVal hWndParent As IntPtr) As SkinWindow
        Dim Result As Integer
        Dim SkinWindow As New SkinWindow(hWndParent, Settings.GSkin)
        Result = SkinWindowsArray.Add(SkinWindow)
        GlobalFunc.ClearMemory()
        Return SkinWindowsArray.Item(Result)
    End Function
    ''' <summary>
    ''' This is a linear search by parent handle that returns the first match, or Nothing when no
    ''' skin follows that window.
    ''' </summary>
    Public Function GetSkinWindow(ByVal hWndParent As IntPtr) As SkinWindow
        For Each skin As SkinWindow In SkinWindowsArray
            If skin.hWndParent = hWndParent Then Return skin
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Every skin takes the current global theme, repaints, and is realigned to its parent by
    ''' ParentMoved.
    ''' </summary>
    Public Sub RefreshAll()
        For Each skin As SkinWindow In SkinWindowsArray
            skin.Theme = Settings.GSkin
            skin.Refresh()
            skin.ParentMoved()
        Next
    End Sub
    ''' <summary>
    ''' This records the last value passed to SetCallWndHook; the Boolean results of SetHook and
    ''' RemoveHook are not read.
    ''' </summary>
    Dim HookState As Boolean = False
    Public Sub SetCallWndHook(ByVal Value As Boolean)
        If Value = True Then SetHook()
        If Value = False Then RemoveHook()
        HookState = Value
    End Sub
    ''' <summary>
    ''' The Finally block passes every message to the base WndProc, including after Exit Sub or an
    ''' exception.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            If [Enum].IsDefined(GetType(BorderSkinMsg), m.Msg) = True Then
                Dim skin As SkinWindow = GetSkinWindow(m.LParam)
                ' For a window with no skin, only Activated creates one, and only when its process
                ' name is absent from ExcludeList. Every other message for that window is ignored.
                If IsNothing(skin) Then
                    If m.Msg = BorderSkinMsg.Activated Then
                        If Settings.ExcludeList.Contains(GlobalFunc.WinGetProcessName(m.LParam)) = False Then AddNew(m.LParam)
                    End If
                    Exit Sub
                End If
                Select Case m.Msg
                    Case BorderSkinMsg.Activated
                        ' The Activate image is drawn unless the skin compares equal to WParam.
                        ' The parent is raised in either case.
                        If Not skin = m.WParam Then skin.Refresh(Globals.ImgState.Activate)
                        ' Insert-after Top with no move or size only raises the parent to the top of
                        ' the z-order, leaving its bounds alone.
                        WinAPI.SetWindowPos(skin.hWndParent, WinAPI.hWndInsertAfterFlags.Top, 0, 0, 0, 0, Globals.SetWindowPosFlags.SWP_NOSIZE Or Globals.SetWindowPosFlags.SWP_NOMOVE)
                    Case BorderSkinMsg.DeActivated
                        If Not skin = m.WParam Then skin.Refresh(Globals.ImgState.DeActivate)
                    Case BorderSkinMsg.Closed
                        ' The skin leaves the list before it is disposed, so later messages for
                        ' that handle find no skin. A later Activated message would build a fresh
                        ' one.
                        SkinWindowsArray.Remove(skin)
                        skin.Dispose()
                    Case BorderSkinMsg.Moved, BorderSkinMsg.Sized
                        skin.ParentMoved()
                    Case BorderSkinMsg.IconChanged
                        skin.IconChanged()
                    Case BorderSkinMsg.MinMax
                        ' A nonzero WParam maximizes and zero restores. For example, WParam 1
                        ' gives CInt 1, which is True, so Maximize runs.
                        If CBool(CInt(m.WParam)) = True Then skin.Maximize()
                        If CBool(CInt(m.WParam)) = False Then skin.Restore()
                    Case BorderSkinMsg.TitleChanged
                        skin.TextChanged()
                    Case BorderSkinMsg.VisibleChanged
                        ' The skin's visibility follows WParam. When it becomes visible, the
                        ' parent is raised to the top as on activation.
                        skin.Visible = CBool(CInt(m.WParam))
                        If CBool(CInt(m.WParam)) = True Then WinAPI.SetWindowPos(skin.hWndParent, WinAPI.hWndInsertAfterFlags.Top, 0, 0, 0, 0, Globals.SetWindowPosFlags.SWP_NOSIZE Or Globals.SetWindowPosFlags.SWP_NOMOVE)
                    Case BorderSkinMsg.EnabledChanged
                        skin.Enabled = CBool(CInt(m.WParam))
                End Select
            End If
        Catch ex As Exception
            ' Errors are only written to debug output, and the message still reaches the base
            ' WndProc.
            Debug.WriteLine("Error " & ex.Message & " At Methode " & ex.StackTrace)
        Finally
            MyBase.WndProc(m)
        End Try
    End Sub
    ''' <summary>
    ''' The menu's check marks are set from Settings. The blur value and full blur items are enabled
    ''' only while blur is on.
    ''' </summary>
    Private Sub On_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        TrayIcon.Icon = Me.Icon
        RefreshSkinItems()
        BlurStateItem.Checked = Settings.BlurEnabled
        BlurValueItem.Enabled = Settings.BlurEnabled
        FullBlurItem.Enabled = Settings.BlurEnabled
        ReflectItem.Checked = Settings.Reflection
        FullBlurItem.Checked = Settings.FullBlur
        SplashItem.Checked = Settings.ShowSplash
        StartupItem.Checked = Settings.RunStartUp
    End Sub
    Public Sub RefreshSkinItems()
        SkinItem.DropDownItems.Clear()
        Dim Dir As IO.DirectoryInfo
        ' "Themes\" is a relative path, so it depends on the current directory. Each subfolder
        ' becomes an item whose text Skin_Click later turns back into a path.
        Dim DirInfo As New IO.DirectoryInfo("Themes\")
        For Each Dir In DirInfo.GetDirectories
            Try
                SkinItem.DropDownItems.Add(Dir.Name, Nothing, New EventHandler(AddressOf Skin_Click))
            Catch ex As Exception

            End Try
        Next
    End Sub
    Private Sub On_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Both FormClosing handlers run: this one saves the settings, and the other removes the
        ' hook.
        Settings.Save()
        ' The tray icon leaves the tray now; left to its finalizer, it outlives the display.
        TrayIcon.Dispose()
    End Sub
    Private Sub ExitItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitItem.Click
        Me.Close()
    End Sub
    Private Sub Skin_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The theme is loaded from Themes\<item text> and applied to every skin before ThemeName
        ' is stored.
        Dim Skin As String = IO.Path.Combine("Themes", CType(sender, ToolStripMenuItem).Text)
        Settings.GSkin = New BSSkin(Skin)
        RefreshAll()
        Settings.ThemeName = CType(sender, ToolStripMenuItem).Text
        GlobalFunc.ClearMemory()
    End Sub
    Private Sub ReflectItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReflectItem.Click
        Settings.Reflection = ReflectItem.Checked
        RefreshAll()
    End Sub
    Private Sub BlurStateItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlurStateItem.Click
        Settings.BlurEnabled = BlurStateItem.Checked
        BlurValueItem.Enabled = BlurStateItem.Checked
        FullBlurItem.Enabled = Settings.BlurEnabled
        RefreshAll()
    End Sub
    Private Sub AddTTSkinItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddTTSkinItem.Click
        Dim OBrowse As New FolderBrowserDialog
        If OBrowse.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' The only validity test is whether a "Normal" subfolder exists. The result goes to
        ' Themes\<chosen folder name>, and the menu is rebuilt so it appears there.
        If Not IO.Directory.Exists(IO.Path.Combine(OBrowse.SelectedPath, "Normal")) Then MessageBox.Show("This not a valid TrueTransparncey Skin") : Exit Sub
        TTSkinConvertor.Convert(OBrowse.SelectedPath, IO.Path.Combine("Themes", IO.Path.GetFileName(OBrowse.SelectedPath)))
        RefreshSkinItems()
    End Sub
    Private Sub BlurValueItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlurValueItem.Click
        Dim A As String = InputBox("Enter The Blur Value ", "Change Blur Value - Border Skin", , -1, -1)
        Dim Result As Integer
        ' Only positive integers are stored, so "abc", "0" or "-3" leave BlurValue unchanged.
        ' RefreshAll still runs in every case.
        If Integer.TryParse(A, Result) = True And Result > 0 Then Settings.BlurValue = Result
        RefreshAll()
    End Sub
    Private Sub FullBlurItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullBlurItem.Click
        Settings.FullBlur = FullBlurItem.Checked
        RefreshAll()
    End Sub
    Private Sub SplashItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplashItem.Click
        ' The splash and startup items only store their value and do not call RefreshAll.
        Settings.ShowSplash = SplashItem.Checked
    End Sub
    Private Sub StartupKey_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StartupItem.Click
        Settings.RunStartUp = StartupItem.Checked
    End Sub
End Class
