' A settings dialog that copies the application's saved settings (My.Settings) into its controls
' when shown, checks the header and number boxes on Save, then writes every control back and
' saves. The constructor subscribes ml_UpdateControls to MlRuntime.MlRuntime.LanguageChanged so
' captions follow the current language, and disposal unsubscribes it. ParameretShowTabForm must be
' set before the form is shown, because LoadFields reads it on Shown to remove tabs. The checkbox
' handlers keep the capital, commission and position-limit controls enabled or disabled to match
' the boxes that govern them, and they also reset the limit values.
Option Explicit On
Option Strict On

Public Class SettingsForm

#Region "Variables"

    ''' <summary>
    ''' Maximum long/short position
    ''' </summary>
    Const MaxLimitPositions As Integer = 9999

#End Region

#Region "Events"

    Private Sub SettingsForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Pairs with the AddHandler in New. Without it, the LanguageChanged source keeps a
        ' delegate to this form and can call ml_UpdateControls on controls that are already
        ' disposed.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf Me.ml_UpdateControls
    End Sub

    Private Sub SettingsForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

#End Region

#Region "Overrides"

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
    End Sub

#End Region

#Region "ml_string"

    ''' <summary>
    ''' Sets each caption from ml_string, using a numeric id and the English text passed with it. In
    ''' the code shown it runs only when LanguageChanged is raised, and derived forms may override
    ''' it.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()

        Me.Text = ml_string(1, "Settings")
        Me.btnRestoreDefaultSettings.Text = ml_string(96, "Restore default settings")
        Me.ButtonCancel.Text = ml_string(114, "Cancel")
        Me.ButtonSave.Text = ml_string(115, "Save")
        Me.CheckBoxDoNotLimitLongPositions.Text = ml_string(73, "Do not limit long positions")
        Me.CheckBoxDoNotLimitShortPositions.Text = ml_string(71, "Do not limit short positions")
        Me.CheckBoxOneDayDelay.Text = ml_string(4, "One day delay")
        Me.CheckBoxShowAverageWinLoss.Text = ml_string(84, "Show Average Profit/Loss")
        Me.CheckBoxShowNetProfit.Text = ml_string(88, "Show Net Profit")
        Me.CheckBoxShowNumberOfLosingTrades.Text = ml_string(85, "Show number of Losing Trades")
        Me.CheckBoxShowNumberOfWinningTrades.Text = ml_string(86, "Show number of Winning Trades")
        Me.CheckBoxShowStrategyName.Text = ml_string(89, "Show strategy name")
        Me.CheckBoxShowTotalNumberOfTrades.Text = ml_string(87, "Show total number of Trades")
        Me.CheckBoxShowZoomSortWindow.Text = ml_string(90, "Show zoom and sort window")
        Me.CheckBoxTrackEquity.Text = ml_string(82, "Track equity")
        Me.GroupBoxCapitalAndCommissions.Text = ml_string(75, "Capital and commissions")
        Me.GroupBoxChart.Text = ml_string(91, "Chart")
        Me.GroupBoxDefaultTradePrice.Text = ml_string(3, "Default trade price")
        Me.GroupBoxPositions.Text = ml_string(70, "Positions")
        Me.GroupBoxShowHide.Text = ml_string(83, "Show/Hide")
        Me.GroupBoxView.Text = ml_string(94, "View")
        Me.LabelAdjClose.Text = ml_string(99, """Adj.Close"" column header:")
        Me.LabelBuy.Text = ml_string(7, "Buy")
        Me.LabelClose.Text = ml_string(102, """Close"" column header:")
        Me.LabelCommissions.Text = ml_string(77, "Commissions")
        Me.LabelDate.Text = ml_string(98, """Date"" column header:")
        Me.LabelHigh.Text = ml_string(104, """High"" column header:")
        Me.LabelInitialCapital.Text = ml_string(80, "Initial capital")
        Me.LabelLow.Text = ml_string(103, """Low"" column header:")
        Me.LabelOpen.Text = ml_string(105, """Open"" column header:")
        Me.LabelOpenInt.Text = ml_string(100, """Open Interest"" column header:")
        Me.LabelPalette.Text = ml_string(92, "Palette")
        Me.LabelSell.Text = ml_string(8, "Sell")
        Me.LabelType.Text = ml_string(93, "Type")
        Me.LabelVolume.Text = ml_string(101, """Volume"" column header:")
        Me.LabelZoom.Text = ml_string(95, "Zoom")
        Me.TabPage1.Text = ml_string(2, "Testing")
        Me.TabPage2.Text = ml_string(5, "Report options")
        Me.TabPage3.Text = ml_string(6, "Report view")
        Me.TabPage4.Text = ml_string(97, "Headers")
    End Sub

#End Region

#Region "Propoerties"

    ''' <summary>
    ''' Read only by LoadFields, which runs on Shown, so a value set after the form is shown affects
    ''' only a later LoadFields call, such as a restore of defaults.
    ''' </summary>
    Public Property ParameretShowTabForm As backEnum.IndexShowSettingsForm = backEnum.IndexShowSettingsForm.IndexAll

#End Region

#Region "CTOR"

    Public Sub New()

        InitializeComponent()

        ' Subscribes after InitializeComponent, so every control that ml_UpdateControls touches
        ' already exists when the event can fire.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, (AddressOf Me.ml_UpdateControls)

    End Sub

#End Region

#Region "Form_Shown"

    ''' <summary>
    ''' Fields load here rather than in the constructor, so the Size and Location saved in settings
    ''' replace the designer's values just as the form appears.
    ''' </summary>
    Private Sub SettingsForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        LoadFields()
    End Sub

#End Region

#Region "Load Fields"

    Private Sub LoadFields()

        ' When a value here changes a checkbox, its CheckedChanged handler runs at once. That is
        ' why the position limits set below can be overwritten before the enable calls and the
        ' restore lines that follow.
        With My.Settings
            Me.Size = .SettingsForm
            Me.Location = .SettingsPosition
            Me.CheckBoxOneDayDelay.Checked = .CheckBoxOneDayDelay
            ' The trade-price list and the saved index go together to LoadComboBox.
            ' SaveAppSettings writes the SelectedIndex back, so list order and saved index have to
            ' stay in step.
            BacktestingXLManager.LoadComboBox(Me.ComboBoxBuy, BacktestingXLManager.ArrayTradePrice, .BuyIndex)
            BacktestingXLManager.LoadComboBox(Me.ComboBoxSell, BacktestingXLManager.ArrayTradePrice, .SellIndex)
            ' CStr formats the decimal with the current culture, and SaveAppSettings parses it
            ' back with CDec in the same culture.
            Me.TextBoxCommissions.Text = CStr(.TextBoxCommissions)
            Me.RadioButtonPrice.Checked = .RadioButtonPrice
            Me.RadioButtonPercent.Checked = .RadioButtonPercent
            Me.TextBoxInitialCapital.Text = CStr(.TextBoxInitialCapital)
            Me.CheckBoxTrackEquity.Checked = .CheckBoxTrackEquity
            Me.CheckBoxLongs.Checked = .CheckBoxLongs
            Me.CheckBoxShorts.Checked = .CheckBoxShorts
            Me.CheckBoxDoNotLimitLongPositions.Checked = .CheckBoxDoNotLimitLongPositions
            Me.CheckBoxDoNotLimitShortPositions.Checked = .CheckBoxDoNotLimitShortPositions
            Me.NumericUpDownDoNotLimitLongPositions.Value = .NumericUpDownDoNotLimitLongPositions
            Me.NumericUpDownDoNotLimitShortPositions.Value = .NumericUpDownDoNotLimitShortPositions
            Me.CheckBoxShowZoomSortWindow.Checked = .CheckBoxShowZoomSortWindow
            Me.CheckBoxShowStrategyName.Checked = .CheckBoxShowStrategyName
            Me.CheckBoxShowNetProfit.Checked = .CheckBoxShowNetProfit
            Me.CheckBoxShowTotalNumberOfTrades.Checked = .CheckBoxShowTotalNumberOfTrades
            Me.CheckBoxShowNumberOfWinningTrades.Checked = .CheckBoxShowNumberOfWinningTrades
            Me.CheckBoxShowNumberOfLosingTrades.Checked = .CheckBoxShowNumberOfLosingTrades
            Me.CheckBoxShowAverageWinLoss.Checked = .CheckBoxShowAverageWinLoss
            Me.TextBoxDate.Text = .HeadersDate
            Me.TextBoxOpen.Text = .HeadersOpen
            Me.TextBoxHigh.Text = .HeadersHigh
            Me.TextBoxLow.Text = .HeadersLow
            Me.TextBoxClose.Text = .HeadersClose
            Me.TextBoxVolume.Text = .HeadersVolume
            Me.TextBoxOpenInt.Text = .HeadersOpenInterest
            Me.TextBoxAdjClose.Text = .HeadersAdjClose
            Me.NumericUpDownZoom.Value = .Zoom
            BacktestingXLManager.LoadComboBox(Me.ComboBoxType, BacktestingXLManager.ArrayChartType, .ChartTypeSellIndex)
            BacktestingXLManager.LoadComboBox(Me.ComboBoxPalette, BacktestingXLManager.ArrayChartPalette, .ChartPaletteSellIndex)
        End With

        'Enable/Disable controls
        EnableShortsPozitions()
        EnableNumericUpDownDoNotLimitShortsPositions()
        ' Each NumericUpDown enable call runs after its positions call and leaves the limit control
        ' enabled only for a side that is on with its do-not-limit box unticked. It also sets Value to 1 or
        ' MaxLimitPositions, so a limit saved with the box unticked is put back after it.
        EnableLongsPozitions()
        EnableNumericUpDownDoNotLimitLongPositions()
        ' Example: a saved long limit of 50 with its box unticked is left at 1 by the enable call
        ' above, and this line sets it back to 50. With the box ticked, the value stays at 9999.
        If Not Me.CheckBoxDoNotLimitLongPositions.Checked Then Me.NumericUpDownDoNotLimitLongPositions.Value = My.Settings.NumericUpDownDoNotLimitLongPositions
        If Not Me.CheckBoxDoNotLimitShortPositions.Checked Then Me.NumericUpDownDoNotLimitShortPositions.Value = My.Settings.NumericUpDownDoNotLimitShortPositions

        ' Set Tab to display
        Select Case ParameretShowTabForm
            ' IndexAll removes only the report options tab, and IndexTesting leaves only the
            ' Testing tab. Any other value falls through both cases, and every tab stays.
            Case backEnum.IndexShowSettingsForm.IndexAll ' Remove report options Tab 
                Me.TabControl1.TabPages.Remove(TabPage2)
            Case backEnum.IndexShowSettingsForm.IndexTesting
                Me.TabControl1.TabPages.Remove(TabPage2)
                Me.TabControl1.TabPages.Remove(TabPage3)
                Me.TabControl1.TabPages.Remove(TabPage4)
        End Select

    End Sub

#End Region

#Region "Save Application Settings"

    Private Sub SaveAppSettings()

        With My.Settings

            ' Form location
            .SettingsForm = Size
            .SettingsPosition = Location

            'Default trade price
            .CheckBoxOneDayDelay = Me.CheckBoxOneDayDelay.Checked
            ' SelectedIndex is -1 when nothing is selected, and that value is saved unchanged.
            .BuyIndex = Me.ComboBoxBuy.SelectedIndex
            .SellIndex = Me.ComboBoxSell.SelectedIndex

            'Capital and commissions
            .TextBoxCommissions = CDec(Me.TextBoxCommissions.Text)
            .RadioButtonPrice = Me.RadioButtonPrice.Checked
            .RadioButtonPercent = Me.RadioButtonPercent.Checked
            .TextBoxInitialCapital = CDec(Me.TextBoxInitialCapital.Text)
            .CheckBoxTrackEquity = Me.CheckBoxTrackEquity.Checked

            ' Positions
            .CheckBoxLongs = Me.CheckBoxLongs.Checked
            .CheckBoxShorts = Me.CheckBoxShorts.Checked
            .CheckBoxDoNotLimitLongPositions = Me.CheckBoxDoNotLimitLongPositions.Checked
            .CheckBoxDoNotLimitShortPositions = Me.CheckBoxDoNotLimitShortPositions.Checked
            ' A ticked do-not-limit box keeps the control at MaxLimitPositions, so 9999 is what
            ' gets saved for that side.
            .NumericUpDownDoNotLimitLongPositions = CInt(Me.NumericUpDownDoNotLimitLongPositions.Value)
            .NumericUpDownDoNotLimitShortPositions = CInt(Me.NumericUpDownDoNotLimitShortPositions.Value)

            ' Report Options
            .CheckBoxShowZoomSortWindow = Me.CheckBoxShowZoomSortWindow.Checked
            .CheckBoxShowStrategyName = Me.CheckBoxShowStrategyName.Checked
            .CheckBoxShowNetProfit = Me.CheckBoxShowNetProfit.Checked
            .CheckBoxShowTotalNumberOfTrades = Me.CheckBoxShowTotalNumberOfTrades.Checked
            .CheckBoxShowNumberOfWinningTrades = Me.CheckBoxShowNumberOfWinningTrades.Checked
            .CheckBoxShowNumberOfLosingTrades = Me.CheckBoxShowNumberOfLosingTrades.Checked
            .CheckBoxShowAverageWinLoss = Me.CheckBoxShowAverageWinLoss.Checked

            ' Report View Headers
            .HeadersDate = Me.TextBoxDate.Text
            .HeadersOpen = Me.TextBoxOpen.Text
            .HeadersHigh = Me.TextBoxHigh.Text
            .HeadersLow = Me.TextBoxLow.Text
            .HeadersClose = Me.TextBoxClose.Text
            .HeadersVolume = Me.TextBoxVolume.Text
            .HeadersOpenInterest = Me.TextBoxOpenInt.Text
            .HeadersAdjClose = Me.TextBoxAdjClose.Text

            ' Report likeness
            .Zoom = CInt(Me.NumericUpDownZoom.Value)
            .ChartTypeSellIndex = Me.ComboBoxType.SelectedIndex
            .ChartPaletteSellIndex = Me.ComboBoxPalette.SelectedIndex

            ' Until Save runs, the assignments above change only the in-memory settings; Save
            ' persists them for later sessions.
            .Save()
        End With

    End Sub

#End Region

#Region "Form Controls"

    ''' <summary>
    ''' The checks run in this order and stop at the first failure, so only one field is flagged per
    ''' click and its tab is selected. Example: an empty Date header and non-numeric commissions
    ''' flag only Date and show the Headers tab. The dialog saves and closes only when all ten
    ''' checks pass.
    ''' </summary>
    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click

        If Not CheckTextBox(Me.TextBoxDate, Me.LabelDate) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxOpen, Me.LabelOpen) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxHigh, Me.LabelHigh) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxLow, Me.LabelLow) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxClose, Me.LabelClose) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxVolume, Me.LabelVolume) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxOpenInt, Me.LabelOpenInt) Then
            Exit Sub
        End If
        If Not CheckTextBox(Me.TextBoxAdjClose, Me.LabelAdjClose) Then
            Exit Sub
        End If
        If Not CheckNumberBox(Me.TextBoxCommissions, Me.LabelCommissions) Then
            Exit Sub
        End If
        If Not CheckNumberBox(Me.TextBoxInitialCapital, Me.LabelInitialCapital) Then
            Exit Sub
        End If

        SaveAppSettings()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only an empty header fails, since String.IsNullOrEmpty lets text of spaces through. The
    ''' error text is BacktestingXLManager.TextErrorField with "TEXTREPLICATE" replaced by the label
    ''' caption, for example the caption for the "Date" column header. A passing box has its error
    ''' cleared with an empty string.
    ''' </summary>
    Private Function CheckTextBox(ByRef FieldTextBox As TextBox, ByRef FieldLabel As Label) As Boolean

        Dim result As Boolean = False

        If String.IsNullOrEmpty(FieldTextBox.Text) Then
            Me.TabControl1.SelectedTab = TabPage4
            Me.ErrorProvider.SetError(FieldTextBox, Replace(BacktestingXLManager.TextErrorField, "TEXTREPLICATE", FieldLabel.Text))
        Else
            Me.ErrorProvider.SetError(FieldTextBox, String.Empty)
            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' Commissions and initial capital are saved as numbers: an empty or non-numeric box shows
    ''' the field's error on the first tab and blocks the save.
    ''' </summary>
    Private Function CheckNumberBox(ByRef FieldTextBox As TextBox, ByRef FieldLabel As Label) As Boolean
        If IsNumeric(FieldTextBox.Text) Then
            Me.ErrorProvider.SetError(FieldTextBox, String.Empty)
            Return True
        End If
        Me.TabControl1.SelectedTab = TabPage1
        Me.ErrorProvider.SetError(FieldTextBox, Replace(BacktestingXLManager.TextErrorField, "TEXTREPLICATE", FieldLabel.Text))
        Return False
    End Function

    Private Sub btnRestoreDefaultSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreDefaultSettings.Click
        RestoreDefaultSettings()
    End Sub

    Private Sub RestoreDefaultSettings()
        ' Only Yes resets. No leaves both the settings and the controls as they are.
        Dim answer = MsgBox(ml_string(163, "Do you want to restore all your current settings to default?"), MsgBoxStyle.YesNo, "BacktestingXL Pro")
        If answer = MsgBoxResult.Yes Then
            ' After Reset, LoadFields repaints every control from the default values, including
            ' the form's size and location and the enable states.
            My.Settings.Reset()
            LoadFields()
        End If
    End Sub

    Private Sub CheckBoxTrackEquity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxTrackEquity.CheckedChanged
        EnableGroupBoxCapitalAndCommissions()
    End Sub

    ''' <summary>
    ''' The checkbox itself stays enabled, and only its inputs follow it. Disabled boxes still go
    ''' through CheckNumberBox on save, so they must hold a number either way.
    ''' </summary>
    Private Sub EnableGroupBoxCapitalAndCommissions()
        Dim BooleanValue As Boolean = Me.CheckBoxTrackEquity.Checked
        Me.TextBoxInitialCapital.Enabled = BooleanValue
        Me.RadioButtonPercent.Enabled = BooleanValue
        Me.RadioButtonPrice.Enabled = BooleanValue
        Me.TextBoxCommissions.Enabled = BooleanValue
    End Sub

    ''' <summary>
    ''' The two calls must run in this order. The second can disable the limit that the first has
    ''' just enabled when the do-not-limit box is ticked.
    ''' </summary>
    Private Sub CheckBoxLongs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxLongs.CheckedChanged
        EnableLongsPozitions()
        EnableNumericUpDownDoNotLimitLongPositions()
    End Sub

    ''' <summary>
    ''' Enables the limit unconditionally while longs are on.
    ''' EnableNumericUpDownDoNotLimitLongPositions, which always runs after it, then decides the
    ''' limit's final state.
    ''' </summary>
    Private Sub EnableLongsPozitions()
        Dim BooleanValue As Boolean = Me.CheckBoxLongs.Checked
        Me.CheckBoxDoNotLimitLongPositions.Enabled = BooleanValue
        Me.NumericUpDownDoNotLimitLongPositions.Enabled = BooleanValue
    End Sub

    Private Sub CheckBoxShorts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxShorts.CheckedChanged
        EnableShortsPozitions()
        EnableNumericUpDownDoNotLimitShortsPositions()
    End Sub

    ''' <summary>
    ''' This mirrors EnableLongsPozitions for shorts, and
    ''' EnableNumericUpDownDoNotLimitShortsPositions must follow it for the same reason.
    ''' </summary>
    Private Sub EnableShortsPozitions()
        Dim BooleanValue As Boolean = Me.CheckBoxShorts.Checked
        Me.CheckBoxDoNotLimitShortPositions.Enabled = BooleanValue
        Me.NumericUpDownDoNotLimitShortPositions.Enabled = BooleanValue
    End Sub

    Private Sub CheckBoxDoNotLimitLongPositions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDoNotLimitLongPositions.CheckedChanged
        EnableNumericUpDownDoNotLimitLongPositions()
    End Sub

    ''' <summary>
    ''' Example: with the box unticked, a limit of 20 becomes 1, so any change to the box discards
    ''' the number the user typed. A ticked box pins the value at MaxLimitPositions and disables the
    ''' control.
    ''' </summary>
    Private Sub EnableNumericUpDownDoNotLimitLongPositions()
        With NumericUpDownDoNotLimitLongPositions
            If Not Me.CheckBoxDoNotLimitLongPositions.Checked Then
                ' 1 is the control's Minimum, the smallest limit that can be entered. The limit
                ' stays disabled while longs are off.
                .Value = 1
                .Enabled = Me.CheckBoxLongs.Checked
            Else
                .Value = MaxLimitPositions
                .Enabled = False
            End If
        End With
    End Sub

    Private Sub CheckBoxDoNotLimitShortPositions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDoNotLimitShortPositions.CheckedChanged
        EnableNumericUpDownDoNotLimitShortsPositions()
    End Sub

    ''' <summary>
    ''' This follows the same rules as the long-side routine: unticked gives a value of 1, enabled
    ''' only while shorts are on; ticked gives MaxLimitPositions, disabled.
    ''' </summary>
    Private Sub EnableNumericUpDownDoNotLimitShortsPositions()
        With NumericUpDownDoNotLimitShortPositions
            If Not Me.CheckBoxDoNotLimitShortPositions.Checked Then
                .Value = 1
                .Enabled = Me.CheckBoxShorts.Checked
            Else
                .Value = MaxLimitPositions
                .Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clears a header box's error icon as soon as its text changes. The commissions and initial
    ''' capital boxes are not in this list, so their errors remain until a Save click passes them.
    ''' </summary>
    Private Sub My_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxOpen.TextChanged, TextBoxHigh.TextChanged, _
         TextBoxLow.TextChanged, TextBoxClose.TextChanged, TextBoxVolume.TextChanged, TextBoxOpenInt.TextChanged, TextBoxDate.TextChanged, _
          TextBoxAdjClose.TextChanged
        Me.ErrorProvider.SetError(CType(sender, Control), String.Empty)
    End Sub

    ''' <summary>
    ''' Closes without calling SaveAppSettings, so edits made in the controls are not written to
    ''' settings.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

#End Region

End Class
