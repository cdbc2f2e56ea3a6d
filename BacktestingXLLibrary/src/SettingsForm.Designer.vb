<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBoxPositions = New System.Windows.Forms.GroupBox()
        Me.NumericUpDownDoNotLimitShortPositions = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxDoNotLimitShortPositions = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShorts = New System.Windows.Forms.CheckBox()
        Me.NumericUpDownDoNotLimitLongPositions = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxDoNotLimitLongPositions = New System.Windows.Forms.CheckBox()
        Me.CheckBoxLongs = New System.Windows.Forms.CheckBox()
        Me.GroupBoxCapitalAndCommissions = New System.Windows.Forms.GroupBox()
        Me.TextBoxCommissions = New System.Windows.Forms.TextBox()
        Me.LabelCommissions = New System.Windows.Forms.Label()
        Me.RadioButtonPercent = New System.Windows.Forms.RadioButton()
        Me.RadioButtonPrice = New System.Windows.Forms.RadioButton()
        Me.LabelInitialCapital = New System.Windows.Forms.Label()
        Me.TextBoxInitialCapital = New System.Windows.Forms.TextBox()
        Me.CheckBoxTrackEquity = New System.Windows.Forms.CheckBox()
        Me.GroupBoxDefaultTradePrice = New System.Windows.Forms.GroupBox()
        Me.LabelSell = New System.Windows.Forms.Label()
        Me.ComboBoxSell = New System.Windows.Forms.ComboBox()
        Me.LabelBuy = New System.Windows.Forms.Label()
        Me.ComboBoxBuy = New System.Windows.Forms.ComboBox()
        Me.CheckBoxOneDayDelay = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBoxShowHide = New System.Windows.Forms.GroupBox()
        Me.CheckBoxShowAverageWinLoss = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowNumberOfLosingTrades = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowNumberOfWinningTrades = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowTotalNumberOfTrades = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowNetProfit = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowStrategyName = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowZoomSortWindow = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBoxChart = New System.Windows.Forms.GroupBox()
        Me.ComboBoxPalette = New System.Windows.Forms.ComboBox()
        Me.LabelPalette = New System.Windows.Forms.Label()
        Me.ComboBoxType = New System.Windows.Forms.ComboBox()
        Me.LabelType = New System.Windows.Forms.Label()
        Me.GroupBoxView = New System.Windows.Forms.GroupBox()
        Me.NumericUpDownZoom = New System.Windows.Forms.NumericUpDown()
        Me.LabelZoom = New System.Windows.Forms.Label()
        Me.btnRestoreDefaultSettings = New System.Windows.Forms.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.SplitContainerHeaders = New System.Windows.Forms.SplitContainer()
        Me.PanelLabel = New System.Windows.Forms.Panel()
        Me.LabelDate = New System.Windows.Forms.Label()
        Me.LabelAdjClose = New System.Windows.Forms.Label()
        Me.LabelOpenInt = New System.Windows.Forms.Label()
        Me.LabelVolume = New System.Windows.Forms.Label()
        Me.LabelClose = New System.Windows.Forms.Label()
        Me.LabelLow = New System.Windows.Forms.Label()
        Me.LabelHigh = New System.Windows.Forms.Label()
        Me.LabelOpen = New System.Windows.Forms.Label()
        Me.PanelText = New System.Windows.Forms.Panel()
        Me.TextBoxDate = New System.Windows.Forms.TextBox()
        Me.TextBoxAdjClose = New System.Windows.Forms.TextBox()
        Me.TextBoxVolume = New System.Windows.Forms.TextBox()
        Me.TextBoxOpenInt = New System.Windows.Forms.TextBox()
        Me.TextBoxClose = New System.Windows.Forms.TextBox()
        Me.TextBoxLow = New System.Windows.Forms.TextBox()
        Me.TextBoxHigh = New System.Windows.Forms.TextBox()
        Me.TextBoxOpen = New System.Windows.Forms.TextBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBoxPositions.SuspendLayout()
        CType(Me.NumericUpDownDoNotLimitShortPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownDoNotLimitLongPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxCapitalAndCommissions.SuspendLayout()
        Me.GroupBoxDefaultTradePrice.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBoxShowHide.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBoxChart.SuspendLayout()
        Me.GroupBoxView.SuspendLayout()
        CType(Me.NumericUpDownZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        Me.SplitContainerHeaders.Panel1.SuspendLayout()
        Me.SplitContainerHeaders.Panel2.SuspendLayout()
        Me.SplitContainerHeaders.SuspendLayout()
        Me.PanelLabel.SuspendLayout()
        Me.PanelText.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBoxPositions)
        Me.TabPage1.Controls.Add(Me.GroupBoxCapitalAndCommissions)
        Me.TabPage1.Controls.Add(Me.GroupBoxDefaultTradePrice)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBoxPositions
        '
        Me.GroupBoxPositions.Controls.Add(Me.NumericUpDownDoNotLimitShortPositions)
        Me.GroupBoxPositions.Controls.Add(Me.CheckBoxDoNotLimitShortPositions)
        Me.GroupBoxPositions.Controls.Add(Me.CheckBoxShorts)
        Me.GroupBoxPositions.Controls.Add(Me.NumericUpDownDoNotLimitLongPositions)
        Me.GroupBoxPositions.Controls.Add(Me.CheckBoxDoNotLimitLongPositions)
        Me.GroupBoxPositions.Controls.Add(Me.CheckBoxLongs)
        resources.ApplyResources(Me.GroupBoxPositions, "GroupBoxPositions")
        Me.GroupBoxPositions.Name = "GroupBoxPositions"
        Me.GroupBoxPositions.TabStop = False
        '
        'NumericUpDownDoNotLimitShortPositions
        '
        resources.ApplyResources(Me.NumericUpDownDoNotLimitShortPositions, "NumericUpDownDoNotLimitShortPositions")
        Me.NumericUpDownDoNotLimitShortPositions.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NumericUpDownDoNotLimitShortPositions.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownDoNotLimitShortPositions.Name = "NumericUpDownDoNotLimitShortPositions"
        Me.NumericUpDownDoNotLimitShortPositions.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CheckBoxDoNotLimitShortPositions
        '
        resources.ApplyResources(Me.CheckBoxDoNotLimitShortPositions, "CheckBoxDoNotLimitShortPositions")
        Me.CheckBoxDoNotLimitShortPositions.Name = "CheckBoxDoNotLimitShortPositions"
        Me.CheckBoxDoNotLimitShortPositions.UseVisualStyleBackColor = True
        '
        'CheckBoxShorts
        '
        resources.ApplyResources(Me.CheckBoxShorts, "CheckBoxShorts")
        Me.CheckBoxShorts.Checked = True
        Me.CheckBoxShorts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShorts.Name = "CheckBoxShorts"
        Me.CheckBoxShorts.UseVisualStyleBackColor = True
        '
        'NumericUpDownDoNotLimitLongPositions
        '
        resources.ApplyResources(Me.NumericUpDownDoNotLimitLongPositions, "NumericUpDownDoNotLimitLongPositions")
        Me.NumericUpDownDoNotLimitLongPositions.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NumericUpDownDoNotLimitLongPositions.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownDoNotLimitLongPositions.Name = "NumericUpDownDoNotLimitLongPositions"
        Me.NumericUpDownDoNotLimitLongPositions.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CheckBoxDoNotLimitLongPositions
        '
        resources.ApplyResources(Me.CheckBoxDoNotLimitLongPositions, "CheckBoxDoNotLimitLongPositions")
        Me.CheckBoxDoNotLimitLongPositions.Name = "CheckBoxDoNotLimitLongPositions"
        Me.CheckBoxDoNotLimitLongPositions.UseVisualStyleBackColor = True
        '
        'CheckBoxLongs
        '
        resources.ApplyResources(Me.CheckBoxLongs, "CheckBoxLongs")
        Me.CheckBoxLongs.Checked = True
        Me.CheckBoxLongs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxLongs.Name = "CheckBoxLongs"
        Me.CheckBoxLongs.UseVisualStyleBackColor = True
        '
        'GroupBoxCapitalAndCommissions
        '
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.TextBoxCommissions)
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.LabelCommissions)
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.RadioButtonPercent)
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.RadioButtonPrice)
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.LabelInitialCapital)
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.TextBoxInitialCapital)
        Me.GroupBoxCapitalAndCommissions.Controls.Add(Me.CheckBoxTrackEquity)
        resources.ApplyResources(Me.GroupBoxCapitalAndCommissions, "GroupBoxCapitalAndCommissions")
        Me.GroupBoxCapitalAndCommissions.Name = "GroupBoxCapitalAndCommissions"
        Me.GroupBoxCapitalAndCommissions.TabStop = False
        '
        'TextBoxCommissions
        '
        resources.ApplyResources(Me.TextBoxCommissions, "TextBoxCommissions")
        Me.TextBoxCommissions.Name = "TextBoxCommissions"
        '
        'LabelCommissions
        '
        resources.ApplyResources(Me.LabelCommissions, "LabelCommissions")
        Me.LabelCommissions.Name = "LabelCommissions"
        '
        'RadioButtonPercent
        '
        resources.ApplyResources(Me.RadioButtonPercent, "RadioButtonPercent")
        Me.RadioButtonPercent.Name = "RadioButtonPercent"
        Me.RadioButtonPercent.UseVisualStyleBackColor = True
        '
        'RadioButtonPrice
        '
        resources.ApplyResources(Me.RadioButtonPrice, "RadioButtonPrice")
        Me.RadioButtonPrice.Checked = True
        Me.RadioButtonPrice.Name = "RadioButtonPrice"
        Me.RadioButtonPrice.TabStop = True
        Me.RadioButtonPrice.UseVisualStyleBackColor = True
        '
        'LabelInitialCapital
        '
        resources.ApplyResources(Me.LabelInitialCapital, "LabelInitialCapital")
        Me.LabelInitialCapital.Name = "LabelInitialCapital"
        '
        'TextBoxInitialCapital
        '
        resources.ApplyResources(Me.TextBoxInitialCapital, "TextBoxInitialCapital")
        Me.TextBoxInitialCapital.Name = "TextBoxInitialCapital"
        '
        'CheckBoxTrackEquity
        '
        resources.ApplyResources(Me.CheckBoxTrackEquity, "CheckBoxTrackEquity")
        Me.CheckBoxTrackEquity.Checked = True
        Me.CheckBoxTrackEquity.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxTrackEquity.Name = "CheckBoxTrackEquity"
        Me.CheckBoxTrackEquity.UseVisualStyleBackColor = True
        '
        'GroupBoxDefaultTradePrice
        '
        Me.GroupBoxDefaultTradePrice.Controls.Add(Me.LabelSell)
        Me.GroupBoxDefaultTradePrice.Controls.Add(Me.ComboBoxSell)
        Me.GroupBoxDefaultTradePrice.Controls.Add(Me.LabelBuy)
        Me.GroupBoxDefaultTradePrice.Controls.Add(Me.ComboBoxBuy)
        Me.GroupBoxDefaultTradePrice.Controls.Add(Me.CheckBoxOneDayDelay)
        resources.ApplyResources(Me.GroupBoxDefaultTradePrice, "GroupBoxDefaultTradePrice")
        Me.GroupBoxDefaultTradePrice.Name = "GroupBoxDefaultTradePrice"
        Me.GroupBoxDefaultTradePrice.TabStop = False
        '
        'LabelSell
        '
        resources.ApplyResources(Me.LabelSell, "LabelSell")
        Me.LabelSell.Name = "LabelSell"
        '
        'ComboBoxSell
        '
        Me.ComboBoxSell.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxSell, "ComboBoxSell")
        Me.ComboBoxSell.Name = "ComboBoxSell"
        '
        'LabelBuy
        '
        resources.ApplyResources(Me.LabelBuy, "LabelBuy")
        Me.LabelBuy.Name = "LabelBuy"
        '
        'ComboBoxBuy
        '
        Me.ComboBoxBuy.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxBuy, "ComboBoxBuy")
        Me.ComboBoxBuy.Name = "ComboBoxBuy"
        '
        'CheckBoxOneDayDelay
        '
        resources.ApplyResources(Me.CheckBoxOneDayDelay, "CheckBoxOneDayDelay")
        Me.CheckBoxOneDayDelay.Checked = True
        Me.CheckBoxOneDayDelay.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxOneDayDelay.Name = "CheckBoxOneDayDelay"
        Me.CheckBoxOneDayDelay.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBoxShowHide)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBoxShowHide
        '
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowAverageWinLoss)
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowNumberOfLosingTrades)
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowNumberOfWinningTrades)
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowTotalNumberOfTrades)
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowNetProfit)
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowStrategyName)
        Me.GroupBoxShowHide.Controls.Add(Me.CheckBoxShowZoomSortWindow)
        resources.ApplyResources(Me.GroupBoxShowHide, "GroupBoxShowHide")
        Me.GroupBoxShowHide.Name = "GroupBoxShowHide"
        Me.GroupBoxShowHide.TabStop = False
        '
        'CheckBoxShowAverageWinLoss
        '
        resources.ApplyResources(Me.CheckBoxShowAverageWinLoss, "CheckBoxShowAverageWinLoss")
        Me.CheckBoxShowAverageWinLoss.Checked = True
        Me.CheckBoxShowAverageWinLoss.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowAverageWinLoss.Name = "CheckBoxShowAverageWinLoss"
        Me.CheckBoxShowAverageWinLoss.UseVisualStyleBackColor = True
        '
        'CheckBoxShowNumberOfLosingTrades
        '
        resources.ApplyResources(Me.CheckBoxShowNumberOfLosingTrades, "CheckBoxShowNumberOfLosingTrades")
        Me.CheckBoxShowNumberOfLosingTrades.Checked = True
        Me.CheckBoxShowNumberOfLosingTrades.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowNumberOfLosingTrades.Name = "CheckBoxShowNumberOfLosingTrades"
        Me.CheckBoxShowNumberOfLosingTrades.UseVisualStyleBackColor = True
        '
        'CheckBoxShowNumberOfWinningTrades
        '
        resources.ApplyResources(Me.CheckBoxShowNumberOfWinningTrades, "CheckBoxShowNumberOfWinningTrades")
        Me.CheckBoxShowNumberOfWinningTrades.Checked = True
        Me.CheckBoxShowNumberOfWinningTrades.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowNumberOfWinningTrades.Name = "CheckBoxShowNumberOfWinningTrades"
        Me.CheckBoxShowNumberOfWinningTrades.UseVisualStyleBackColor = True
        '
        'CheckBoxShowTotalNumberOfTrades
        '
        resources.ApplyResources(Me.CheckBoxShowTotalNumberOfTrades, "CheckBoxShowTotalNumberOfTrades")
        Me.CheckBoxShowTotalNumberOfTrades.Checked = True
        Me.CheckBoxShowTotalNumberOfTrades.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowTotalNumberOfTrades.Name = "CheckBoxShowTotalNumberOfTrades"
        Me.CheckBoxShowTotalNumberOfTrades.UseVisualStyleBackColor = True
        '
        'CheckBoxShowNetProfit
        '
        resources.ApplyResources(Me.CheckBoxShowNetProfit, "CheckBoxShowNetProfit")
        Me.CheckBoxShowNetProfit.Checked = True
        Me.CheckBoxShowNetProfit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowNetProfit.Name = "CheckBoxShowNetProfit"
        Me.CheckBoxShowNetProfit.UseVisualStyleBackColor = True
        '
        'CheckBoxShowStrategyName
        '
        resources.ApplyResources(Me.CheckBoxShowStrategyName, "CheckBoxShowStrategyName")
        Me.CheckBoxShowStrategyName.Checked = True
        Me.CheckBoxShowStrategyName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowStrategyName.Name = "CheckBoxShowStrategyName"
        Me.CheckBoxShowStrategyName.UseVisualStyleBackColor = True
        '
        'CheckBoxShowZoomSortWindow
        '
        resources.ApplyResources(Me.CheckBoxShowZoomSortWindow, "CheckBoxShowZoomSortWindow")
        Me.CheckBoxShowZoomSortWindow.Checked = True
        Me.CheckBoxShowZoomSortWindow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxShowZoomSortWindow.Name = "CheckBoxShowZoomSortWindow"
        Me.CheckBoxShowZoomSortWindow.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBoxChart)
        Me.TabPage3.Controls.Add(Me.GroupBoxView)
        Me.TabPage3.Controls.Add(Me.btnRestoreDefaultSettings)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBoxChart
        '
        Me.GroupBoxChart.Controls.Add(Me.ComboBoxPalette)
        Me.GroupBoxChart.Controls.Add(Me.LabelPalette)
        Me.GroupBoxChart.Controls.Add(Me.ComboBoxType)
        Me.GroupBoxChart.Controls.Add(Me.LabelType)
        resources.ApplyResources(Me.GroupBoxChart, "GroupBoxChart")
        Me.GroupBoxChart.Name = "GroupBoxChart"
        Me.GroupBoxChart.TabStop = False
        '
        'ComboBoxPalette
        '
        Me.ComboBoxPalette.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPalette.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxPalette, "ComboBoxPalette")
        Me.ComboBoxPalette.Name = "ComboBoxPalette"
        '
        'LabelPalette
        '
        resources.ApplyResources(Me.LabelPalette, "LabelPalette")
        Me.LabelPalette.Name = "LabelPalette"
        '
        'ComboBoxType
        '
        Me.ComboBoxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxType.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxType, "ComboBoxType")
        Me.ComboBoxType.Name = "ComboBoxType"
        '
        'LabelType
        '
        resources.ApplyResources(Me.LabelType, "LabelType")
        Me.LabelType.Name = "LabelType"
        '
        'GroupBoxView
        '
        Me.GroupBoxView.Controls.Add(Me.NumericUpDownZoom)
        Me.GroupBoxView.Controls.Add(Me.LabelZoom)
        resources.ApplyResources(Me.GroupBoxView, "GroupBoxView")
        Me.GroupBoxView.Name = "GroupBoxView"
        Me.GroupBoxView.TabStop = False
        '
        'NumericUpDownZoom
        '
        resources.ApplyResources(Me.NumericUpDownZoom, "NumericUpDownZoom")
        Me.NumericUpDownZoom.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NumericUpDownZoom.Minimum = New Decimal(New Integer() {40, 0, 0, 0})
        Me.NumericUpDownZoom.Name = "NumericUpDownZoom"
        Me.NumericUpDownZoom.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'LabelZoom
        '
        resources.ApplyResources(Me.LabelZoom, "LabelZoom")
        Me.LabelZoom.Name = "LabelZoom"
        '
        'btnRestoreDefaultSettings
        '
        resources.ApplyResources(Me.btnRestoreDefaultSettings, "btnRestoreDefaultSettings")
        Me.btnRestoreDefaultSettings.Name = "btnRestoreDefaultSettings"
        Me.btnRestoreDefaultSettings.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.SplitContainerHeaders)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'SplitContainerHeaders
        '
        resources.ApplyResources(Me.SplitContainerHeaders, "SplitContainerHeaders")
        Me.SplitContainerHeaders.Name = "SplitContainerHeaders"
        '
        'SplitContainerHeaders.Panel1
        '
        Me.SplitContainerHeaders.Panel1.Controls.Add(Me.PanelLabel)
        '
        'SplitContainerHeaders.Panel2
        '
        Me.SplitContainerHeaders.Panel2.Controls.Add(Me.PanelText)
        '
        'PanelLabel
        '
        Me.PanelLabel.Controls.Add(Me.LabelDate)
        Me.PanelLabel.Controls.Add(Me.LabelAdjClose)
        Me.PanelLabel.Controls.Add(Me.LabelOpenInt)
        Me.PanelLabel.Controls.Add(Me.LabelVolume)
        Me.PanelLabel.Controls.Add(Me.LabelClose)
        Me.PanelLabel.Controls.Add(Me.LabelLow)
        Me.PanelLabel.Controls.Add(Me.LabelHigh)
        Me.PanelLabel.Controls.Add(Me.LabelOpen)
        resources.ApplyResources(Me.PanelLabel, "PanelLabel")
        Me.PanelLabel.Name = "PanelLabel"
        '
        'LabelDate
        '
        resources.ApplyResources(Me.LabelDate, "LabelDate")
        Me.LabelDate.Name = "LabelDate"
        '
        'LabelAdjClose
        '
        resources.ApplyResources(Me.LabelAdjClose, "LabelAdjClose")
        Me.LabelAdjClose.Name = "LabelAdjClose"
        '
        'LabelOpenInt
        '
        resources.ApplyResources(Me.LabelOpenInt, "LabelOpenInt")
        Me.LabelOpenInt.Name = "LabelOpenInt"
        '
        'LabelVolume
        '
        resources.ApplyResources(Me.LabelVolume, "LabelVolume")
        Me.LabelVolume.Name = "LabelVolume"
        '
        'LabelClose
        '
        resources.ApplyResources(Me.LabelClose, "LabelClose")
        Me.LabelClose.Name = "LabelClose"
        '
        'LabelLow
        '
        resources.ApplyResources(Me.LabelLow, "LabelLow")
        Me.LabelLow.Name = "LabelLow"
        '
        'LabelHigh
        '
        resources.ApplyResources(Me.LabelHigh, "LabelHigh")
        Me.LabelHigh.Name = "LabelHigh"
        '
        'LabelOpen
        '
        resources.ApplyResources(Me.LabelOpen, "LabelOpen")
        Me.LabelOpen.Name = "LabelOpen"
        '
        'PanelText
        '
        Me.PanelText.Controls.Add(Me.TextBoxDate)
        Me.PanelText.Controls.Add(Me.TextBoxAdjClose)
        Me.PanelText.Controls.Add(Me.TextBoxVolume)
        Me.PanelText.Controls.Add(Me.TextBoxOpenInt)
        Me.PanelText.Controls.Add(Me.TextBoxClose)
        Me.PanelText.Controls.Add(Me.TextBoxLow)
        Me.PanelText.Controls.Add(Me.TextBoxHigh)
        Me.PanelText.Controls.Add(Me.TextBoxOpen)
        resources.ApplyResources(Me.PanelText, "PanelText")
        Me.PanelText.Name = "PanelText"
        '
        'TextBoxDate
        '
        resources.ApplyResources(Me.TextBoxDate, "TextBoxDate")
        Me.TextBoxDate.Name = "TextBoxDate"
        '
        'TextBoxAdjClose
        '
        resources.ApplyResources(Me.TextBoxAdjClose, "TextBoxAdjClose")
        Me.TextBoxAdjClose.Name = "TextBoxAdjClose"
        '
        'TextBoxVolume
        '
        resources.ApplyResources(Me.TextBoxVolume, "TextBoxVolume")
        Me.TextBoxVolume.Name = "TextBoxVolume"
        '
        'TextBoxOpenInt
        '
        resources.ApplyResources(Me.TextBoxOpenInt, "TextBoxOpenInt")
        Me.TextBoxOpenInt.Name = "TextBoxOpenInt"
        '
        'TextBoxClose
        '
        resources.ApplyResources(Me.TextBoxClose, "TextBoxClose")
        Me.TextBoxClose.Name = "TextBoxClose"
        '
        'TextBoxLow
        '
        resources.ApplyResources(Me.TextBoxLow, "TextBoxLow")
        Me.TextBoxLow.Name = "TextBoxLow"
        '
        'TextBoxHigh
        '
        resources.ApplyResources(Me.TextBoxHigh, "TextBoxHigh")
        Me.TextBoxHigh.Name = "TextBoxHigh"
        '
        'TextBoxOpen
        '
        resources.ApplyResources(Me.TextBoxOpen, "TextBoxOpen")
        Me.TextBoxOpen.Name = "TextBoxOpen"
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        resources.ApplyResources(Me.ButtonSave, "ButtonSave")
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        resources.ApplyResources(Me.ErrorProvider, "ErrorProvider")
        '
        'SettingsForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.TabControl1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.ShowIcon = False
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBoxPositions.ResumeLayout(False)
        Me.GroupBoxPositions.PerformLayout()
        CType(Me.NumericUpDownDoNotLimitShortPositions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownDoNotLimitLongPositions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxCapitalAndCommissions.ResumeLayout(False)
        Me.GroupBoxCapitalAndCommissions.PerformLayout()
        Me.GroupBoxDefaultTradePrice.ResumeLayout(False)
        Me.GroupBoxDefaultTradePrice.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBoxShowHide.ResumeLayout(False)
        Me.GroupBoxShowHide.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBoxChart.ResumeLayout(False)
        Me.GroupBoxChart.PerformLayout()
        Me.GroupBoxView.ResumeLayout(False)
        Me.GroupBoxView.PerformLayout()
        CType(Me.NumericUpDownZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.SplitContainerHeaders.Panel1.ResumeLayout(False)
        Me.SplitContainerHeaders.Panel2.ResumeLayout(False)
        Me.SplitContainerHeaders.ResumeLayout(False)
        Me.PanelLabel.ResumeLayout(False)
        Me.PanelLabel.PerformLayout()
        Me.PanelText.ResumeLayout(False)
        Me.PanelText.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As Windows.Forms.TabControl
    Friend WithEvents TabPage1 As Windows.Forms.TabPage
    Friend WithEvents TabPage2 As Windows.Forms.TabPage
    Friend WithEvents GroupBoxDefaultTradePrice As Windows.Forms.GroupBox
    Friend WithEvents CheckBoxOneDayDelay As Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As Windows.Forms.TabPage
    Friend WithEvents LabelSell As Windows.Forms.Label
    Friend WithEvents ComboBoxSell As Windows.Forms.ComboBox
    Friend WithEvents LabelBuy As Windows.Forms.Label
    Friend WithEvents ComboBoxBuy As Windows.Forms.ComboBox
    Friend WithEvents GroupBoxPositions As Windows.Forms.GroupBox
    Friend WithEvents NumericUpDownDoNotLimitShortPositions As Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxDoNotLimitShortPositions As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShorts As Windows.Forms.CheckBox
    Friend WithEvents NumericUpDownDoNotLimitLongPositions As Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxDoNotLimitLongPositions As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLongs As Windows.Forms.CheckBox
    Friend WithEvents GroupBoxCapitalAndCommissions As Windows.Forms.GroupBox
    Friend WithEvents TextBoxCommissions As Windows.Forms.TextBox
    Friend WithEvents LabelCommissions As Windows.Forms.Label
    Friend WithEvents RadioButtonPercent As Windows.Forms.RadioButton
    Friend WithEvents RadioButtonPrice As Windows.Forms.RadioButton
    Friend WithEvents LabelInitialCapital As Windows.Forms.Label
    Friend WithEvents TextBoxInitialCapital As Windows.Forms.TextBox
    Friend WithEvents CheckBoxTrackEquity As Windows.Forms.CheckBox
    Friend WithEvents GroupBoxShowHide As Windows.Forms.GroupBox
    Friend WithEvents CheckBoxShowAverageWinLoss As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowNumberOfLosingTrades As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowNumberOfWinningTrades As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowTotalNumberOfTrades As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowNetProfit As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowStrategyName As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowZoomSortWindow As Windows.Forms.CheckBox
    Friend WithEvents ButtonCancel As Windows.Forms.Button
    Friend WithEvents ButtonSave As Windows.Forms.Button
    Friend WithEvents btnRestoreDefaultSettings As Windows.Forms.Button
    Friend WithEvents TabPage4 As Windows.Forms.TabPage
    Friend WithEvents SplitContainerHeaders As Windows.Forms.SplitContainer
    Friend WithEvents PanelLabel As Windows.Forms.Panel
    Friend WithEvents LabelAdjClose As Windows.Forms.Label
    Friend WithEvents LabelOpenInt As Windows.Forms.Label
    Friend WithEvents LabelVolume As Windows.Forms.Label
    Friend WithEvents LabelClose As Windows.Forms.Label
    Friend WithEvents LabelLow As Windows.Forms.Label
    Friend WithEvents LabelHigh As Windows.Forms.Label
    Friend WithEvents LabelOpen As Windows.Forms.Label
    Friend WithEvents PanelText As Windows.Forms.Panel
    Friend WithEvents TextBoxAdjClose As Windows.Forms.TextBox
    Friend WithEvents TextBoxVolume As Windows.Forms.TextBox
    Friend WithEvents TextBoxOpenInt As Windows.Forms.TextBox
    Friend WithEvents TextBoxClose As Windows.Forms.TextBox
    Friend WithEvents TextBoxLow As Windows.Forms.TextBox
    Friend WithEvents TextBoxHigh As Windows.Forms.TextBox
    Friend WithEvents TextBoxOpen As Windows.Forms.TextBox
    Friend WithEvents LabelDate As Windows.Forms.Label
    Friend WithEvents TextBoxDate As Windows.Forms.TextBox
    Friend WithEvents ErrorProvider As Windows.Forms.ErrorProvider
    Friend WithEvents GroupBoxChart As Windows.Forms.GroupBox
    Friend WithEvents ComboBoxPalette As Windows.Forms.ComboBox
    Friend WithEvents LabelPalette As Windows.Forms.Label
    Friend WithEvents ComboBoxType As Windows.Forms.ComboBox
    Friend WithEvents LabelType As Windows.Forms.Label
    Friend WithEvents GroupBoxView As Windows.Forms.GroupBox
    Friend WithEvents NumericUpDownZoom As Windows.Forms.NumericUpDown
    Friend WithEvents LabelZoom As Windows.Forms.Label
End Class
