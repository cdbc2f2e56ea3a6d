''' <summary>
''' Captions of the update check. The library ships no translation, so each call gets its own
''' English text back.
''' </summary>
Module MLString

    Public Function ml_string(StringID As Integer, Optional Text As String = "") As String
        Return Text
    End Function

End Module
