''' <summary>
''' Captions of the update check. The library ships no translation, so each call gets its own
''' English text back.
''' </summary>
Public Module TextLookup

    Public Function TranslateString(id As Integer, text As String) As String
        Return text
    End Function

End Module
