' Loads the program's preferences into module-wide fields the first time the module is used. It
' reads the blur, reflection, splash and theme settings from Settings.ini and the autostart flag
' from the machine-wide Run registry key. It then builds the global skin GSkin from the chosen
' theme folder and may show the splash for one second. Other code reads and sets the public fields
' directly, and Save writes them back with booleans stored as 0 or 1.
Option Compare Text

Imports System.IO
Imports Microsoft.Win32

Public Module Settings
    Dim SettingsFile As IniFile = New IniFile("Settings.ini")
    Public ExcludeList As String = FileIO.FileSystem.ReadAllText("ExcludeList.ini")
    Public BlurEnabled As Boolean
    Public BlurValue As Integer
    Public Reflection As Boolean
    Public ShowSplash As Boolean
    Dim StartUpKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Public FullBlur As Boolean
    Public RunStartUp As Boolean
    Public ThemeName As String
    Public BorderRemoveMsg As Integer = RegisterWindowMessage("BorderSkin")
    Public GSkin As BSSkin

    Sub New()
        BlurEnabled = SettingsFile.GetBoolean("Settings", "BlurEnabled", True)
        FullBlur = SettingsFile.GetBoolean("Settings", "FullBlur", False)
        BlurValue = SettingsFile.GetInteger("Settings", "BlurStrength", 5)
        Reflection = SettingsFile.GetBoolean("Settings", "Reflection", False)
        ShowSplash = SettingsFile.GetBoolean("Settings", "ShowSplash", True)
        ' Autostart counts as on whenever any non-empty WinSkin value exists there; the stored
        ' path is not compared with this executable. A missing value yields the String.Empty
        ' default, giving False.
        RunStartUp = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\" & StartUpKey, "WinSkin", String.Empty) <> String.Empty
        ThemeName = SettingsFile.GetString("Settings", "ThemeName", "Vista Aero Standard")
        GSkin = New BSSkin(Path.Combine("Themes", ThemeName))

        If ShowSplash Then
            SplashScreen.Show()
            Threading.Thread.Sleep(1000)
            SplashScreen.Close()
        End If

    End Sub

    Public Sub Save()
        SettingsFile.WriteValue("Settings", "BlurEnabled", Convert.ToInt32(BlurEnabled))
        SettingsFile.WriteValue("Settings", "FullBlur", Convert.ToInt32(FullBlur))
        SettingsFile.WriteValue("Settings", "BlurStrength", Convert.ToInt32(BlurValue))
        SettingsFile.WriteValue("Settings", "Reflection", Convert.ToInt32(Reflection))
        SettingsFile.WriteValue("Settings", "ShowSplash", Convert.ToInt32(ShowSplash))
        SettingsFile.WriteValue("Settings", "ThemeName", ThemeName)

        ' Any exception, such as lacking write access to HKEY_LOCAL_MACHINE, is swallowed, so the
        ' INI values above are still written while the autostart entry is left as it was.
        Try
            Dim RegKey As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(StartUpKey, True)
            If RunStartUp Then
                RegKey.SetValue("WinSkin", Application.ExecutablePath)
            End If
            ' Deletion is attempted only when a value exists, because DeleteValue throws for a
            ' missing name.
            If Not RunStartUp And RegKey.GetValue("WinSkin", "") <> "" Then
                RegKey.DeleteValue("WinSkin")
            End If
            RegKey.Close()
        Catch ex As Exception

        End Try

    End Sub
End Module
