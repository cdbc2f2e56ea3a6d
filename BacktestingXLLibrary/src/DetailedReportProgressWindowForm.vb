' Drives a detailed backtest report from a progress window by calling macros in an Excel add-in
' through Application.Run. When the form is shown, it turns off screen updating, runs StartProcess
' synchronously, turns updating back on and closes itself. StartProcess passes the strategy and
' data properties set by the caller, plus saved user settings, to the add-in. It then runs the
' strategy macro once per data row and builds the report sheets one at a time, while UpdateWindow
' shows progress. The Stop button only sets a flag that StartProcess checks between steps; this
' works because DoEvents lets the click be handled during the run.
Imports Microsoft.Office.Interop

Public Class DetailedReportProgressWindowForm
    ''' <summary>
    ''' Backed by locationValue, which is read only in the Shown handler, so it must be set before
    ''' the form is shown to take effect.
    ''' </summary>
    Public Property FormLocationValue As Point
        Get
            Return locationValue
        End Get
        Set(value As Point)
            locationValue = value
        End Set
    End Property
    Dim locationValue As Point

    ''' <summary>
    ''' Set by the Stop button and cleared on each Shown; StartProcess checks it between macro calls
    ''' and jumps to Continue1 when it is True.
    ''' </summary>
    Private Property stopProcess As Boolean
    ''' <summary>
    ''' Holds the number of data rows returned by the add-in and becomes the progress bar maximum.
    ''' </summary>
    Private CountProgresBar As Long = 0
    Private Property iProgresBar As Integer

    ''' <summary>
    ''' These identifiers are set by the caller before the form is shown; StartProcess passes them
    ''' to LoadSettingsForDetailedReport, and the book and code names also build the strategy macro
    ''' name run for each row.
    ''' </summary>
    Public Property StrategyCodeName As String
    Public Property StrategyBookName As String
    Public Property DataBookNameA As String
    Public Property DataSheetNameA As String
    Public Property DataStartCellA As String

    Public Property StrategyVBComponentName As String

    ''' <summary>
    ''' This handler runs during StartProcess only because the loop and UpdateWindow call DoEvents;
    ''' the stop takes effect at the next flag check, not in the middle of a macro.
    ''' </summary>
    Private Sub ButtonStop_Click(sender As Object, e As EventArgs) Handles ButtonStop.Click
        stopProcess = True
    End Sub

    Private Sub DetailedReportProgressWindowForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Applies the location supplied by the caller once the form is on screen.
        Me.Location = locationValue
        stopProcess = False
        ' Screen updating stays off for the whole run and is turned back on after StartProcess
        ' returns; the Boolean result is ignored here.
        MyExcelProperties.MyExcel.Application.ScreenUpdating = False
        StartProcess()
        MyExcelProperties.MyExcel.Application.ScreenUpdating = True
        ' The window lives for exactly one run and closes whether the run finished, stopped or
        ' failed.
        Me.Close()
    End Sub

    Sub New()
        InitializeComponent()
        ' Paired with the RemoveHandler in the Disposed handler, so the event source stops calling
        ' this form after it is disposed.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Function StartProcess() As Boolean

        Dim ProcessFinish As Boolean = False
        ' Workbook-qualified module prefixes for Application.Run; each call appends the macro
        ' name.
        Dim backtestingProcedures As String = "BacktestingXLpro.xlam!BacktestingProcedures."
        Dim reportWorkBookProcess As String = "BacktestingXLpro.xlam!ReportWorkBookProcess."

        Try

            ' Clears the add-in's state before any settings are loaded, so values from an earlier
            ' run do not carry over.
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "DetailedReportResetVariables")


            ' The properties are read once into locals, so every later macro call in this run gets
            ' these values even if a property is reassigned while DoEvents runs.
            Dim StrategyCodeNameForMacro As String = StrategyCodeName '// Code name code of the strategy - for .Run strategy
            Dim StrategyBookNameForMacro As String = StrategyBookName '// Book name of the strategy - for .Run strategy
            Dim DataBookNameAForMacro As String = DataBookNameA '// Variable data A - code name object data book
            Dim DataSheetNameAForMacro As String = DataSheetNameA '// Variable data A - name sheet excel (tab) for data with first element array in the sheet
            Dim DataStartCellAForMacro As String = DataStartCellA '// Variable data A - cell A1 - Start cell for array in the sheet
            Dim StrategyVBComponentNameForMacro As String = StrategyVBComponentName '// Name code in VBA module code (for macro .Run strategy)

            ' All saved settings are read before the first stop check, so a run stopped early has
            ' still read them.
            Dim Zoom As Integer = My.Settings.Zoom
            Dim ChartPaletteSellIndex As Integer = My.Settings.ChartPaletteSellIndex
            Dim ChartTypeSellIndex As Integer = My.Settings.ChartTypeSellIndex

            Dim CheckBoxShowZoomSortWindow As Boolean = My.Settings.CheckBoxShowZoomSortWindow
            Dim CheckBoxShowStrategyName As Boolean = My.Settings.CheckBoxShowStrategyName
            Dim CheckBoxShowNetProfit As Boolean = My.Settings.CheckBoxShowNetProfit
            Dim CheckBoxShowTotalNumberOfTrades As Boolean = My.Settings.CheckBoxShowTotalNumberOfTrades
            Dim CheckBoxShowNumberOfWinningTrades As Boolean = My.Settings.CheckBoxShowNumberOfWinningTrades
            Dim CheckBoxShowNumberOfLosingTrades As Boolean = My.Settings.CheckBoxShowNumberOfLosingTrades
            Dim CheckBoxShowAverageWinLoss As Boolean = My.Settings.CheckBoxShowAverageWinLoss

            ' The saved buy and sell settings are enum indices; NameHeaderPrice turns them into
            ' the header text the add-in receives.
            Dim BuyIndex As String = NameHeaderPrice(My.Settings.BuyIndex)
            Dim SellIndex As String = NameHeaderPrice(My.Settings.SellIndex)
            Dim TextBoxInitialCapital As Decimal = My.Settings.TextBoxInitialCapital
            Dim TextBoxCommissions As String = My.Settings.TextBoxCommissions
            ' Example: commissions "0.1" with RadioButtonPercent set becomes "0.1%"; otherwise the
            ' text is passed unchanged.
            If My.Settings.RadioButtonPercent Then TextBoxCommissions &= "%"

            Dim CheckBoxLongs As Boolean = My.Settings.CheckBoxLongs
            Dim CheckBoxShorts As Boolean = My.Settings.CheckBoxShorts
            Dim NumericUpDownDoNotLimitLongPositions As Integer = My.Settings.NumericUpDownDoNotLimitLongPositions
            Dim NumericUpDownDoNotLimitShortPositions As Integer = My.Settings.NumericUpDownDoNotLimitShortPositions

            Dim CheckBoxTrackEquity As Boolean = My.Settings.CheckBoxTrackEquity

            ' Each GoTo Continue1 skips all remaining steps but still reaches the
            ' EndReportWorkbook call after the Try block.
            If stopProcess Then GoTo Continue1

            ' Load Settings for Detailed Report
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "LoadSettingsForDetailedReport", StrategyCodeNameForMacro, StrategyBookNameForMacro, DataBookNameAForMacro, DataSheetNameAForMacro, DataStartCellAForMacro, StrategyVBComponentNameForMacro)

            If stopProcess Then GoTo Continue1
            ' Settings Parameter of the report
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "LoadSettingsParameterReport", Zoom, ChartPaletteSellIndex, ChartTypeSellIndex)
            If stopProcess Then GoTo Continue1
            ' Settings Parameter of the report - parameters to display report
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "LoadSettingsParameterShowReport", CheckBoxShowZoomSortWindow, CheckBoxShowStrategyName, CheckBoxShowNetProfit, CheckBoxShowTotalNumberOfTrades, CheckBoxShowNumberOfWinningTrades, CheckBoxShowNumberOfLosingTrades, CheckBoxShowAverageWinLoss)
            If stopProcess Then GoTo Continue1
            ' Settings Parameter of the testing - Parameters for the Backtest
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "LoadSettingsParameterTesting", BuyIndex, SellIndex, TextBoxInitialCapital, TextBoxCommissions, CheckBoxLongs, CheckBoxShorts, NumericUpDownDoNotLimitLongPositions, NumericUpDownDoNotLimitShortPositions, CheckBoxTrackEquity)

            If stopProcess Then GoTo Continue1

            ' Load Settings for last Detailed Report
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "LoadSettings")

            If stopProcess Then GoTo Continue1

            'Load Data to the excel sheet
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "LoadData")

            If stopProcess Then GoTo Continue1

            Dim ErrFinal As String
            ' A non-empty message from the add-in means loading failed; it is shown and the run is
            ' abandoned.
            ErrFinal = MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "ReadErrorMessageBacktesting")
            If Len(ErrFinal) > 0 Then
                MsgBox(ErrFinal, vbCritical, "BacktestingXL Pro")
                GoTo Continue1
            End If


            If stopProcess Then GoTo Continue1

            '''''''''''''''''''''''''''''''''''''''''''''''
            ' Processing
            '''''''''''''''''''''''''''''''''''''''''''''''

            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "BasicBacktest")

            If stopProcess Then GoTo Continue1

            ' The row count comes back as Object, and the comparison and loop bound below convert
            ' it at run time; zero or less is reported as having no trades.
            Dim CountData As Object = MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "CountDataArrayA")

            If 0 >= CountData Then
                MsgBox(BacktestingXLManager.TextErrorNoTrades, vbCritical, "BacktestingXL Pro")
                GoTo Continue1
            End If

            Dim iProgresBarStart As Integer = 1
            ' Example: 250 rows give a bar range of 1 to 250, and row 37 shows "Step 37 of 250".
            CountProgresBar = CountData

            With ProgressBarProcess
                .Minimum = iProgresBarStart
                .Maximum = CountProgresBar
            End With

            Dim i As Integer
            ' For each row, the add-in is given index i, then the strategy macro runs, with
            ' SkipDay_Today called before and after it with a label string.
            For i = 1 To CountData
                iProgresBar = i
                ProgressBarProcess.Value = iProgresBar
                LabelStep.Text = MLString.ml_string(153, "Step ") & iProgresBar & MLString.ml_string(154, " of ") & CountData
                ' Repaints the window and lets a pending Stop click set the flag, which is checked
                ' right after.
                Application.DoEvents()
                If stopProcess Then GoTo Continue1

                MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "SkipDay_False")
                MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "Today_Index", i)
                MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "SkipDay_Today", " до .Run стратегии ")
                If stopProcess Then GoTo Continue1
                ' Runs the strategy as 'Book'!CodeName; the quotes let book names that contain
                ' spaces resolve.
                MyExcelProperties.MyExcel.Application.Run("'" & StrategyBookNameForMacro & "'!" & StrategyCodeNameForMacro)
                MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "SkipDay_Today", " после .Run стратегии ")
            Next

            ' After the loop, the index moves one past the last row (251 for 250 rows) before
            ' ProcessSignals runs.
            Dim iCurrentData As Integer = CountData + 1
            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "Today_Index", iCurrentData)

            Application.DoEvents()
            If stopProcess Then GoTo Continue1

            MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "ProcessSignals")

            If stopProcess Then GoTo Continue1

            'Check Trade Strategy
            Dim ErrText As String = MyExcelProperties.MyExcel.Application.Run(backtestingProcedures & "CheckTrades")
            ' Any text from CheckTrades is treated as an error and stops the run before a report
            ' workbook is set up.
            If 0 < ErrText.Length Then
                MsgBox(ErrText, vbCritical, "BacktestingXL Pro")
                GoTo Continue1
            End If

            If stopProcess Then GoTo Continue1

            ' Set report workbook
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "SetReportWorkbook")

            Application.DoEvents()
            If stopProcess Then GoTo Continue1

            ' Detailed Report
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "DetailedReport")

            If stopProcess Then GoTo Continue1

            ' The numbers 1 to 12 passed to UpdateWindow match its fixed Total of 12, so adding or
            ' removing a sheet step means changing both.
            UpdateWindow(1)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetSTRATEGYCODE")

            If stopProcess Then GoTo Continue1

            UpdateWindow(2)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetSETTINGS")

            If stopProcess Then GoTo Continue1

            UpdateWindow(3)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetSIGNALS")

            If stopProcess Then GoTo Continue1

            UpdateWindow(4)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetTRADESCHRONOLOGICALLY")

            If stopProcess Then GoTo Continue1

            UpdateWindow(5)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetTRADES")

            If stopProcess Then GoTo Continue1

            UpdateWindow(6)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetDATASERIESd")

            If stopProcess Then GoTo Continue1

            UpdateWindow(7)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetDATASERIESc")

            If stopProcess Then GoTo Continue1

            UpdateWindow(8)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetDATASERIESb")

            If stopProcess Then GoTo Continue1

            UpdateWindow(9)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetDATASERIESa")

            If stopProcess Then GoTo Continue1

            UpdateWindow(10)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "AddReportSheetSUMMARY")

            If stopProcess Then GoTo Continue1

            UpdateWindow(11)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "RemoveNotMinePages")

            If stopProcess Then GoTo Continue1

            UpdateWindow(12)
            MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "EndReportWorkbook")
            ' Becomes True only when every step has run with no stop, error message or exception.
            ProcessFinish = True

        Catch ex As Exception
            ' Every exception from the steps gets the same generic message, then execution goes on
            ' to Continue1.
            MsgBox(BacktestingXLManager.TextErrorCompileProject, vbCritical, "BacktestingXL Pro")
        End Try

' Reached after success, a stop, a reported error or a caught exception.
Continue1:

        ' Runs outside the Try, so the report workbook is ended on every path that reaches the
        ' label.
        MyExcelProperties.MyExcel.Application.Run(reportWorkBookProcess & "EndReportWorkbook")

        Return ProcessFinish

    End Function

    Private Sub UpdateWindow(currentReport As Integer)
        Try
            ' Example: currentReport 5 gives Int(5 / 12 * 100) = Int(41.67) = 41, shown as "41 %".
            Dim Total As Integer = 12
            Application.DoEvents()
            TextBoxCompletedReports.Text = currentReport.ToString
            TextBoxTotalReportsToCreate.Text = Total.ToString
            TextBoxPercentComplete.Text = Int(currentReport / Total * 100) & " %"
            Application.DoEvents()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps the index to the matching header setting; an unrecognised value falls back to the close
    ''' header.
    ''' </summary>
    Private Function NameHeaderPrice(ComboSelectedIndex As backEnum.IndexHeaderPrice) As String
        Try
            Select Case ComboSelectedIndex
                Case backEnum.IndexHeaderPrice.IndexClose
                    NameHeaderPrice = My.Settings.HeadersClose
                Case backEnum.IndexHeaderPrice.IndexHigh
                    NameHeaderPrice = My.Settings.HeadersHigh
                Case backEnum.IndexHeaderPrice.IndexLow
                    NameHeaderPrice = My.Settings.HeadersLow
                Case backEnum.IndexHeaderPrice.IndexOpen
                    NameHeaderPrice = My.Settings.HeadersOpen
                Case Else
                    NameHeaderPrice = My.Settings.HeadersClose
            End Select
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Compares open workbook names without regard to case and returns the first match; it returns
    ''' Nothing when no name matches or enumeration throws.
    ''' </summary>
    Private Function OpenWorkBookStrategy(ByRef NameWorkBook As String) As Excel.Workbook
        Try
            For Each book As Excel.Workbook In MyExcelProperties.MyExcel.Workbooks
                If StrComp(book.Name, NameWorkBook, vbTextCompare) = 0 Then
                    OpenWorkBookStrategy = book
                    Exit Function
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reapplies the localized captions whenever the language changes; each call pairs a numeric
    ''' key with fallback text, and LabelStep goes back to its default text.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Me.Text = MLString.ml_string(51, "Progress Window")
        ButtonStop.Text = MLString.ml_string(57, "Stop")
        LabelCompletedReports.Text = MLString.ml_string(56, "Completed reports:")
        LabelPercentComplete.Text = MLString.ml_string(54, "Percent complete:")
        LabelStep.Text = MLString.ml_string(52, "Step 1 of 100")
        LabelTotalReportsToCreate.Text = MLString.ml_string(55, "Total reports to generate:")
    End Sub

    ''' <summary>
    ''' Removes the language subscription added in the constructor.
    ''' </summary>
    Private Sub DetailedReportProgressWindowForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
End Class
