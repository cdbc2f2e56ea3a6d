' A dialog that lists the strategy templates in StrategyTable, previews the selected one as RTF,
' and returns its plain text through TextNewStrategy when Next is clicked. The caller sets
' StrategyTable and MethodLoadForm before showing it. The Shown handler builds the combo list and
' the RTF cache. It also restores size, position and selected index from My.Settings, and
' SaveAppSettings writes them back on closing. Captions follow the runtime's LanguageChanged
' event, subscribed in the constructor and removed on Disposed.
Imports MlRuntime

Public Class ChoiceNewStrategyForm

    Public Property MethodLoadForm As backEnum.IndexMethodLoad

    Private locationValue As Point
    Public Property FormLocationValue As Point
        Get
            Return locationValue
        End Get
        Set(value As Point)
            locationValue = value
        End Set
    End Property

    Public Property TextNewStrategy As String

    Public Property StrategyTable As Hashtable

    Public Property StrategyTableRTF As Hashtable

    Sub New()
        ' The RTF cache is created before InitializeComponent, so the Clear below and later
        ' lookups never see Nothing.
        _StrategyTableRTF = New Hashtable

        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        TextNewStrategy = Nothing
        StrategyTableRTF.Clear()

        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub LoadAllTemplateStrategyRTFFormat()
        Try
            ComboBoxTemplatesStrategy.Items.Clear()
            ' A Nothing StrategyTable, or a key already present in StrategyTableRTF, raises inside
            ' the loop, and the empty Catch leaves the combo only partly filled.
            With StrategyTable.GetEnumerator
                While .MoveNext
                    Dim item As DictionaryEntry = CType(.Current, DictionaryEntry)
                    Dim strTemplate = item.Value.ToString
                    ' The preview box's GdiCharSet is passed so the generated RTF matches the font
                    ' the preview uses.
                    Dim strFormatRTF = RichTextBoxColor.MakeRTF(strTemplate, RichTextBoxView.Font.GdiCharSet)
                    StrategyTableRTF.Add(item.Key.ToString, strFormatRTF)
                    ComboBoxTemplatesStrategy.Items.Add(item.Key.ToString)
                End While
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ComboBoxTemplatesStrategy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTemplatesStrategy.SelectedIndexChanged
        ' After a selection, the combo's text equals the chosen key, so it indexes the RTF cache
        ' built by the loader.
        Dim strKeyStrategy = sender.text.ToString
        If StrategyTableRTF.ContainsKey(strKeyStrategy) Then
            RichTextBoxView.Rtf = StrategyTableRTF.Item(strKeyStrategy).ToString
        End If
    End Sub

    Private Sub ChoiceNewStrategyForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveAppSettings()
    End Sub

    Private Sub ChoiceNewStrategyForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            With My.Settings
                Me.Size = .ChoiceNewStrategyForm
                ' In IndexFromProject mode the saved position is used; otherwise FormLocationValue
                ' supplies it.
                If MethodLoadForm = backEnum.IndexMethodLoad.IndexFromProject Then
                    Me.Location = .ChoiceNewStrategyFormPosition
                Else
                    Me.Location = locationValue
                End If
                LoadAllTemplateStrategyRTFFormat()
                ' A stale saved index falls back to 0, for example 5 with 3 items. With no items,
                ' setting 0 raises and the Catch skips the rest.
                If .ComboBoxTemplatesStrategy < 0 Or .ComboBoxTemplatesStrategy >= ComboBoxTemplatesStrategy.Items.Count Then
                    ComboBoxTemplatesStrategy.SelectedIndex = 0
                Else
                    ComboBoxTemplatesStrategy.SelectedIndex = .ComboBoxTemplatesStrategy
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SaveAppSettings()
        With My.Settings
            .ChoiceNewStrategyForm = Me.Size
            ' IndexFromForm keeps the position only in FormLocationValue; the other mode also
            ' persists it to settings.
            If MethodLoadForm = backEnum.IndexMethodLoad.IndexFromForm Then
                locationValue = Me.Location
            Else
                .ChoiceNewStrategyFormPosition = Me.Location
                locationValue = Me.Location
            End If
            ' With no selection, the index is -1 and is stored as 0.
            If ComboBoxTemplatesStrategy.SelectedIndex < 0 Then
                .ComboBoxTemplatesStrategy = 0
            Else
                .ComboBoxTemplatesStrategy = ComboBoxTemplatesStrategy.SelectedIndex
            End If

            .Save()
        End With
    End Sub


    Private Sub ButtonNext_Click(sender As Object, e As EventArgs) Handles ButtonNext.Click
        Try
            Dim strKeyStrategy = ComboBoxTemplatesStrategy.Text
            ' This reset means closing with a key not in StrategyTable returns Nothing.
            TextNewStrategy = Nothing
            If StrategyTable.ContainsKey(strKeyStrategy) Then
                TextNewStrategy = StrategyTable.Item(strKeyStrategy).ToString
            End If
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Protected Overridable Sub ml_UpdateControls()
        ' Each caption is looked up by numeric id, and the English text is the fallback.
        Me.Text = MLString.ml_string(9, "Choose the strategy")    'Choose the strategy
        ButtonNext.Text = MLString.ml_string(17, "Next")    'Next
        LabelTemplatesStrategy.Text = MLString.ml_string(10, "Strategy template")    'Strategy template
    End Sub

    Private Sub ChoiceNewStrategyForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Unsubscribing stops the shared event from keeping the disposed form alive and updating
        ' its controls.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
