''' <summary>
''' The rules the jobs rest on: theme files, layout, hit testing, frame geometry and word packing.
''' </summary>
Public Class RuleTests
    Shared Function Ini(ByVal ParamArray Lines() As String) As IniFile
        Dim Name As String = Path.GetTempFileName
        File.WriteAllLines(Name, Lines)
        Return New IniFile(Name)
    End Function

    ''' <summary>
    ''' Section and key names match regardless of case, and GetBoolean reads both "1" and "Yes" as
    ''' true.
    ''' </summary>
    <Fact> Public Sub IniFileReadsWritesAndDeletesWithoutCase()
        Dim Name As String = Path.GetTempFileName
        File.WriteAllLines(Name, {"; note", "[One]", "A=1", "B=Yes", "", "[Two]", "C=False", "D=maybe"})
        Dim File1 As New IniFile(Name)
        Assert.Equal(1, File1.GetInteger("one", "a", 0))
        ' "Yes" is not a number, so the default 9 comes back.
        Assert.Equal(9, File1.GetInteger("One", "B", 9))
        Assert.True(File1.GetBoolean("ONE", "b", False) And File1.GetBoolean("One", "A", False))
        ' "False", an unrecognised "maybe" with a False default, and a missing key all come out
        ' false.
        Assert.False(File1.GetBoolean("Two", "C", True) Or File1.GetBoolean("Two", "D", False) Or File1.GetBoolean("Two", "Missing", False))
        File1.WriteValue("one", "A", 2)
        File1.WriteValue("One", "E", "x")
        File1.WriteValue("Three", "F", 5)
        File1.DeleteValue("one", "b")
        File1.DeleteSection("two")
        ' An existing key is rewritten in place, and a new key goes after the last key of its
        ' section. The comment and the blank line survive, and deleting a section removes its
        ' header and all its keys.
        Assert.Equal({"; note", "[One]", "A=2", "E=x", "", "[Three]", "F=5"}, File.ReadAllLines(Name))
        ' A file that does not exist yields the default rather than failing.
        Assert.Equal("none", New IniFile(Name & ".missing").GetString("One", "A", "none"))
    End Sub

    <Fact> Public Sub ItemsAlignAndButtonsPickTheirFrameRow()
        Dim Theme As IniFile = Ini("[R]", "Position=Right", "PosX=10", "MaximizedPosX=4", "[C]", "Position=Center", "PosX=10", "[L]", "PosX=10", "PosY=3", "MaximizedPosY=1")
        ' Right aligns from the far edge: 300 - 10 - 20 = 270. Maximized uses MaximizedPosX,
        ' giving 300 - 4 - 20 = 276.
        Assert.Equal(270, New SkinItem(Theme, "R").X(300, 20))
        Assert.Equal(276, New SkinItem(Theme, "R").X(300, 20, True))
        ' Center ignores PosX: (300 - 20) / 2 = 140.
        Assert.Equal(140, New SkinItem(Theme, "C").X(300, 20))
        Assert.Equal(10, New SkinItem(Theme, "L").X(300, 20))
        Assert.Equal(1, New SkinItem(Theme, "L").Y(True))

        Dim Image As String = Path.GetTempFileName
        Using Bmp As New Bitmap(10, 120)
            Bmp.Save(Image, Imaging.ImageFormat.Png)
        End Using
        ' The same state pair maps to a different row offset depending on the bitmap's height and
        ' the 3State flag.
        Dim Pressable As New SkinBtn(Ini("[B]", "3State=Yes"), "B", Image)
        Assert.Equal(100, Pressable(ImgState.DeActivate, BtnState.Pressed))
        Using Bmp As New Bitmap(10, 80)
            Bmp.Save(Image, Imaging.ImageFormat.Png)
        End Using
        Dim TwoState As New SkinBtn(Ini("[B]", "3State=No"), "B", Image)
        Assert.Equal(80, TwoState(ImgState.DeActivate, BtnState.Pressed))
    End Sub

    <Fact> Public Sub CaptionColoursAreRedGreenBlueAlpha()
        Dim Caption As New SkinFont(Ini("[CAPTION]", "FontName=Sans", "FontSize=9", "Brush=10,20,30,40", "MaximizedBrush=1,2,3,4"))
        ' Brush lists red, green, blue, alpha, while Color.FromArgb takes alpha first. Comparing
        ' through ToArgb checks all four channels.
        Assert.Equal(Color.FromArgb(40, 10, 20, 30).ToArgb, Caption(False).Color.ToArgb)
        Assert.Equal(Color.FromArgb(4, 1, 2, 3).ToArgb, Caption(True).Color.ToArgb)
    End Sub

    <Fact> Public Sub HitTestFindsOnlyTheButtonsTheWindowHas()
        Dim Skin As New BSSkin(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Themes", "Vista Aero Standard"))
        Dim Size As New Size(400, 30), Btns As New BorderBtns
        ' Close is 44 wide at 6 from the right, edges included; Min is 26 wide at 76.
        Assert.Equal(BtnTest.Close, Skin.HitTest(New Point(394, 19), Size, Btns, False))
        Assert.Equal(BtnTest.TopBorder, Skin.HitTest(New Point(395, 10), Size, Btns, False))
        Assert.Equal(BtnTest.TopBorder, Skin.HitTest(New Point(310, 10), Size, Btns, False))
        ' Min spans 298 to 324, so x 310 only counts as Min once MinBox is set.
        Btns.MinBox = True
        Btns.ResBox = True
        Assert.Equal(BtnTest.Min, Skin.HitTest(New Point(310, 10), Size, Btns, False))
        Assert.Equal(BtnTest.Res, Skin.HitTest(New Point(330, 10), Size, Btns, False))
        ' Maximized, Close sits at 2 from the right.
        Assert.Equal(BtnTest.Close, Skin.HitTest(New Point(396, 10), Size, Btns, True))
    End Sub

    <Fact> Public Sub FrameOverlapsTheWindowByItsDialogFrame()
        Desktop.Start()
        Dim Skin As SkinWindow = Open(800, "-", "100 100 800 600")
        ' Side and bottom images 8 px, top 30 px, dialog frame 3 px.
        Assert.Equal(95, Frame(Skin.Left).Left)
        Assert.Equal(905, Frame(Skin.Right).Right)
        Assert.Equal(705, Frame(Skin.Bottom).Bottom)
        Assert.Equal(100 + SystemInformation.CaptionHeight + 3, Frame(Skin.Top).Bottom)
        Assert.Equal(30, Frame(Skin.Top).Height)
        ' Closes the window opened with the same 800 argument.
        Send("close 800")
    End Sub

    <Fact> Public Sub WordsPackXLowAndYHigh()
        ' The first argument fills the low word and the second the high word: 100 is &H64 and 200
        ' is &HC8.
        Assert.Equal(&HC80064, MakeDWord(100, 200).ToInt32)
        Assert.Equal(65535, LoWord(&H1FFFF))
        ' &HFFFF0000 is a negative Integer, yet its high word reads back unsigned as 65535.
        Assert.Equal(65535, HiWord(&HFFFF0000))
        Assert.Equal(2, HiWord(&H20000))
    End Sub
End Class
