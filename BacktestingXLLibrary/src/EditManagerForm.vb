Option Strict On
Imports AboutLibrary
Imports BacktestingXLLibrary.BacktestingXLManager
Imports MlRuntime

Public Class EditManagerForm
    ''' <summary>
    ''' Holds the position the caller assigns through FormLocationValue; it is applied only in the
    ''' Shown handler, so it must be set before the form is shown.
    ''' </summary>
    Private locationValue As Point

    ''' <summary>
    ''' Текст стратегии
    ''' </summary>
    ''' <returns></returns>
    Public Property textStrategy As String
    ''' <summary>
    ''' Имя рабочей книги
    ''' </summary>
    ''' <returns></returns>
    Public Property StrategyBookName As String
    ''' <summary>
    ''' Имя модуля
    ''' </summary>
    ''' <returns></returns>
    Public Property VBComponentName As String
    ''' <summary>
    ''' Код стратегии
    ''' </summary>
    ''' <returns></returns>
    Public Property StrategyCodeName As String
    ''' <summary>
    ''' Location Form
    ''' </summary>
    Public Property FormLocationValue As Point
        Get
            Return locationValue
        End Get
        Set(value As Point)
            locationValue = value
        End Set
    End Property
    ''' <summary>
    ''' Исходный код
    ''' </summary>
    Private Property InputTextStrategy As String

    ''' <summary>
    ''' Тип записи стратегии
    ''' </summary>
    Public Property TypeRecordStrategy As backEnum.IndexTypeRocord

    ''' <summary>
    ''' Форма закрывается
    ''' </summary>
    Private Sub EditManagerForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Asks about unsaved edits by comparing the baseline with the current text
        ' case-insensitively (CompareMethod.Text), so a change of letter case alone does not count
        ' as an edit. StrComp treats a Nothing baseline as an empty string, so an existing
        ' strategy triggers the prompt whenever the box holds text. Answering Yes cancels the
        ' close and skips saving settings, so the user can still press Save.
        Try

            Dim checkText As String = RichTextBoxView.Text
            If StrComp(InputTextStrategy, checkText, CompareMethod.Text) <> 0 Then
                Dim response As MsgBoxResult = MsgBox(TextErrorSaveStrategy, CType(vbYesNo + vbInformation, MsgBoxStyle), "BacktestingXL Pro")

                If response = MsgBoxResult.Yes Then
                    e.Cancel = True

                    Exit Sub
                End If

            End If

            ' Settings are written only when the close actually goes ahead, so a cancelled close
            ' keeps nothing.
            Call SaveAppSettings()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Форма появляется
    ''' </summary>
    Private Sub EditManagerForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Restores the editor options and window size saved by SaveAppSettings. The location comes
        ' from the caller, not from settings.
        With My.Settings
            Me.Size = .EditManagerForm  ' Load the window size
            Me.Location = locationValue

            CheckBoxFormatText.Checked = .CheckBoxFormatText

            NumericUpDownQuantityCharacters.Value = .QuantityCharacters

            CheckBoxIndent.Checked = .CheckBoxIndent

            CheckBoxCompactWrappedLines.Checked = .CheckBoxCompactWrappedLines
            NumericUpDownCompactWrappedLines.Value = .NumericUpDownCompactWrappedLines


            ' The plain strategy text is turned into RTF by MakeRTF, using the GDI character set
            ' of the box's font.
            RichTextBoxView.Rtf = MakeRTF(Me.textStrategy, RichTextBoxView.Font.GdiCharSet)

            ' The baseline is read back from the control rather than taken from textStrategy, so
            ' the close check compares text in the form the RichTextBox returns it. A new strategy
            ' starts out matching, so closing without edits asks nothing. Other record types get
            ' Nothing and prompt until a save sets the baseline.
            If TypeRecordStrategy = backEnum.IndexTypeRocord.IndexNewStrategy Then
                InputTextStrategy = RichTextBoxView.Text
            Else
                InputTextStrategy = Nothing
            End If

            ' Runs after the checkboxes are loaded, so the enabled state of the option controls
            ' matches them even when loading changed no values and raised no CheckedChanged.
            EnableFormatText()

        End With

    End Sub

    ''' <summary>
    ''' Сохранение настроек приложения
    ''' </summary>
    Private Sub SaveAppSettings()
        ' Mirrors the loading in the Shown handler. The form location and CheckBoxRemoveEmptyLines
        ' are not persisted, only the size and the options listed here.
        With My.Settings

            .CheckBoxFormatText = CheckBoxFormatText.Checked

            .QuantityCharacters = CInt(NumericUpDownQuantityCharacters.Value)

            .CheckBoxIndent = CheckBoxIndent.Checked

            .CheckBoxCompactWrappedLines = CheckBoxCompactWrappedLines.Checked
            .NumericUpDownCompactWrappedLines = CInt(NumericUpDownCompactWrappedLines.Value)

            .EditManagerForm = Me.Size  ' Save the window size
            .Save() ' Save the settings

        End With
    End Sub

    ''' <summary>
    ''' Кнопка настроек сохраняет текст стратегии
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        ' Passes the auto-property backing fields and the current box text to EditingVBE.
        ' SaveTextStrategy reports the outcome as a backEnum code instead of throwing.
        Try
            Dim vbeEditor As New EditingVBE

            With vbeEditor
                .StrategyWorkBook = _StrategyBookName
                .VBComponentName = _VBComponentName
                .StrategyCodeName = _StrategyCodeName
                .TextStrategy = Me.RichTextBoxView.Text
            End With

            Dim retValue As backEnum.IndexCodeSaveReturn = vbeEditor.SaveTextStrategy()

            ' The first two cases show an error and leave the baseline unchanged, so closing still
            ' asks about unsaved edits.
            Select Case retValue

                Case backEnum.IndexCodeSaveReturn.indexErrorCode

                    MsgBox(TextErrorSaveModule, MsgBoxStyle.Critical, "BacktestingXL Pro")

                Case backEnum.IndexCodeSaveReturn.indexErrorReferenseXLA

                    MsgBox(TextErrorReferenceModule, MsgBoxStyle.Critical, "BacktestingXL Pro")

                ' Both the compile-error code and the success code land here: the text is treated
                ' as written, so the baseline is updated. Any other code reaching this branch
                ' updates the baseline but shows no message.
                Case Else
                    vbeEditor = Nothing

                    InputTextStrategy = RichTextBoxView.Text

                    Dim textMSGSave As String = TextMSGSaveModule
                    ' The placeholders are searched with their single quotes included, so those
                    ' quotes are removed from the message too; the compile-error template below is
                    ' searched without quotes.
                    textMSGSave = Replace(textMSGSave, "'TEXTREPLICATE1'", StrategyCodeName)
                    textMSGSave = Replace(textMSGSave, "'TEXTREPLICATE2'", StrategyBookName)
                    textMSGSave = Replace(textMSGSave, "'TEXTREPLICATE3'", VBComponentName)

                    Dim textErrorCompile As String = TextErrorCompileMacros
                    textErrorCompile = Replace(textErrorCompile, "TEXTREPLICATE", StrategyCodeName)

                    ' A compile error still reports the save, and the compile warning is appended
                    ' after a blank line.
                    If retValue = backEnum.IndexCodeSaveReturn.indexErrorCodeCompile Then
                        MsgBox(textMSGSave & vbCrLf & vbCrLf & textErrorCompile, MsgBoxStyle.Critical, "BacktestingXL Pro")
                    ElseIf retValue = backEnum.IndexCodeSaveReturn.indexNotErrorCode Then
                        MsgBox(textMSGSave, vbInformation, "BacktestingXL Pro")
                    End If

            End Select


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "BacktestingXL Pro")
        End Try
    End Sub

    ''' <summary>
    ''' Кнопка форматирования текста
    ''' </summary>
    Private Sub ButtonRefreshText_Click(sender As Object, e As EventArgs) Handles ButtonRefreshText.Click

        ' RichTextBox text uses bare LF line breaks; they are turned into CRLF before formatting
        ' and before rebuilding the RTF.
        Dim strategyText As String = RichTextBoxView.Text

        'форматируем текст
        strategyText = Replace(strategyText, vbLf, vbCrLf)
        ' With formatting off, the button only converts line breaks and re-renders the text.
        If CheckBoxFormatText.Checked Then
            Dim textEditor As New EditingText

            With textEditor

                .RemoveEmptyLines = CheckBoxRemoveEmptyLines.Checked

                .QuantityCharacters = CInt(NumericUpDownQuantityCharacters.Value)

                .IndentEntire = CheckBoxIndent.Checked

                .CompactWrappedLines = CheckBoxCompactWrappedLines.Checked
                .LimitCharacrer = CInt(NumericUpDownCompactWrappedLines.Value)


                ' The formatter takes the option values copied from the Edit Options tab above.
                ' The numeric values are read even when their controls are disabled.
                strategyText = .RunFormatText(strategyText)
            End With

        End If

        RichTextBoxView.Rtf = MakeRTF(strategyText, RichTextBoxView.Font.GdiCharSet)

    End Sub

    ''' <summary>
    ''' Кнопка добавляет условие ЕСЛИ
    ''' </summary>
    Private Sub ButtonAddIF_Click(sender As Object, e As EventArgs) Handles ButtonAddIF.Click
        ' Needs a cursor strictly inside the text, then offers the operands found in the current
        ' text to a modal dialog. The dialog is placed 20 px right and 120 px below this form's
        ' corner. Its result is read before Dispose.
        Try

            'проверяем установлен ли курсор в нужно месте, чтобы затем вставить текст
            If Not CheckSelectionStart() Then
                Exit Sub
            End If

            Dim listOperand As New List(Of String)
            listOperand = ReturnOperandList(RichTextBoxView.Text)

            Dim textIFCommand As String 'текст запроса 

            Dim fCommandIfForm As New CommandIfForm
            With fCommandIfForm
                .FormLocationValue = New Point(Me.Location.X + 20, Me.Location.Y + 120)

                .OperandList = listOperand
                .ShowDialog()
                textIFCommand = .TextIFCommand
                .Dispose()
            End With

            'если нужно здесь выполняется код и добавление текста
            AddTextToRichTextBox(textIFCommand)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Проверяем установлен ли курсор в нужно месте, 
    ''' чтобы затем вставить текст
    ''' </summary>
    Private Function CheckSelectionStart() As Boolean

        ' Rejects position 0 and any position at or past the end. With 50 characters, a cursor at
        ' 50 is refused and one at 10 is accepted. On refusal it switches to the first tab so the
        ' text box is visible and focused.
        Dim result As Boolean = False

        Try

            Dim indexStart As Integer = Me.RichTextBoxView.SelectionStart
            Dim textStart As String = Me.RichTextBoxView.Text


            If indexStart = 0 Or indexStart >= textStart.Length Then
                Me.TabControl1.SelectedIndex = 0
                MsgBox(TextErrorPozitionCursor, MsgBoxStyle.Information, "BacktestingXL Pro")
                Me.RichTextBoxView.Focus()
            Else
                result = True
            End If

        Catch ex As Exception

        End Try

        Return result
    End Function

    ''' <summary>
    ''' вставить текст
    ''' </summary>
    Private Sub AddTextToRichTextBox(addText As String)
        ' A Nothing result from a dialog inserts nothing but still refocuses the box.
        Try

            If addText IsNot Nothing Then
                Dim indexStart As Integer = Me.RichTextBoxView.SelectionStart
                Dim textStart As String = Me.RichTextBoxView.Text

                ' The new caret sits two characters past the old insertion point, the length of
                ' the vbCrLf placed before the inserted text. A cursor at 10 gives 12.
                Dim indexPozition As Integer = indexStart + 2
                ' Mid is 1-based. For a cursor at 10, Mid(text, 1, 10) takes the first 10
                ' characters and Mid(text, 11) takes the rest. The inserted text is wrapped in
                ' line breaks between them.
                If indexStart < textStart.Length Then
                    Dim textFirst As String = Mid(textStart, 1, indexStart)
                    Dim textTwo As String = Mid(textStart, indexStart + 1)
                    textStart = textFirst & vbCrLf & addText & vbCrLf & textTwo
                    textStart = Replace(textStart, vbLf, vbCrLf)
                    Me.RichTextBoxView.Rtf = MakeRTF(textStart, RichTextBoxView.Font.GdiCharSet)
                    RichTextBoxView.SelectionStart = indexPozition
                End If

            End If
            Me.RichTextBoxView.Focus()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Кнопка добавляет новую команду
    ''' </summary>
    Private Sub ButtonAddCommand_Click(sender As Object, e As EventArgs) Handles ButtonAddCommand.Click
        ' Works like Add IF, but the dialog gets two lists: operands parsed from the current text
        ' for OperandListField, and a fixed list for OperandList.
        Try

            'проверяем установлен ли курсор в нужно месте, чтобы затем вставить текст
            If Not CheckSelectionStart() Then
                Exit Sub
            End If

            Dim listOperand As New List(Of String)
            listOperand.Clear()
            listOperand = ReturnOperandList(Me.RichTextBoxView.Text)

            Dim listConst As New List(Of String)
            listConst.Clear()
            ' Fixed entries offered regardless of the strategy text. The doubled quotes produce
            ' the literal Rng("G2").
            listConst.Add("CL")
            listConst.Add("DT")
            listConst.Add("HI")
            listConst.Add("LO")
            listConst.Add("OI")
            listConst.Add("OP")
            listConst.Add("Rng(""G2"")")
            listConst.Add("VOL")

            Dim textCommand As String
            Dim fCommandOperatorForm As New CommandOperatorForm
            With fCommandOperatorForm
                .FormLocationValue = New Point(Me.Location.X + 20, Me.Location.Y + 120)

                .OperandListField = listOperand
                .OperandList = listConst
                .ShowDialog()
                textCommand = .TextCommand
                .Dispose()
            End With

            AddTextToRichTextBox(textCommand)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Отформатировать текст или нет
    ''' </summary>
    Private Sub CheckBoxFormatText_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxFormatText.CheckedChanged
        Call EnableFormatText()
    End Sub

    ''' <summary>
    ''' Делаем отступы этого и всех вложенных уровней, либо их нет.
    ''' </summary>
    Private Sub CheckBoxIndent_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxIndent.CheckedChanged
        Call EnableIndent()
    End Sub

    ''' <summary>
    ''' Блокируем элементы формы что касается форматирования текста 
    ''' </summary>
    Private Sub EnableFormatText()
        ' Format text enables or disables the three option checkboxes. The numeric fields below
        ' follow only their own checkboxes, not Format text, so a checked Indent keeps its field
        ' enabled while formatting is off.
        Dim FormatText As Boolean = CheckBoxFormatText.Checked
        CheckBoxRemoveEmptyLines.Enabled = FormatText
        CheckBoxIndent.Enabled = FormatText

        Call EnableIndent()

        CheckBoxCompactWrappedLines.Enabled = FormatText

        Call EnableCompactWrappedLines()
    End Sub

    ''' <summary>
    ''' Блокируем элементы формы что касается отступов
    ''' </summary>
    Private Sub EnableIndent()
        Dim Indent As Boolean = CheckBoxIndent.Checked
        ' The spaces count is used only when indenting, so it is enabled with CheckBoxIndent.
        NumericUpDownQuantityCharacters.Enabled = Indent
        LabelSpace.Enabled = Indent
    End Sub

    ''' <summary>
    ''' Блокируем элементы формы что касается компактной длинны строки
    ''' </summary>
    Private Sub EnableCompactWrappedLines()
        Dim CompactWrappedLines As Boolean = CheckBoxCompactWrappedLines.Checked
        NumericUpDownCompactWrappedLines.Enabled = CompactWrappedLines
        LabelSymbols.Enabled = CompactWrappedLines
    End Sub

    ''' <summary>
    ''' Обновить языки
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        'The language has changed. Update the form's text.
        Me.Text = MLString.ml_string(42, "Edit strategy")
        ' Each caption is looked up by a numeric id, with the English text passed alongside it.
        ' The form title set above uses id 42.
        ButtonAddCommand.Text = MLString.ml_string(61, "Add Command")
        ButtonAddIF.Text = MLString.ml_string(60, "Add IF")
        ButtonRefreshText.Text = MLString.ml_string(59, "Refresh text")
        ButtonSave.Text = MLString.ml_string(58, "Save to WorkBook")
        CheckBoxCompactWrappedLines.Text = MLString.ml_string(65, "Compact Wrapped Lines")
        CheckBoxFormatText.Text = MLString.ml_string(69, "Format text")
        CheckBoxIndent.Text = MLString.ml_string(67, "Indent ( tab )")
        CheckBoxRemoveEmptyLines.Text = MLString.ml_string(68, "Remove empty lines")
        LabelSpace.Text = MLString.ml_string(66, "spaces")
        LabelSymbols.Text = MLString.ml_string(64, "symbols")
        TabPage1.Text = MLString.ml_string(62, "Text Strategy")
        TabPage2.Text = MLString.ml_string(63, "Edit Options")
    End Sub


    ''' <summary>
    ''' The constructor does not call ml_UpdateControls, so captions keep their designer text until
    ''' the first LanguageChanged event.
    ''' </summary>
    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    ''' <summary>
    ''' LanguageChanged is a shared event and holds a reference to this form. Removing the handler
    ''' on dispose stops later language changes from reaching a disposed form's controls.
    ''' </summary>
    Private Sub EditManagerForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls

    End Sub
End Class
