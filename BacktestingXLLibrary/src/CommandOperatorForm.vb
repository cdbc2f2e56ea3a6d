' Dialog that builds an assignment command of the form "field = operand" from two combo boxes.
' When shown, it moves to the caller-supplied location, fills the field box from OperandListField
' and the operand box from OperandList. The Add button validates both boxes, then writes the
' result to TextCommand and closes the form. The caller reads TextCommand afterwards; it stays
' Nothing unless both boxes held accepted text when Add was clicked.
Option Compare Text

Public Class CommandOperatorForm
    ''' <summary>
    ''' Source for the left-hand field choices; both lists must be assigned before the form is
    ''' shown.
    ''' </summary>
    Public Property OperandListField As List(Of String)
    Public Property OperandList As List(Of String)
    Dim locationValue As Point
    Property FormLocationValue As Point
        Get
            Return locationValue
        End Get
        Set(value As Point)
            locationValue = value
        End Set
    End Property

    ''' <summary>
    ''' Result read by the caller after the dialog closes.
    ''' </summary>
    Property TextCommand As String
    Private Sub CommandOperatorForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The location is applied in Shown, so FormLocationValue must be set before Show is
        ' called.
        Me.Location = FormLocationValue

        LoadFields()
        ' Starts with an empty field box, so the user must pick a field.
        ComboBoxField.Text = ""
    End Sub
    Private Sub LoadFields()
        ' Any exception, such as OperandListField being Nothing, leaves the boxes unfilled without
        ' an error message.
        Try
            Dim fieldList As List(Of String)
            fieldList = New List(Of String)()
            fieldList.Clear()
            For Each itm As String In OperandListField
                ' InStr returns 0 when no quote is found, so entries with a double quote, such as
                ' quoted literals, are left out of the field list.
                Dim quotePosition As Integer = InStr(itm, """")
                If (quotePosition > 0) Then
                    Continue For
                End If
                fieldList.Add(itm)
            Next
            BacktestingXLManager.LoadComboBoxOfList(ComboBoxField, fieldList)
            BacktestingXLManager.LoadComboBoxOfList(ComboBoxArg2IF, OperandList)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub SaveAppSettings()
    End Sub
    Public Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        TextCommand = Nothing
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
    Private Sub GeneratorTextCommand()
        ' The local shadows the property, which is set only when both parts are present; for
        ' example, "X" and "Close" give "X = Close".
        Dim TextCommand As String = Nothing
        If Not String.IsNullOrEmpty(ComboBoxField.Text) Then
            TextCommand = ComboBoxField.Text & " = "
            If Not String.IsNullOrEmpty(ComboBoxArg2IF.Text) Then
                TextCommand += ComboBoxArg2IF.Text
                Me.TextCommand = TextCommand
            End If
        End If
    End Sub
    Private Sub ButtonAdd_Click(sender As Object, e As EventArgs) Handles ButtonAdd.Click
        ' Emptiness is checked before reserved words; each failure marks its box and keeps the
        ' form open.
        If Not CheckComboBox(ComboBoxField, "Field") Then

            Exit Sub
        End If
        If Not CheckComboBox(ComboBoxArg2IF, "Field") Then
            Exit Sub
        End If

        If Not CheckRezervFields(ComboBoxField, ComboBoxField.Text) Then

            Exit Sub
        End If
        If Not CheckRezervFields(ComboBoxArg2IF, ComboBoxArg2IF.Text) Then
            Exit Sub
        End If

        GeneratorTextCommand()
        Me.Close()
    End Sub
    Private Function CheckComboBox(ByRef FieldTextBox As ComboBox, ByRef Field As String) As Boolean
        Dim result As Boolean = False

        If String.IsNullOrEmpty(FieldTextBox.Text) Then
            ErrorProvider.SetError(FieldTextBox, Replace(BacktestingXLManager.TextErrorField, "TEXTREPLICATE", Field, 1, -1, CompareMethod.Binary))
        Else
            ErrorProvider.SetError(FieldTextBox, String.Empty)
            result = True
        End If
        Return result
    End Function
    Private Function CheckRezervFields(ByRef FieldTextBox As ComboBox, ByRef Text As String) As Boolean
        Dim result As Boolean = False

        ' Or evaluates both reserved-word checks.
        If RichTextBoxColor.RezervFieldsCommand(Text) Or RichTextBoxColor.RezervFieldsOperatorAssign(Text) Then
            ErrorProvider.SetError(FieldTextBox, Replace(BacktestingXLManager.TextErrorRezervField, "TEXTREPLICATE", Text, 1, -1, CompareMethod.Binary))
        Else
            ErrorProvider.SetError(FieldTextBox, String.Empty)
            result = True
        End If
        Return result
    End Function
    ''' <summary>
    ''' Clears the error as soon as the user edits the marked box.
    ''' </summary>
    Private Sub My_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxField.TextChanged, ComboBoxArg2IF.TextChanged
        ErrorProvider.SetError(sender, String.Empty)
    End Sub
    Protected Overridable Sub ml_UpdateControls()
        ButtonAdd.Text = MLString.ml_string(31, "Add")

    End Sub
    Private Sub CommandOperatorForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches the handler added in New, so language changes no longer call into a disposed
        ' form.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
