Imports System.IO
Imports BacktestingXLLibrary
Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The host's part for the 003 jobs: what the installer leaves in the registry and what Excel and
''' the add-in hand the library (the Excel stand-in with prices.csv open, MyExcel, the product).
''' </summary>
Module ExcelHost

    Public Const Product As String = "BacktestingXLPro"
    ''' <summary>The version the installer records; put another in the served .version file.</summary>
    Public Const InstalledVersion As String = "1.0.0"

    Function Start() As Excel.Application
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        ' The same key strings the library reads (Mono caches registry keys by their path string).
        Registry.CurrentUser.CreateSubKey("Software\BRAREREL\" & Product & "\").SetValue("Path", folder)
        Registry.CurrentUser.CreateSubKey("Software\BRAREREL\" & Product & "\AutoUpdate\").SetValue("CurrentVersion", InstalledVersion)
        Dim xl As New Excel.Application
        xl.Workbooks.Open(Path.Combine(folder, "prices.csv"))
        MyExcelProperties.MyExcel = xl
        BacktestingXLManager.GroupNameProduct = Product
        Return xl
    End Function

    ''' <summary>Runs the message loop while any window of the library is open.</summary>
    Sub WaitForWindows()
        Do
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While System.Windows.Forms.Application.OpenForms.Count > 0
    End Sub

End Module
