Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's hidden window on a thread of its own, as My.Application does, and drives the
''' desktop stand-in from the test's thread.
''' </summary>
Public Module Desktop
    Public Manager As WindowsManager

    ''' <summary>
    ''' Starts the program once, after writing the Settings.ini it reads at start.
    ''' </summary>
    Public Sub Start()
        If Manager IsNot Nothing Then Exit Sub
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        File.WriteAllText("Settings.ini", "[Settings]" & vbLf & "BlurEnabled=0" & vbLf & "BlurStrength=3" & vbLf & "Reflection=No" & vbLf & "ShowSplash=1" & vbLf)
        Manager = StartManager()
    End Sub

    Public Function StartManager(Optional ByRef UI As Thread = Nothing) As WindowsManager
        Dim Loaded As New ManualResetEvent(False), Result As WindowsManager = Nothing
        UI = New Thread(Sub()
                                 Result = New WindowsManager
                                 AddHandler Result.Load, Sub() Loaded.Set()
                                 Application.Run(Result)
                             End Sub)
        UI.SetApartmentState(ApartmentState.STA)
        UI.IsBackground = True
        UI.Start()
        Loaded.WaitOne()
        Return Result
    End Function

    ''' <summary>
    ''' Runs code on the program's thread.
    ''' </summary>
    Public Function Run(Of T)(ByVal Code As Func(Of T)) As T
        Return CType(Manager.Invoke(Code), T)
    End Function
    Public Sub Run(ByVal Code As Action)
        Manager.Invoke(Code)
    End Sub

    ''' <summary>
    ''' Waits up to five seconds for the program to reach a state.
    ''' </summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 100
            If Run(Condition) Then Return True
            Thread.Sleep(50)
        Next
        Return False
    End Function
    Public Sub Expect(ByVal Condition As Func(Of Boolean), <Runtime.CompilerServices.CallerLineNumber> Optional ByVal Line As Integer = 0)
        Assert.True(WaitFor(Condition), "not reached, line " & Line)
    End Sub

    ''' <summary>
    ''' Writes one command line to the desktop stand-in's pipe, as a user does.
    ''' </summary>
    Public Sub Send(ByVal Line As String)
        Using Pipe As New StreamWriter(New FileStream("desktop.fifo", FileMode.Open, FileAccess.Write))
            Pipe.Write(Line & vbLf)
        End Using
    End Sub

    ''' <summary>
    ''' Opens a window of this process on the desktop and waits for its skin.
    ''' </summary>
    Public Function Open(ByVal hWnd As Integer, ByVal Flags As String, Optional ByVal Rect As String = "100 100 400 300") As SkinWindow
        Send(String.Format("open {0} {1} {2} {3} Notes", hWnd, Process.GetCurrentProcess.Id, Rect, Flags))
        WaitFor(Function() Manager.GetSkinWindow(hWnd) IsNot Nothing)
        Return Manager.GetSkinWindow(hWnd)
    End Function

    Public Function Frame(ByVal Border As Form) As WinAPI.Rect
        Dim r As New WinAPI.Rect
        WinAPI.GetWindowRect(Border.Handle, r)
        Return r
    End Function

    ''' <summary>
    ''' A pixel of the shared buffer every border copies from.
    ''' </summary>
    Public Function BufferPixel(ByVal X As Integer, ByVal Y As Integer) As Color
        Dim HBitmap As IntPtr = GetType(SkinBuffer).GetField("HBitmap", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Settings.GSkin.Buffer)
        Return Run(Function()
                       Using Bmp As Bitmap = Image.FromHbitmap(HBitmap)
                           Return Bmp.GetPixel(X, Y)
                       End Using
                   End Function)
    End Function

    ''' <summary>
    ''' Runs code on the program's thread and answers each dialog it opens in turn: the answer, if
    ''' any, goes in the dialog's text box, then OK.
    ''' </summary>
    Public Sub RunAndAnswer(ByVal Code As Action, ByVal ParamArray Answers() As String)
        Dim Running As IAsyncResult = Manager.BeginInvoke(Code)
        For Each Text As String In Answers
            Dim Dialog As Form = Nothing
            WaitFor(Function()
                        Dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal And f.Visible)
                        Return Dialog IsNot Nothing
                    End Function)
            Run(Sub()
                    Dim Box As TextBox = TextBoxIn(Dialog)
                    If Box IsNot Nothing And Text IsNot Nothing Then Box.Text = Text
                    Dialog.DialogResult = DialogResult.OK
                End Sub)
            WaitFor(Function() Not Dialog.Visible)
        Next
        Manager.EndInvoke(Running)
    End Sub
    Private Function TextBoxIn(ByVal Parent As Control) As TextBox
        For Each Child As Control In Parent.Controls
            If TypeOf Child Is TextBox Then Return Child
            If TextBoxIn(Child) IsNot Nothing Then Return TextBoxIn(Child)
        Next
        Return Nothing
    End Function
End Module
