''' <summary>
''' Small helpers about other programs' windows and this process.
''' </summary>
Public Module GlobalFunc
    Public Function WinActive(ByVal hWnd As IntPtr) As Boolean
        Return WinAPI.GetForegroundWindow = hWnd
    End Function
    ''' <summary>
    ''' Trims this process's working set.
    ''' </summary>
    Public Sub ClearMemory()
        WinAPI.EmptyWorkingSet(Process.GetCurrentProcess.Handle)
    End Sub
    ''' <summary>
    ''' The name of the process that owns the window. A process that is gone throws.
    ''' </summary>
    Public Function WinGetProcessName(ByVal hWnd As IntPtr) As String
        Dim ProcessId As Integer
        WinAPI.GetWindowThreadProcessId(hWnd, ProcessId)
        Return Process.GetProcessById(ProcessId).ProcessName
    End Function
End Module
