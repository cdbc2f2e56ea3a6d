Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the 003 tests share: HOME in a temporary folder (Mono keeps the registry and My.Settings
''' there), the Excel stand-in with a price workbook as the add-in hands it over, and a way to act
''' on a modal dialog once it is open.
''' </summary>
Friend Module TestHost

    Public ReadOnly Home As String = NewHome()

    Private Function NewHome() As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("HOME", folder)
        Return folder
    End Function

    ''' <summary>A new Excel holding workbook "Prices": headers Date, Open, High, Low, Close, Volume and the given rows.</summary>
    Function NewExcel(Optional rows As Integer = 5) As Excel.Application
        Environment.SetEnvironmentVariable("HOME", Home)
        Dim xl As New Excel.Application
        Dim sheet = xl.Workbooks.Add().Worksheets(1)
        sheet.Name = "Prices"
        Dim headers = {"Date", "Open", "High", "Low", "Close", "Volume"}
        For c = 1 To headers.Length
            sheet.Cells(1, c).Value = headers(c - 1)
        Next
        For r = 2 To rows + 1
            sheet.Cells(r, 1).Value = New Date(2014, 1, 1).AddDays(r)
            For c = 2 To 5
                sheet.Cells(r, c).Value = 100 + r + c
            Next
            sheet.Cells(r, 6).Value = 1000 * r
        Next
        BacktestingXLLibrary.MyExcelProperties.MyExcel = xl
        BacktestingXLLibrary.BacktestingXLManager.GroupNameProduct = "TestProduct"
        Return xl
    End Function

    ''' <summary>
    ''' Once a form of type T is open, calls act on it from the message loop (BeginInvoke, so that a
    ''' dialog act opens does not block the timer). Only the first such form is handled.
    ''' </summary>
    Sub WhenOpen(Of T As Form)(act As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                If f Is Nothing OrElse Not f.Visible Then Return
                timer.Dispose()
                f.BeginInvoke(act, f)
            End Sub
        timer.Start()
    End Sub

End Module
