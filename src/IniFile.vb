''' <summary>
''' An INI file read and written in managed code. The path is relative to the working folder and a
''' missing file reads as empty. Section and key names compare without case. Every write saves the
''' file at once and keeps all other lines as they were.
''' </summary>
Public Class IniFile
    Private FilePath As String
    Private Lines As New List(Of String)

    Public Sub New(ByVal Path As String)
        FilePath = Path
        If IO.File.Exists(Path) Then Lines.AddRange(IO.File.ReadAllLines(Path))
    End Sub

    Private Function FindSection(ByVal Section As String) As Integer
        For i As Integer = 0 To Lines.Count - 1
            If String.Equals(Lines(i).Trim, "[" & Section & "]", StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The index of the line after the section's last line.
    ''' </summary>
    Private Function SectionEnd(ByVal Start As Integer) As Integer
        Dim i As Integer = Start + 1
        While i < Lines.Count AndAlso Not Lines(i).Trim.StartsWith("[")
            i += 1
        End While
        Return i
    End Function
    Private Function FindKey(ByVal Section As String, ByVal Key As String) As Integer
        Dim Start As Integer = FindSection(Section)
        If Start < 0 Then Return -1
        For i As Integer = Start + 1 To SectionEnd(Start) - 1
            Dim Equal As Integer = Lines(i).IndexOf("=")
            If Equal > 0 AndAlso String.Equals(Lines(i).Substring(0, Equal).Trim, Key, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim i As Integer = FindKey(Section, Key)
        If i < 0 Then Return DefaultValue
        Return Lines(i).Substring(Lines(i).IndexOf("=") + 1).Trim
    End Function
    Public Function GetInteger(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Integer) As Integer
        Dim Result As Integer
        If Integer.TryParse(GetString(Section, Key, ""), Result) Then Return Result
        Return DefaultValue
    End Function
    ''' <summary>
    ''' Reads 1 or 0, Yes or No, True or False; anything else gives the default.
    ''' </summary>
    Public Function GetBoolean(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Boolean) As Boolean
        Select Case GetString(Section, Key, "").ToLowerInvariant
            Case "1", "yes", "true" : Return True
            Case "0", "no", "false" : Return False
        End Select
        Return DefaultValue
    End Function

    Public Sub WriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        Dim Line As String = Key & "=" & Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
        Dim i As Integer = FindKey(Section, Key)
        If i >= 0 Then
            Lines(i) = Line
        ElseIf FindSection(Section) < 0 Then
            Lines.Add("[" & Section & "]")
            Lines.Add(Line)
        Else
            ' After the section's last non-blank line, so the blank line before the next section stays.
            i = SectionEnd(FindSection(Section))
            While Lines(i - 1).Trim = ""
                i -= 1
            End While
            Lines.Insert(i, Line)
        End If
        Save()
    End Sub
    Public Sub DeleteSection(ByVal Section As String)
        Dim Start As Integer = FindSection(Section)
        If Start < 0 Then Exit Sub
        Lines.RemoveRange(Start, SectionEnd(Start) - Start)
        Save()
    End Sub
    Public Sub DeleteValue(ByVal Section As String, ByVal Key As String)
        Dim i As Integer = FindKey(Section, Key)
        If i < 0 Then Exit Sub
        Lines.RemoveAt(i)
        Save()
    End Sub
    Private Sub Save()
        IO.File.WriteAllLines(FilePath, Lines)
    End Sub
End Class
