''' <summary>
''' Reads and writes the INI text file TimeData.db in managed code, as Windows' profile-string
''' functions do: in the system's ANSI code page, with sections and keys matched without regard to
''' case.
''' </summary>
Module iniset
    ''' <summary>
    ''' "readpart" returns the key's value, or value when the key or the file is absent. "write"
    ''' writes the key, creating the section and the file. "delall" removes the whole section.
    ''' </summary>
    Public Function inifile(ByVal mode As String, ByVal file As String, ByVal section As String, ByVal key As String, ByVal value As String) As String
        Dim lines As New List(Of String)
        If IO.File.Exists(file) Then lines.AddRange(IO.File.ReadAllLines(file, Text.Encoding.Default))
        ' The section runs from its header to the next header or the end of the file.
        Dim head As Integer = lines.FindIndex(Function(l) StrComp(l.Trim(), "[" & section & "]", CompareMethod.Text) = 0)
        Dim tail As Integer = lines.Count
        If head >= 0 Then
            Dim nextHead As Integer = lines.FindIndex(head + 1, Function(l) l.Trim().StartsWith("["))
            If nextHead >= 0 Then tail = nextHead
        End If
        Dim found As Integer = -1
        For i = head + 1 To tail - 1
            If head >= 0 AndAlso lines(i).Contains("=") AndAlso StrComp(Split(lines(i), "=", 2)(0).Trim(), key, CompareMethod.Text) = 0 Then
                found = i
                Exit For
            End If
        Next
        Select Case mode
            Case "readpart"
                If found < 0 Then Return value
                Return Split(lines(found), "=", 2)(1).Trim()
            Case "write"
                If found >= 0 Then
                    lines(found) = key & "=" & value
                ElseIf head >= 0 Then
                    lines.Insert(tail, key & "=" & value)
                Else
                    lines.Add("[" & section & "]")
                    lines.Add(key & "=" & value)
                End If
            Case "delall"
                If head < 0 Then Return CStr(True)
                lines.RemoveRange(head, tail - head)
        End Select
        IO.File.WriteAllLines(file, lines, Text.Encoding.Default)
        Return CStr(True)
    End Function
End Module
