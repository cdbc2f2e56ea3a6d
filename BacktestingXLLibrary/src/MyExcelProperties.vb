''' <summary>
''' Exposes a single shared, settable Excel Application reference to all code.
''' </summary>
Public Class MyExcelProperties
    Public Shared Property MyExcel As Microsoft.Office.Interop.Excel.Application
End Class
