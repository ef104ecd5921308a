Imports Microsoft.Win32

''' <summary>
''' One test a job of the program, through its own classes joined as the program joins them, with
''' the desktop stand-in playing the other programs' windows.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' Expected border colours for an active and an inactive frame. Tests compare them with Near,
    ''' never exactly.
    ''' </summary>
    Shared ReadOnly Active As Color = Color.FromArgb(80, 120, 168), Inactive As Color = Color.FromArgb(154, 164, 174)

    Public Sub New()
        ' Start launches the program only on its first call. Every test therefore shares one
        ' Manager, one Settings.ini and one theme, and each test puts back what it changes.
        Desktop.Start()
    End Sub

    ''' <summary>
    ''' The same colour, whatever alpha the stretching leaves at the edges.
    ''' </summary>
    Shared Function Near(ByVal Expected As Color, ByVal Actual As Color) As Boolean
        ' This sums the per-channel differences and ignores alpha. For example, expected
        ' (80,120,168) against actual (84,118,170) gives 4+2+2=8, which is under 12. One side is
        ' widened with CInt so that a negative Byte difference does not overflow.
        Return Math.Abs(CInt(Expected.R) - Actual.R) + Math.Abs(CInt(Expected.G) - Actual.G) + Math.Abs(CInt(Expected.B) - Actual.B) < 12
    End Function

    <Fact> Public Sub StartReadsSettingsLoadsThemeAndSetsHook()
        ' These values mirror the Settings.ini that Desktop.Start writes: BlurStrength=3,
        ' BlurEnabled=0, Reflection=No and ShowSplash=1.
        Assert.Equal(3, Settings.BlurValue)
        Assert.Equal("Vista Aero Standard", Settings.ThemeName)
        Assert.Equal(30, Settings.GSkin.TopImg.Height)
        Assert.True(Run(Function() Not Manager.BlurStateItem.Checked And Not Manager.BlurValueItem.Enabled And Not Manager.ReflectItem.Checked And Manager.SplashItem.Checked))
        ' The pipe exists while the program runs; the exit test checks that it is gone afterwards.
        Assert.True(File.Exists("desktop.fifo"))
    End Sub

    <Fact> Public Sub ActivatedWindowGetsFrameUnlessExcluded()
        Dim Skin As SkinWindow = Open(200, "nxs")
        Assert.Equal("Notes", Skin.ParentTitle)
        Assert.True(Skin.Top.ParentBtns.MinBox And Skin.Top.ParentBtns.MaxBox And Not Skin.Top.ParentBtns.HelpBox)
        Assert.True(Near(Active, BufferPixel(2, 2)), BufferPixel(2, 2).ToString)
        Assert.True(Near(Active, BufferPixel(4, 100)), BufferPixel(4, 100).ToString)

        Dim ExcludeList As String = Settings.ExcludeList
        ' Window 201 belongs to this same process, so the appended name makes it skip a frame. The
        ' title change on 200 was sent after the open of 201, so once "After" is seen, 201 has
        ' been handled and its absence is meaningful.
        Settings.ExcludeList &= Process.GetCurrentProcess.ProcessName
        Send("open 201 " & Process.GetCurrentProcess.Id & " 10 10 200 100 - Excluded")
        Send("title 200 After")
        Expect(Function() Skin.ParentTitle = "After")
        Assert.Null(Manager.GetSkinWindow(201))
        ' The list is put back so that later windows of this process are framed again.
        Settings.ExcludeList = ExcludeList
        Send("close 201")
        Send("close 200")
    End Sub

    <Fact> Public Sub FrameFollowsTheWindow()
        Dim Skin As SkinWindow = Open(300, "nx")
        Send("title 300 Renamed")
        Expect(Function() Skin.ParentTitle = "Renamed")
        Send("move 300 150 120 400 300")
        ' The move puts the window at x 150, and the left border's frame starts 5 pixels left of
        ' it, at 145. WaitFor only returns False on timeout, so the Assert shows the real value.
        WaitFor(Function() Frame(Skin.Left).Left = 145)
        Assert.Equal(145, Frame(Skin.Left).Left)
        Using PaletteIcon As New Bitmap(16, 16)
            PaletteIcon.Save("Icon.gif", Imaging.ImageFormat.Gif)  ' a palette image, as many icon files are
        End Using
        Send("icon 300 Icon.gif")
        ' ParentIcon is private and is read by reflection. It is non-null once the icon file has
        ' been loaded.
        Expect(Function() GetType(SkinWindow).GetField("ParentIcon", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(Skin) IsNot Nothing)
        Send("deactivate 300")
        ' Deactivating redraws the shared buffer with the inactive frame, and activating redraws
        ' it back.
        Expect(Function() Near(Inactive, BufferPixel(2, 2)))
        Send("activate 300")
        Expect(Function() Near(Active, BufferPixel(2, 2)))

        Send("maximize 300")
        ' Maximizing hides the side borders and swaps the Max button for Res. The top spans the
        ' whole screen width.
        Expect(Function() Skin.Maximized And Not Skin.Left.Visible)
        Assert.True(Skin.Top.ParentBtns.ResBox And Not Skin.Top.ParentBtns.MaxBox)
        Assert.Equal(Screen.PrimaryScreen.Bounds.Width, Frame(Skin.Top).Width)
        Assert.Equal(22, Frame(Skin.Top).Height)  ' the maximized top's, not the normal one's 30
        Send("restore 300")
        ' The top is 410 wide for a 400-wide window because the side borders add 10 between them;
        ' the left one is the 5 seen after the move.
        Expect(Function() Not Skin.Maximized And Skin.Left.Visible And Frame(Skin.Top).Width = 410)

        Send("hide 300")
        Expect(Function() Not Skin.Top.Visible)
        Send("show 300")
        Send("disable 300")
        ' Show and disable are both sent before one wait, which checks both effects together.
        Expect(Function() Skin.Top.Visible And Not Skin.Bottom.Enabled)
        Send("enable 300")
        Expect(Function() Skin.Bottom.Enabled)
        Send("close 300")
        ' Closing drops the window from the manager and hides its borders.
        Expect(Function() Manager.GetSkinWindow(300) Is Nothing And Not Skin.Top.Visible)
    End Sub

    ''' <summary>
    ''' Moves the pointer over the top border at X, then presses or releases there.
    ''' </summary>
    Shared Sub Mouse(ByVal Skin As SkinWindow, ByVal Down As Boolean, ByVal X As Integer, Optional ByVal Clicks As Integer = 1)
        ' X and Y are relative to the top border; Clicks 2 makes the press a double-click.
        Dim e As New MouseEventArgs(MouseButtons.Left, Clicks, X, 5, 0)
        Run(Sub() Cursor.Position = New Point(Frame(Skin.Top).Left + X, Frame(Skin.Top).Top + 5))
        ' This waits for hover tracking to mark a button before pressing, so the press lands on a
        ' button. A double-click on the bare caption has no button to wait for.
        If Down And Clicks = 1 Then WaitFor(Function() Skin.Top.ParentBtns.MouseOver <> BtnTest.TopBorder)
        ' The handlers are called directly rather than through real mouse messages.
        Run(Sub() If Down Then Skin.Top.TopMouseDown(Skin.Top, e) Else Skin.Top.TopMouseUp(Skin.Top, e))
    End Sub

    <Fact> Public Sub CaptionButtonsActOnTheWindow()
        Dim Skin As SkinWindow = Open(400, "nx")
        ' Right-aligned from the theme: Close 44 wide at 6, Max at 50 and Min at 76, each 26 wide.
        Dim Width As Integer = Frame(Skin.Top).Width
        ' Width-60 is 60 from the right edge, inside Max's span of 50 to 76.
        Mouse(Skin, True, Width - 60)
        Assert.Equal(BtnTest.Max, Skin.Top.ParentBtns.MouseOver)
        Assert.Equal(BtnState.Pressed, Skin.Top.ParentBtns.OverState)
        Mouse(Skin, False, Width - 60)
        Expect(Function() Skin.Maximized)
        ' Width was measured before maximizing. A double-click at x 200 on the caption restores
        ' the window to that width.
        Mouse(Skin, True, 200, 2)
        Expect(Function() Not Skin.Maximized)
        ' Width-90 falls in Min's span of 76 to 102, and minimizing hides the frame.
        Mouse(Skin, True, Width - 90)
        Mouse(Skin, False, Width - 90)
        Expect(Function() Not Skin.Top.Visible)
        Send("show 400")
        Expect(Function() Skin.Top.Visible)
        ' Width-30 falls in Close's span of 6 to 50.
        Mouse(Skin, True, Width - 30)
        Mouse(Skin, False, Width - 30)
        Expect(Function() Manager.GetSkinWindow(400) Is Nothing)
    End Sub

    ''' <summary>
    ''' Picks a theme from Tray > Skin, as a user does.
    ''' </summary>
    Shared Sub PickTheme(ByVal Name As String)
        ' First throws if no item has that name, so RefreshSkinItems has to run after a theme
        ' folder is added.
        Run(Sub() Manager.SkinItem.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = Name).PerformClick())
    End Sub

    <Fact> Public Sub PickedThemeRedrawsEveryWindow()
        Dim Skin As SkinWindow = Open(500, "nx")
        Dim Tall As String = Path.Combine("Themes", "Tall")
        My.Computer.FileSystem.CopyDirectory(Path.Combine("Themes", "Vista Aero Standard"), Tall, True)
        ' An 80-high top split into its active and inactive frames gives the 40-high top border
        ' asserted below.
        Using Top As New Bitmap(64, 80)
            Top.Save(Path.Combine(Tall, "Top.png"))
        End Using
        Run(Sub() Manager.RefreshSkinItems())
        PickTheme("Tall")
        Assert.Equal("Tall", Settings.ThemeName)
        Assert.Equal(40, Frame(Skin.Top).Height)
        ' Switching back restores the default theme's 30-high top for later tests.
        PickTheme("Vista Aero Standard")
        Assert.Equal(30, Frame(Skin.Top).Height)
        Send("close 500")
    End Sub

    <Fact> Public Sub ReflectionTogglesAndRedraws()
        Open(600, "nx")
        ' This pixel is sampled with reflection off. Turning reflection on raises its red by more
        ' than 10, and turning it off again gives back the exact pixel.
        Dim Plain As Color = BufferPixel(20, 20)
        Run(Sub() Manager.ReflectItem.PerformClick())
        Assert.True(Settings.Reflection)
        Assert.True(BufferPixel(20, 20).R > Plain.R + 10)
        Run(Sub() Manager.ReflectItem.PerformClick())
        Assert.False(Settings.Reflection)
        Assert.Equal(Plain, BufferPixel(20, 20))
        Send("close 600")
    End Sub

    <Fact> Public Sub BlurTogglesTakesValidValuesAndCoversSides()
        Open(700, "nx")
        Dim Plain As Color = BufferPixel(2, 40)
        Run(Sub() Manager.BlurStateItem.PerformClick())
        Assert.True(Settings.BlurEnabled)
        Assert.True(Run(Function() Manager.BlurValueItem.Enabled And Manager.FullBlurItem.Enabled))
        ' Each value is typed into the prompt in turn. Only the last one, 6, is what the assertion
        ' below finds stored.
        For Each Typed As String In {"abc", "0", "-2", "6"}
            RunAndAnswer(AddressOf Manager.BlurValueItem.PerformClick, Typed)
        Next
        Assert.Equal(6, Settings.BlurValue)
        ' Blur alone leaves this pixel unchanged; only full blur alters it.
        Assert.Equal(Plain, BufferPixel(2, 40))
        Run(Sub() Manager.FullBlurItem.PerformClick())
        Assert.True(Settings.FullBlur)
        Assert.NotEqual(Plain, BufferPixel(2, 40))

        Run(Sub() Manager.FullBlurItem.PerformClick())
        ' Full blur is turned off before blur, after which both menu items are disabled. BlurValue
        ' goes back to the 3 that Settings.ini gave.
        Run(Sub() Manager.BlurStateItem.PerformClick())
        Assert.False(Run(Function() Manager.BlurValueItem.Enabled Or Manager.FullBlurItem.Enabled))
        Settings.BlurValue = 3
        Send("close 700")
    End Sub

    <Fact> Public Sub StartupValueFollowsTheMenuWhenSaved()
        Dim RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
        ' The key is created first so that OpenSubKey in Value returns a key rather than Nothing.
        Registry.LocalMachine.CreateSubKey(RunKey).Close()  ' as Windows has it
        Dim Value = Function() Registry.LocalMachine.OpenSubKey(RunKey).GetValue("WinSkin")
        ' If startup is already on, this click turns it off, so the next click always turns it on.
        If Settings.RunStartUp Then Run(Sub() Manager.StartupItem.PerformClick())
        Run(Sub() Manager.StartupItem.PerformClick())
        ' The registry value is checked only after Settings.Save.
        Settings.Save()
        Assert.Equal(Application.ExecutablePath, Value())
        Run(Sub() Manager.StartupItem.PerformClick())
        Settings.Save()
        Assert.Null(Value())

        ' Clicking twice leaves ShowSplash as Settings.ini set it.
        Run(Sub() Manager.SplashItem.PerformClick())
        Assert.False(Settings.ShowSplash)
        Run(Sub() Manager.SplashItem.PerformClick())
        Assert.True(Settings.ShowSplash)
    End Sub

    ''' <summary>
    ''' A small TTSkin folder: Normal and Maximized, each with Skin.ini, a top and buttons whose
    ''' frames are 18 high in Normal and 20 in Maximized, and a red caption in Normal and a blue one in
    ''' Maximized.
    ''' </summary>
    Shared Function TTSkin(ByVal Name As String) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath, Name)
        ' Any earlier converted theme of the same name is removed so that each conversion starts
        ' afresh.
        If Directory.Exists(Path.Combine("Themes", Name)) Then Directory.Delete(Path.Combine("Themes", Name), True)
        For Each Kind As String In {"Normal", "Maximized"}
            Directory.CreateDirectory(Path.Combine(Folder, Kind))
            File.WriteAllText(Path.Combine(Folder, Kind, "Skin.ini"), "[TOP]" & vbLf & "BorderSize=7" & vbLf & "[MIN-BUTTON]" & vbLf & "PosX=40" & vbLf & "PosY=2" & vbLf & "[CAPTION]" & vbLf & "PosY=3" & vbLf & "FontName=Sans" & vbLf & "FontSize=9" & vbLf & "Brush=" & If(Kind = "Normal", "255,0,0,255", "0,0,255,255") & vbLf)
            For Each Image As String In {"Top", "Min-Button", "Max-Button", "Close-Button"}
                ' Heights of 108 and 120 divide into six frames of the 18 and 20 named above.
                Using Bmp As New Bitmap(20, If(Kind = "Normal", 108, 120))
                    Bmp.Save(Path.Combine(Folder, Kind, Image & ".png"))
                End Using
            Next
        Next
        Return Folder
    End Function

    <Fact> Public Sub TTSkinBecomesATheme()
        ' The single Nothing answers one dialog with OK and types no text.
        RunAndAnswer(Sub() TTSkinConvertor.Convert(TTSkin("Glass"), Path.Combine("Themes", "Glass")), New String() {Nothing})
        Dim Theme As New IniFile(Path.Combine("Themes", "Glass", "Skin.ini"))
        Assert.True(File.Exists(Path.Combine("Themes", "Glass", "Res-Button.png")) And File.Exists(Path.Combine("Themes", "Glass", "MaximizedTop.png")))
        Assert.Equal("0,0,255,255", Theme.GetString("CAPTION", "MaximizedBrush", ""))
        ' The source's PosY=3 for the caption comes out as 8, and the button's PosY=2 gives a
        ' maximized 4.
        Assert.Equal(8, Theme.GetInteger("CAPTION", "PosY", 0))
        Assert.Equal(4, Theme.GetInteger("MIN-BUTTON", "MaximizedPosY", 0))
        ' The source's BorderSize of 7 appears as MaxWindowRect Top, while TOP BorderSize and
        ' MaxWindowRect Bottom both read as empty.
        Assert.Equal(7, Theme.GetInteger("MaxWindowRect", "Top", 0))
        Assert.Equal("", Theme.GetString("TOP", "BorderSize", "") & Theme.GetString("MaxWindowRect", "Bottom", ""))
        Run(Sub() Manager.RefreshSkinItems())
        ' A converted theme has no Reflection.png.
        PickTheme("Glass")
        Assert.Equal("Glass", Settings.ThemeName)
        ' Caption is private and is read by reflection. Its indexer gives the brush for the normal
        ' or the maximized state.
        Dim Caption As SkinFont = GetType(BSSkin).GetField("Caption", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(Settings.GSkin)
        Assert.Equal(Color.Red.ToArgb, Caption(False).Color.ToArgb)
        Assert.Equal(Color.Blue.ToArgb, Caption(True).Color.ToArgb)
        PickTheme("Vista Aero Standard")
    End Sub

    <Fact> Public Sub BatchConvertConvertsEachFolder()
        Dim Folders() As String = {TTSkin("First"), TTSkin("Second")}
        ' Two Nothing answers close two dialogs with OK in turn.
        RunAndAnswer(Sub() Call New TTSkinConvertor().BatchConvert(Folders), Nothing, Nothing)
        For Each Name As String In {"First", "Second"}
            Assert.Equal("0,0,255,255", New IniFile(Path.Combine("Themes", Name, "Skin.ini")).GetString("CAPTION", "MaximizedBrush", ""))
        Next
    End Sub

    <Fact> Public Sub ExitRemovesHookAndSavesSettings()
        Dim UI As Threading.Thread = Nothing
        ' A second manager runs on its own thread. Exiting it ends Application.Run, so the thread
        ' joins within five seconds.
        Dim Second As WindowsManager = StartManager(UI)
        Second.Invoke(New Action(AddressOf Second.ExitItem.PerformClick))
        Assert.True(UI.Join(5000))
        Assert.False(File.Exists("desktop.fifo"))
        Dim Saved As New IniFile("Settings.ini")
        ' The saved Settings.ini holds the current reflection and blur values.
        Assert.Equal(If(Settings.Reflection, "1", "0"), Saved.GetString("Settings", "Reflection", ""))
        Assert.Equal(Settings.BlurValue, Saved.GetInteger("Settings", "BlurStrength", 0))
        ' The exit removed the hook that the first, still-running Manager depends on, so it is set
        ' again for later tests.
        WindowsManager.SetHook()
    End Sub
End Class
