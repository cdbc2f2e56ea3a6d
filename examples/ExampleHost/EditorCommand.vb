Imports BacktestingXLLibrary

''' <summary>
''' editor: the add-in's Strategy Editor button. The host's part (registry Path to Strategys.INI,
''' the stand-in Excel with prices.csv open), then the library's editor: choose a template, Next,
''' edit and Save to WorkBook. On exit the code of the active workbook's VBA modules is printed.
''' </summary>
Module EditorCommand

    Sub Run()
        Dim xl = ExcelHost.Start()
        Call New BacktestingXLManager().RunStrategyEditor()
        For Each component As Microsoft.Vbe.Interop.VBComponent In xl.ActiveWorkbook.VBProject.VBComponents
            If component.CodeModule.CountOfLines = 0 Then Continue For
            Console.WriteLine("--- " & xl.ActiveWorkbook.Name & " - " & component.Name)
            Console.WriteLine(component.CodeModule.Lines(1, component.CodeModule.CountOfLines))
        Next
    End Sub

End Module
