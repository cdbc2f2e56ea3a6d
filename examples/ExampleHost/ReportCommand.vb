Imports BacktestingXLLibrary
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' report: the add-in's "Strategy report" button, RunDetailedReport (the licence stand-in refuses,
''' so the expired text and the registration form come up). toolbar: the strategy toolbar set in
''' the VBA editor, one button clicked, the bars put back. Both with the add-in's macros registered.
''' </summary>
Module ReportCommand

    Const Procedures As String = "BacktestingXLpro.xlam!BacktestingProcedures."
    Const Report As String = "BacktestingXLpro.xlam!ReportWorkBookProcess."

    Sub Run(command As String)
        Dim xl = ExcelHost.Start()
        RegisterAddInMacros(xl)
        If command = "report" Then
            Dim manager As New BacktestingXLManager
            manager.RunDetailedReport()
            ExcelHost.WaitForWindows()
            Return
        End If
        EditingStrategy.StrategyWorkBook = xl.ActiveWorkbook.Name
        EditingStrategy.SetMyVBECommandBars()
        PrintBars(xl, "set")
        Dim button = xl.VBE.CommandBars("BacktestingXL").Controls(1)
        Console.WriteLine("click: " & button.Caption)
        button.Execute()
        EditingStrategy.RestoreVBECommandBars()
        PrintBars(xl, "restored")
    End Sub

    Private Sub PrintBars(xl As Excel.Application, title As String)
        Console.WriteLine(title & ":")
        For Each bar In xl.VBE.CommandBars
            Dim controls = bar.Controls.Select(Function(c) c.Caption & If(c.OnAction = "", "", " -> " & c.OnAction) &
                If(TypeOf c Is Microsoft.Office.Core.CommandBarComboBox, " [" & DirectCast(c, Microsoft.Office.Core.CommandBarComboBox).Text.Trim() & "]", ""))
            Console.WriteLine("  " & bar.Name & If(bar.Visible, "", " (hidden)") & If(bar.Name = "Menu Bar", "", ": " & String.Join(" | ", controls)))
        Next
    End Sub

    ''' <summary>
    ''' The add-in's macros as the host answers them: CountDataArrayA the data rows below the start
    ''' cell of the sheet LoadSettingsForDetailedReport chose, "" (no error) from the two error-text
    ''' macros; the rest, and the toolbar's OnAction macros, print their call.
    ''' </summary>
    Sub RegisterAddInMacros(xl As Excel.Application)
        Dim chosen As Object() = Nothing
        Dim names = ("DetailedReportResetVariables LoadSettingsParameterReport LoadSettingsParameterShowReport " &
            "LoadSettingsParameterTesting LoadSettings LoadData BasicBacktest SkipDay_False Today_Index SkipDay_Today ProcessSignals").Split(" "c).
            Select(Function(n) Procedures & n).Concat(("SetReportWorkbook DetailedReport AddReportSheetSTRATEGYCODE AddReportSheetSETTINGS " &
            "AddReportSheetSIGNALS AddReportSheetTRADESCHRONOLOGICALLY AddReportSheetTRADES AddReportSheetDATASERIESd AddReportSheetDATASERIESc " &
            "AddReportSheetDATASERIESb AddReportSheetDATASERIESa AddReportSheetSUMMARY RemoveNotMinePages EndReportWorkbook").Split(" "c).
            Select(Function(n) Report & n)).Concat({"AddStrategy", "SaveBook", "CreateDetailedReport", "EditSettings", "CloseStrategyEditor", "ChangeBook"})
        For Each name In names
            Dim macro = name
            xl.AddInMacros(macro) = Function(args) Record(macro, args)
        Next
        xl.AddInMacros(Procedures & "LoadSettingsForDetailedReport") =
            Function(args)
                chosen = args
                Return Record(Procedures & "LoadSettingsForDetailedReport", args)
            End Function
        xl.AddInMacros(Procedures & "ReadErrorMessageBacktesting") = Function(args) ""
        xl.AddInMacros(Procedures & "CheckTrades") = Function(args) ""
        xl.AddInMacros(Procedures & "CountDataArrayA") = Function(args) CountDataRows(xl.Workbooks(chosen(2)).Worksheets(chosen(3)).Range(chosen(4)))
    End Sub

    Private Function Record(macro As String, args As Object()) As Object
        Console.WriteLine("ran " & macro & "(" & String.Join(", ", args) & ")")
        Return Nothing
    End Function

    ''' <summary>The filled rows below the header cell, down to the first empty one.</summary>
    Function CountDataRows(header As Excel.Range) As Integer
        Dim n = 0
        While header.Cells(n + 2, 1).Value IsNot Nothing
            n += 1
        End While
        Return n
    End Function

End Module
