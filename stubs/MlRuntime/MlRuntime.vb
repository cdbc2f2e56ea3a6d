' Stand-in for the multi-language runtime that the forms subscribe to: it only carries the
' LanguageChanged event; nothing here switches a language.
Public Class MlRuntime

    Public Shared Event LanguageChanged()

End Class
