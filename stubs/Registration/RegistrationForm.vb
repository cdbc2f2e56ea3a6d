' Stand-in for the maker's registration forms (RegistrationForm.RegistrationForm and
' RegistrationForm.RegistrationInfoForm): plain forms built in code. The entry form checks that
' its fields are filled and then always reports TextRegistrationError; no key is ever accepted.
Namespace Global.RegistrationForm

    Public Class RegistrationForm
        Inherits Form

        Public GroupNameProduct As String
        Public GroupProduct As Long
        Public secredIDstring As String
        Public AppId As String
        Public TextErrorField As String
        Public TextRegistrationError As String
        Public TextRegistrationSuccessfull As String
        Public TextTitleProject As String

        Public ReadOnly Fields As New List(Of TextBox)
        Public WithEvents ButtonRegister As New Button With {.Text = "Register", .Location = New Point(110, 120), .Size = New Size(90, 25)}
        Public ReadOnly ButtonCancel As New Button With {.Text = "Cancel", .Location = New Point(210, 120), .Size = New Size(90, 25), .DialogResult = DialogResult.Cancel}

        Public Sub New()
            ClientSize = New Size(320, 160)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Dim y As Integer = 15
            For Each fieldName In {"Name", "E-mail", "Registration key"}
                Controls.Add(New Label With {.Text = fieldName, .Location = New Point(10, y + 3), .Size = New Size(95, 20)})
                Dim box As New TextBox With {.Name = fieldName, .Location = New Point(110, y), .Size = New Size(190, 20)}
                Fields.Add(box)
                Controls.Add(box)
                y += 32
            Next
            Controls.Add(ButtonRegister)
            Controls.Add(ButtonCancel)
            AcceptButton = ButtonRegister
            CancelButton = ButtonCancel
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Text = TextTitleProject & " - " & GroupNameProduct
            MyBase.OnLoad(e)
        End Sub

        Private Sub ButtonRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRegister.Click
            For Each box In Fields
                If box.Text.Trim() = "" Then
                    Report(Replace(TextErrorField, "TEXTREPLICATE", box.Name))
                    box.Focus()
                    Exit Sub
                End If
            Next
            Report(TextRegistrationError)
        End Sub

        Private Sub Report(ByVal message As String)
            MsgBox(message, MsgBoxStyle.Exclamation, TextTitleProject)
        End Sub

    End Class

    Public Class RegistrationInfoForm
        Inherits Form

        Public GroupNameProduct As String
        Public GroupProduct As Long
        Public secredIDstring As String
        Public AppId As String
        Public TextErrorField As String
        Public TextRegistrationError As String
        Public TextRegistrationSuccessfull As String
        Public TextTitleProject As String
        Public TextRegisteredTo As String
        Public TextEmail As String
        Public TextIncludedModules As String

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Text = TextTitleProject & " - " & GroupNameProduct
            ClientSize = New Size(320, 130)
            Controls.Add(New Label With {.Text = TextRegisteredTo & vbNewLine & TextEmail & vbNewLine & TextIncludedModules, .Location = New Point(10, 10), .Size = New Size(300, 75)})
            Dim ok As New Button With {.Text = "OK", .Location = New Point(220, 95), .Size = New Size(90, 25), .DialogResult = DialogResult.OK}
            Controls.Add(ok)
            AcceptButton = ok
            MyBase.OnLoad(e)
        End Sub

    End Class

End Namespace
