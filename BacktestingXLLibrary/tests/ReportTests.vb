Imports System.Reflection
Imports System.Windows.Forms
Imports BacktestingXLLibrary
Imports Microsoft.Vbe.Interop
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The detailed report behind the licence gate (CreateDetailedReportForm as RunDetailedReport
''' shows it, Start, the progress window running the add-in's macros) and the strategy toolbar in
''' the VBA editor.
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Prefix of the BacktestingProcedures macros. The loop below joins a macro name to this
    ''' prefix, or to Report's, to build the keys under which xl.AddInMacros holds the handlers.
    ''' </summary>
    Const Procedures As String = "BacktestingXLpro.xlam!BacktestingProcedures."
    Const Report As String = "BacktestingXLpro.xlam!ReportWorkBookProcess."

    ''' <summary>Excel with the price workbook, a "Strategies" module holding Strategy01 and the add-in's
    ''' macros recording their calls into calls; CountDataArrayA counts the data rows of the chosen sheet.</summary>
    Private Shared Function NewReportExcel(rows As Integer, calls As List(Of String)) As Excel.Application
        ' NewExcel puts the header row in row 1 of Prices and the given number of data rows from
        ' row 2 on, so the CountDataArrayA handler below counts exactly rows.
        Dim xl = NewExcel(rows)
        ' As installed, and with the texts RunDetailedReport loads before the dialog opens.
        DirectCast(GetType(BacktestingXLManager).Assembly.GetType("BacktestingXLLibrary.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase).Reset()
        BacktestingXLManager.LoadAllConstantLanguage()
        ' Strategies is added to the active workbook's project. Its StrategyName line is the text
        ' the dialog's strategy grid shows as "Close above open".
        Dim strategies = xl.ActiveWorkbook.VBProject.VBComponents.Add(vbext_ComponentType.vbext_ct_StdModule)
        strategies.Name = "Strategies"
        strategies.CodeModule.InsertLines(1, "Sub Strategy01()" & vbCrLf & "StrategyName = ""Close above open""" & vbCrLf & "If CL > OP Then Buy" & vbCrLf & "End Sub")
        ' Holds the arguments of the last LoadSettingsForDetailedReport call. CountDataArrayA
        ' reads book, sheet and header cell from indexes 2, 3 and 4;
        ' (Strategy01,Book1,Book1,Prices,A1,Strategies) gives Book1, Prices and A1.
        Dim chosen As Object() = Nothing
        ' Every listed macro gets the same handler, and the handler branches on the bare macro
        ' name. The names are split on single spaces, so each name must be separated by exactly
        ' one space.
        For Each name In ("DetailedReportResetVariables LoadSettingsForDetailedReport LoadSettingsParameterReport LoadSettingsParameterShowReport " &
                "LoadSettingsParameterTesting LoadSettings LoadData ReadErrorMessageBacktesting BasicBacktest CountDataArrayA SkipDay_False Today_Index " &
                "SkipDay_Today ProcessSignals CheckTrades").Split(" "c).Select(Function(n) Procedures & n).Concat(
                ("SetReportWorkbook DetailedReport AddReportSheetSTRATEGYCODE AddReportSheetSETTINGS AddReportSheetSIGNALS AddReportSheetTRADESCHRONOLOGICALLY " &
                "AddReportSheetTRADES AddReportSheetDATASERIESd AddReportSheetDATASERIESc AddReportSheetDATASERIESb AddReportSheetDATASERIESa " &
                "AddReportSheetSUMMARY RemoveNotMinePages EndReportWorkbook").Split(" "c).Select(Function(n) Report & n))
            ' The macro name is the part after the last dot, e.g. "CountDataArrayA" from the full
            ' add-in name.
            Dim macro = name.Substring(name.LastIndexOf("."c) + 1)
            xl.AddInMacros(name) =
                Function(args)
                    ' Single throws unless exactly one progress window is open, so each recorded
                    ' macro must run while that window is shown.
                    Dim progress = Application.OpenForms.OfType(Of DetailedReportProgressWindowForm)().Single()
                    ' Each call is logged as name(args). Today_Index also logs the progress bar
                    ' value, and EndReportWorkbook logs completed/total and the percent text, e.g.
                    ' "EndReportWorkbook() 12/12 100 %".
                    calls.Add(macro & "(" & String.Join(",", args) & ")" &
                              If(macro = "Today_Index", " bar " & Part(Of ProgressBar)(progress, "ProgressBarProcess").Value, "") &
                              If(macro = "EndReportWorkbook", " " & Part(Of TextBox)(progress, "TextBoxCompletedReports").Text & "/" &
                                  Part(Of TextBox)(progress, "TextBoxTotalReportsToCreate").Text & " " & Part(Of TextBox)(progress, "TextBoxPercentComplete").Text, ""))
                    If macro = "LoadSettingsForDetailedReport" Then chosen = args
                    ' These two return an empty string. Every macro other than CountDataArrayA
                    ' returns Nothing at the next line.
                    If macro = "ReadErrorMessageBacktesting" OrElse macro = "CheckTrades" Then Return ""
                    If macro <> "CountDataArrayA" Then Return Nothing
                    ' The header cell of the chosen sheet. Counting starts in the row below it, in
                    ' its own column.
                    Dim header = xl.Workbooks(chosen(2)).Worksheets(chosen(3)).Range(chosen(4))
                    Dim n = 0
                    ' Cells is relative to the header, so n = 0 looks one row down. With 3 data
                    ' rows, rows 2 to 4 are filled and row 5 is empty, giving 3; with no rows it
                    ' gives 0.
                    While header.Cells(n + 2, 1).Value IsNot Nothing
                        n += 1
                    End While
                    Return n
                End Function
        Next
        Return xl
    End Function

    ''' <summary>
    ''' Searches the whole control tree of the form. Single demands exactly one control with that
    ''' name.
    ''' </summary>
    Private Shared Function Part(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Shows the report dialog, calls act once it is open and returns the texts of the message
    ''' boxes that came up meanwhile (each closed at once).</summary>
    Private Shared Function RunDialog(act As Action(Of CreateDetailedReportForm)) As List(Of String)
        Dim messages As New List(Of String)
        ' Every 50 ms, open message boxes are read through their private msgbox_text field and
        ' then closed, so the dialog's code can carry on instead of waiting.
        Using closer As New Timer With {.Interval = 50}
            AddHandler closer.Tick,
                Sub()
                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    Next
                End Sub
            closer.Start()
            ' Registered before ShowDialog because ShowDialog blocks until the dialog closes. If
            ' act left the dialog open, it is closed here so that ShowDialog returns.
            WhenOpen(Of CreateDetailedReportForm)(Sub(f)
                                                      act(f)
                                                      If Not f.IsDisposed Then f.Close()
                                                  End Sub)
            Using dialog As New CreateDetailedReportForm
                dialog.ShowDialog()
            End Using
        End Using
        Return messages
    End Function

    <Fact>
    Public Sub StartRunsTheStrategyOncePerDataRowWithTheSettings()
        Dim calls As New List(Of String)
        Dim xl = NewReportExcel(3, calls)
        Dim series As String = Nothing, strategy As String = Nothing
        Dim messages = RunDialog(Sub(f)
                                     ' Single expects exactly one data series row and one strategy
                                     ' row for this workbook. Each is flattened into comma-joined
                                     ' cell values.
                                     Dim row = Part(Of DataGridView)(f, "DataGridViewAllDataSeries").Rows.Cast(Of DataGridViewRow)().Single()
                                     series = String.Join(",", row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))
                                     row = Part(Of DataGridView)(f, "DataGridViewStrategy").Rows.Cast(Of DataGridViewRow)().Single()
                                     strategy = String.Join(",", row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))
                                     Part(Of Button)(f, "ButtonStart").PerformClick()
                                 End Sub)

        Assert.Empty(messages)
        Assert.Equal("True,Prices,Book1,A1", series)
        Assert.Equal("True,Close above open,Strategy01,Strategies,Book1", strategy)
        Assert.Contains("LoadSettingsForDetailedReport(Strategy01,Book1,Book1,Prices,A1,Strategies)", calls)
        Assert.Contains("LoadSettingsParameterReport(80,0,0)", calls)
        Assert.Contains("LoadSettingsParameterTesting(Close,Close,5000,9.95,True,True,1,1,True)", calls)
        ' After the first SkipDay_False come 4 calls per data row; 3 rows give 12.
        Dim perRow = calls.SkipWhile(Function(c) Not c.StartsWith("SkipDay_False")).Take(12).ToList()
        For i = 1 To 3
            ' Row i occupies positions 4i-4 to 4i-1 of the window. Its Today_Index(i) call sees
            ' the progress bar already at i.
            Assert.Equal({"SkipDay_False()", "Today_Index(" & i & ") bar " & i, "SkipDay_Today( до .Run стратегии )", "SkipDay_Today( после .Run стратегии )"}, perRow.Skip(4 * i - 4).Take(4))
        Next
        ' One more Today_Index call, with index 4, comes right before ProcessSignals while the bar
        ' still shows 3.
        Assert.Equal("Today_Index(4) bar 3", calls(calls.IndexOf("ProcessSignals()") - 1))
        Assert.Equal("EndReportWorkbook() 12/12 100 %", calls.Last())
        ' Start adds a reference to the add-in's project to the workbook.
        Assert.True(xl.ActiveWorkbook.VBProject.References.Cast(Of Reference)().Any(Function(r) r.Name = "BacktestingXLpro"))
    End Sub

    <Fact>
    Public Sub HeaderScanFindsTheHeadersWhenTheUsedRangeIsLargerThanTheData()
        Dim sheet = NewReportExcel(3, New List(Of String)).ActiveWorkbook.Worksheets("Prices")
        ' Clears row 1 except A1 and puts Date and Close one row lower, in C2 and D2.
        sheet.Range("B1:F1").Value = Nothing
        sheet.Range("C2").Value = "Date"
        sheet.Range("D2").Value = "Close"
        ' Writing H40 and then clearing it leaves the used range larger than the data.
        sheet.Range("H40").Value = "x"
        sheet.Range("H40").Value = Nothing
        ' Eight ByRef outputs filled with header addresses. Date lands in index 0 and Close in
        ' index 4; headers that were not found stay Nothing.
        Dim found(7) As String
        Assert.True(BacktestingXLManager.ObrabotkaWorkBookHeaderSheet("Book1", "Prices", found(0), found(1), found(2), found(3), found(4), found(5), found(6), found(7)))
        Assert.Equal({"C2", Nothing, Nothing, Nothing, "D2", Nothing, Nothing, Nothing}, found)
    End Sub

    <Fact>
    Public Sub StartIsGreyedUntilAutoFindFindsAStrategyAndStopsWithoutTrades()
        Dim calls As New List(Of String)
        Dim code = NewReportExcel(3, calls).ActiveWorkbook.VBProject.VBComponents("Strategies").CodeModule
        ' The four strategy lines are kept and then removed, so the dialog opens with no strategy
        ' to offer.
        Dim strategy = code.Lines(1, 4)
        code.DeleteLines(1, 4)
        Dim startBefore = True, startAfter = False
        RunDialog(Sub(f)
                      startBefore = Part(Of Button)(f, "ButtonStart").Enabled
                      ' The strategy comes back while the dialog is open. Only AutoFind rescans
                      ' the code, after which Start is enabled.
                      code.InsertLines(1, strategy)
                      Part(Of Button)(f, "ButtonAutoFind").PerformClick()
                      startAfter = Part(Of Button)(f, "ButtonStart").Enabled
                  End Sub)
        Assert.False(startBefore)
        Assert.True(startAfter)

        ' A second Excel with no data rows shares calls, so the list keeps both runs and only its
        ' tail is checked.
        NewReportExcel(0, calls)
        Dim messages = RunDialog(Sub(f) Part(Of Button)(f, "ButtonStart").PerformClick())
        Assert.Equal({"No trades."}, messages)
        ' Take then Skip keeps the two calls before the last. CountDataArrayA returns 0, and the
        ' run ends with EndReportWorkbook after the "No trades." box.
        Assert.Equal({"BasicBacktest()", "CountDataArrayA()"}, calls.Take(calls.Count - 1).Skip(calls.Count - 3))
        Assert.StartsWith("EndReportWorkbook()", calls.Last())
    End Sub

    <Fact>
    Public Sub ToolbarButtonRunsItsMacroAndRestorePutsTheBarsBack()
        Dim xl = NewExcel()
        Dim ran As New List(Of String)
        xl.AddInMacros("CreateDetailedReport") = Function(args)
                                                      ran.Add("CreateDetailedReport")
                                                      Return Nothing
                                                  End Function
        ' Book2 is an add-in and Book3 an ordinary workbook; the combo box lists workbooks that
        ' are not add-ins.
        xl.Workbooks.Add().IsAddin = True
        xl.Workbooks.Add()
        EditingStrategy.StrategyWorkBook = "Book3"
        EditingStrategy.SetMyVBECommandBars()
        Dim bars = xl.VBE.CommandBars
        Assert.False(bars("Standard").Visible)
        Assert.Equal({"AddStrategy", "SaveBook", "ChangeBook"}, bars("BacktestingXLCmds").Controls.Select(Function(c) c.OnAction))
        ' The add-in Book2 is not listed, so Book3 is the second entry.
        Assert.Equal(" Book3", DirectCast(bars("BacktestingXLCmds").Controls(3), Microsoft.Office.Core.CommandBarComboBox).Text)
        ' Execute runs the button's OnAction macro through AddInMacros, and the handler records
        ' the call in ran.
        bars("BacktestingXL").Controls(1).Execute()
        Assert.Equal({"CreateDetailedReport"}, ran)
        EditingStrategy.RestoreVBECommandBars()
        Assert.True(bars("Standard").Visible)
        ' After restore, only these five bars remain in the VBE, in this order.
        Assert.Equal({"Menu Bar", "Standard", "Edit", "Debug", "UserForm"}, bars.Select(Function(b) b.Name))
    End Sub

End Class
