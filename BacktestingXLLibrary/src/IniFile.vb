''' <summary>
''' Wraps one INI file, whose path is fixed at construction, with read, write and delete calls that
''' each pass that stored path to the Windows private-profile functions. The shorter INIRead
''' overloads call the three-argument one with a null key or section, and the INIDelete overloads
''' reuse the write call with null arguments.
''' </summary>
Public Class IniFile

    Private strFilename As String



    Public Sub New(ByVal Filename As String)
        strFilename = Filename
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return strFilename
        End Get
    End Property


    Function INIRead(ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String) As String
        Dim ReturnString As String
        Dim ReturnLength As Integer
        ' The 1024-character buffer caps what one read can return, and ReturnLength counts only
        ' the characters copied in, so the Substring strips the padding.
        ReturnString = Space(1024)
        ReturnLength = GetPrivateProfileString(SectionName, KeyName, DefaultValue, ReturnString, ReturnString.Length, strFilename)

        If ReturnLength > 0 Then
            Return ReturnString.Substring(0, ReturnLength)
        Else
            Return ("") 'if nothing was read then return a null string
        End If

    End Function

    Function INIRead(ByVal SectionName As String, ByVal KeyName As String) As String
        Return INIRead(SectionName, KeyName, "")
    End Function

    Function INIRead(ByVal SectionName As String) As String
        Return INIRead(SectionName, vbNullString, "")
    End Function

    Function INIRead() As String
        Return INIRead(vbNullString, vbNullString, "")
    End Function


    Sub INIWrite(ByVal SectionName As String, ByVal KeyName As String, ByVal TheValue As String)
        WritePrivateProfileString(SectionName, KeyName, TheValue, strFilename)
    End Sub


    Sub INIDelete(ByVal SectionName As String, ByVal KeyName As String)
        ' Passing a null value removes the key instead of writing one.
        WritePrivateProfileString(SectionName, KeyName, vbNullString, strFilename)
    End Sub


    Sub INIDelete(ByVal SectionName As String)
        WritePrivateProfileString(SectionName, vbNullString, vbNullString, strFilename)
    End Sub


End Class
