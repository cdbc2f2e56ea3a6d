' Stand-in for kernel32's GetPrivateProfileString / WritePrivateProfileString: the same calls over
' INI files read and written here. Names of sections and keys match without regard to case; a
' Nothing section (or key) returns the section (or key) names, each followed by a NUL character,
' with one more NUL at the end, as the API does. The returned text is copied into the buffer.
Imports System.IO

Public Module Kernel32

    Private Function ReadLines(ByVal lpFileName As String) As List(Of String)
        ' A file name without a full path is looked up, read and written relative to the current
        ' directory in this stub, unlike the Windows API, which looks for such a file in the
        ' Windows directory.
        If File.Exists(lpFileName) Then Return New List(Of String)(File.ReadAllLines(lpFileName))
        Return New List(Of String)
    End Function

    Private Function SectionName(ByVal line As String) As String
        Dim t As String = line.Trim()
        If t.StartsWith("[") AndAlso t.IndexOf("]"c) > 0 Then Return t.Substring(1, t.IndexOf("]"c) - 1).Trim()
        Return Nothing
    End Function

    Private Function IsEntry(ByVal line As String) As Boolean
        Dim t As String = line.Trim()
        Return t <> "" AndAlso Not t.StartsWith(";") AndAlso SectionName(t) Is Nothing
    End Function

    Private Function KeyOf(ByVal line As String) As String
        Dim i As Integer = line.IndexOf("="c)
        Return If(i < 0, line, line.Substring(0, i)).Trim()
    End Function

    Private Function ValueOf(ByVal line As String) As String
        Dim i As Integer = line.IndexOf("="c)
        If i < 0 Then Return ""
        Dim v As String = line.Substring(i + 1).Trim()
        If v.Length > 1 AndAlso (v(0) = """"c OrElse v(0) = "'"c) AndAlso v(v.Length - 1) = v(0) Then v = v.Substring(1, v.Length - 2)
        Return v
    End Function

    ''' <summary>Index of the section's header line and the index after its last line; -1 when missing.</summary>
    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String, ByRef last As Integer) As Integer
        For i As Integer = 0 To lines.Count - 1
            If String.Equals(SectionName(lines(i)), section, StringComparison.OrdinalIgnoreCase) Then
                last = i + 1
                While last < lines.Count AndAlso SectionName(lines(last)) Is Nothing
                    last += 1
                End While
                Return i
            End If
        Next
        Return -1
    End Function

    Private Function FindKey(ByVal lines As List(Of String), ByVal first As Integer, ByVal last As Integer, ByVal key As String) As Integer
        For i As Integer = first + 1 To last - 1
            If IsEntry(lines(i)) AndAlso String.Equals(KeyOf(lines(i)), key, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        If nSize <= 0 Then Return 0
        Dim lines As List(Of String) = ReadLines(lpFileName)
        Dim result As String
        Dim isList As Boolean = lpApplicationName Is Nothing OrElse lpKeyName Is Nothing
        If lpApplicationName Is Nothing Then
            result = ""
            For Each line In lines
                If SectionName(line) IsNot Nothing Then result &= SectionName(line) & vbNullChar
            Next
        Else
            Dim last As Integer
            Dim first As Integer = FindSection(lines, lpApplicationName, last)
            If lpKeyName Is Nothing Then
                result = ""
                If first >= 0 Then
                    For i As Integer = first + 1 To last - 1
                        If IsEntry(lines(i)) Then result &= KeyOf(lines(i)) & vbNullChar
                    Next
                End If
            Else
                Dim k As Integer = If(first < 0, -1, FindKey(lines, first, last, lpKeyName))
                result = If(k < 0, If(lpDefault, "").TrimEnd(), ValueOf(lines(k)))
            End If
        End If
        ' A list ends in two NULs and a value in one; what does not fit is cut, as the API does.
        Dim count As Integer = result.Length
        If isList Then
            If count + 1 > nSize Then count = Math.Max(nSize - 2, 0)
            result = result.Substring(0, count) & vbNullChar & vbNullChar
        Else
            If count + 1 > nSize Then count = nSize - 1
            result = result.Substring(0, count) & vbNullChar
        End If
        If result.Length > nSize Then result = result.Substring(0, nSize)
        Dim buffer As String = If(lpReturnedString, "")
        lpReturnedString = result & If(buffer.Length > result.Length, buffer.Substring(result.Length), "")
        Return count
    End Function

    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        If lpApplicationName Is Nothing Then Return 0
        Try
            Dim lines As List(Of String) = ReadLines(lpFileName)
            Dim last As Integer
            Dim first As Integer = FindSection(lines, lpApplicationName, last)
            If lpKeyName Is Nothing Then
                ' A Nothing key removes the whole section.
                If first >= 0 Then lines.RemoveRange(first, last - first)
            Else
                Dim k As Integer = If(first < 0, -1, FindKey(lines, first, last, lpKeyName))
                If lpString Is Nothing Then
                    ' A Nothing value removes the key.
                    If k >= 0 Then lines.RemoveAt(k)
                ElseIf k >= 0 Then
                    lines(k) = lpKeyName & "=" & lpString
                ElseIf first >= 0 Then
                    Dim at As Integer = last
                    While at > first + 1 AndAlso lines(at - 1).Trim() = ""
                        at -= 1
                    End While
                    lines.Insert(at, lpKeyName & "=" & lpString)
                Else
                    lines.Add("[" & lpApplicationName & "]")
                    lines.Add(lpKeyName & "=" & lpString)
                End If
            End If
            File.WriteAllLines(lpFileName, lines)
            Return 1
        Catch ex As IOException
            Return 0
        Catch ex As UnauthorizedAccessException
            Return 0
        End Try
    End Function

End Module
