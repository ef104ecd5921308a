''' <summary>
''' Turns a skin folder that keeps separate Normal and Maximized subfolders, each with its own
''' Skin.ini, into one flat folder. The Normal files are copied in, and the maximized top and
''' max-button images are copied under new names. Convert then edits the copied Normal Skin.ini,
''' adds maximized positions and brushes read from the Maximized one, and strips the sections the
''' flat layout does not use. BatchConvert runs Convert once per folder.
''' </summary>
Public Class TTSkinConvertor
    Shared Sub Convert(ByVal SrcPath As String, ByVal DestPath As String)
        IO.Directory.CreateDirectory(DestPath)
        ' Copying with overwrite set means Normal's Skin.ini becomes the destination Skin.ini,
        ' which every later write and delete edits.
        My.Computer.FileSystem.CopyDirectory(System.IO.Path.Combine(SrcPath, "Normal"), DestPath, True)
        IO.File.Copy(System.IO.Path.Combine(SrcPath, "Maximized\Top.png"), System.IO.Path.Combine(DestPath, "MaximizedTop.png"), True)
        ' The maximized max-button image becomes the restore-button image.
        IO.File.Copy(System.IO.Path.Combine(SrcPath, "Maximized\Max-Button.png"), System.IO.Path.Combine(DestPath, "Res-Button.png"), True)

        ' Clearing attributes such as read-only lets the ini writes below succeed, and lets a
        ' later conversion overwrite these files.
        For Each Filename As String In IO.Directory.GetFiles(DestPath)
            IO.File.SetAttributes(Filename, IO.FileAttributes.Normal)
        Next

        Dim MaximizedIniFile As New IniFile(SrcPath & "/Maximized/Skin.ini")
        Dim NormalIniFile As New IniFile(SrcPath & "/Normal/Skin.ini")
        Dim IniFile As New IniFile(DestPath & "/Skin.ini")

        Dim MaxPos As Point = Globals.GetPoint(MaximizedIniFile, "MAX-BUTTON")
        Dim MinPos As Point = Globals.GetPoint(MaximizedIniFile, "MIN-BUTTON")
        Dim ClosePos As Point = Globals.GetPoint(MaximizedIniFile, "CLOSE-BUTTON")
        Dim CaptionPos As Point = Globals.GetPoint(MaximizedIniFile, "CAPTION")
        Dim Iconpos As Point = Globals.GetPoint(MaximizedIniFile, "ICON")
        Dim WindowRect As New WinAPI.Rect, MaxWindowRect As New WinAPI.Rect

        ' Only the maximized TOP BorderSize is carried over; WindowRect stays all zero.
        MaxWindowRect.Top = MaximizedIniFile.GetInteger("TOP", "BorderSize", 0)

        IniFile.WriteValue("RES-BUTTON", "Position", MaximizedIniFile.GetString("MAX-BUTTON", "Position", "Right"))
        IniFile.WriteValue("RES-BUTTON", "3State", MaximizedIniFile.GetString("MAX-BUTTON", "3State", "No"))

        ' Each position is moved by the difference between the maximized and normal images: a
        ' sixth of the height for Y and the full width for X. Example: heights of 120 and 108 move
        ' Y by 20 - 18 = 2. The division gives a Double, which is rounded when stored into the
        ' Integer coordinate.
        MinPos.Y = Globals.GetPoint(MaximizedIniFile, "MIN-BUTTON").Y + ((Bitmap.FromFile(IO.Path.Combine(SrcPath, "Maximized/Min-Button.png")).Height / 6) - (Bitmap.FromFile(IO.Path.Combine(SrcPath, "Normal/Min-Button.png")).Height / 6))
        ClosePos.Y = Globals.GetPoint(MaximizedIniFile, "CLOSE-BUTTON").Y + ((Bitmap.FromFile(IO.Path.Combine(SrcPath, "Maximized/Close-Button.png")).Height / 6) - (Bitmap.FromFile(IO.Path.Combine(SrcPath, "Normal/Close-Button.png")).Height / 6))
        MinPos.X = Globals.GetPoint(MaximizedIniFile, "MIN-BUTTON").X + (Bitmap.FromFile(IO.Path.Combine(SrcPath, "Maximized/Min-Button.png")).Width - Bitmap.FromFile(IO.Path.Combine(SrcPath, "Normal/Min-Button.png")).Width)
        ClosePos.X = Globals.GetPoint(MaximizedIniFile, "CLOSE-BUTTON").X + (Bitmap.FromFile(IO.Path.Combine(SrcPath, "Maximized/Close-Button.png")).Width - Bitmap.FromFile(IO.Path.Combine(SrcPath, "Normal/Close-Button.png")).Width)

        ' The caption is placed 5 pixels lower than in the Normal skin.
        IniFile.WriteValue("CAPTION", "PosY", NormalIniFile.GetInteger("CAPTION", "PosY", 0) + 5)

        IniFile.WriteValue("CAPTION", "MaximizedBrush", MaximizedIniFile.GetString("CAPTION", "Brush", "0,0,0,0"))

        Globals.SetMargins(IniFile, "WindowRect", WindowRect)
        Globals.SetMargins(IniFile, "MaxWindowRect", MaxWindowRect)
        Globals.SetMaxPoint(IniFile, "MIN-BUTTON", MinPos)
        Globals.SetMaxPoint(IniFile, "CLOSE-BUTTON", ClosePos)
        Globals.SetMaxPoint(IniFile, "CAPTION", CaptionPos)
        Globals.SetMaxPoint(IniFile, "ICON", Iconpos)
        ' The maximized max-button position is written as the restore button's maximized point.
        Globals.SetMaxPoint(IniFile, "RES-BUTTON", MaxPos)
        ' Writes explicit values for every button, with "No" or "0,0,0,0" wherever the Normal ini
        ' lacks the key.
        IniFile.WriteValue("MIN-BUTTON", "3State", NormalIniFile.GetString("MIN-BUTTON", "3State", "No"))
        IniFile.WriteValue("MAX-BUTTON", "3State", NormalIniFile.GetString("MAX-BUTTON", "3State", "No"))
        IniFile.WriteValue("CLOSE-BUTTON", "3State", NormalIniFile.GetString("CLOSE-BUTTON", "3State", "No"))
        IniFile.WriteValue("CLOSE2-BUTTON", "3State", NormalIniFile.GetString("CLOSE2-BUTTON", "3State", "No"))
        IniFile.WriteValue("HELP-BUTTON", "3State", NormalIniFile.GetString("HELP-BUTTON", "3State", "No"))
        IniFile.WriteValue("MIN-BUTTON", "Rect", NormalIniFile.GetString("MIN-BUTTON", "Rect", "0,0,0,0"))
        IniFile.WriteValue("MAX-BUTTON", "Rect", NormalIniFile.GetString("MAX-BUTTON", "Rect", "0,0,0,0"))
        IniFile.WriteValue("CLOSE-BUTTON", "Rect", NormalIniFile.GetString("CLOSE-BUTTON", "Rect", "0,0,0,0"))
        IniFile.WriteValue("CLOSE2-BUTTON", "Rect", NormalIniFile.GetString("CLOSE2-BUTTON", "Rect", "0,0,0,0"))
        IniFile.WriteValue("HELP-BUTTON", "Rect", NormalIniFile.GetString("HELP-BUTTON", "Rect", "0,0,0,0"))

        IniFile.DeleteSection("TOP")
        IniFile.DeleteSection("RIGHT")
        IniFile.DeleteSection("LEFT")
        IniFile.DeleteSection("BOTTOM")
        IniFile.DeleteSection("GENERAL")
        IniFile.DeleteValue("CAPTION", "GlowColor")
        IniFile.DeleteValue("CAPTION", "OutlineColor")
        ' Removes the Bottom margin that SetMargins has just written.
        IniFile.DeleteValue("MaxWindowRect", "Bottom")

        MessageBox.Show("Skin Converted Successfully , It is found in the skin menu")
    End Sub

    ''' <summary>
    ''' Converts each skin folder into Themes, under the folder's own name.
    ''' </summary>
    Sub BatchConvert(ByVal Paths() As String)
        ' The destination name comes from the last part of each path. A path ending in a separator
        ' gives an empty name, so its files land directly in Themes. Each conversion shows its own
        ' message box.
        For Each SrcPath As String In Paths
            Convert(SrcPath, IO.Path.Combine("Themes", IO.Path.GetFileName(SrcPath)))
        Next
    End Sub
End Class
