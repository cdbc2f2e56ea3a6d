''' <summary>
''' Takes the close button off a form's title bar, so the form is closed only by the code that
''' opened it (the short form closes when the RefEdit control expands again).
''' </summary>
Friend Module DisableCloseButton

    Public Sub Disable(ByVal frm As Form)
        frm.ControlBox = False
    End Sub

End Module
