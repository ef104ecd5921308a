''' <summary>
''' Fades the splash form in over 250 ms when it loads, and out over 200 ms when it closes, using
''' AnimateWindow's blend effect.
''' </summary>
Public Class SplashScreen

    Private Sub SplashScreen_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        WinAPI.AnimateWindow(Handle, 200, WinAPI.AW_HIDE Or WinAPI.AW_BLEND)
    End Sub

    Private Sub SplashScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WinAPI.AnimateWindow(Handle, 250, WinAPI.AW_BLEND)
    End Sub
End Class
