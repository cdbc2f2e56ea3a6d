Imports System.Windows.Forms
Imports RefEditControl
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' refedit: the host's part for the RefEdit control. Excel (the stand-in) holds a workbook of two
''' sheets, Data and Sheet2; its window lists ranges, and clicking one selects it on its sheet as a
''' mouse selection in Excel would. The dialog holds the control connected to that Excel, with its
''' three options as check boxes; while the box has focus a selection writes its address there. The
''' control's button or F4 collapses the dialog to the short form and back. OK (or closing the
''' dialog) prints the address.
''' </summary>
Module RefEditCommand

    Sub Run()
        Dim xl As New Excel.Application
        Dim book = xl.Workbooks.Add()
        book.Worksheets(1).Name = "Data"
        book.Worksheets.Add()

        Dim excelWindow As New Form With {.Text = "Excel (stand-in) - " & book.Name, .StartPosition = FormStartPosition.Manual,
                                          .Left = 330, .Top = 20, .Width = 240, .Height = 200}
        Dim ranges As New ListBox With {.Dock = DockStyle.Fill}
        ranges.Items.AddRange({"Data!B2:C4", "Data!A1", "Data!D5:F9", "Sheet2!C3", "Sheet2!A1:B10"})
        AddHandler ranges.Click, Sub() If ranges.SelectedItem IsNot Nothing Then xl.Range(ranges.SelectedItem).Select()
        excelWindow.Controls.Add(ranges)

        Dim dialog As New Form With {.Text = "RefEdit example", .StartPosition = FormStartPosition.Manual,
                                     .Left = 20, .Top = 20, .Width = 300, .Height = 200}
        Dim refEdit As New Excel2010RefEdit With {.Connection = xl, .ParentFormRefEdit = dialog, .Left = 10, .Top = 10, .Width = 260}
        Dim changed As New Label With {.Left = 10, .Top = 120, .Width = 270, .Text = "RefEditTextChanged:"}
        AddHandler refEdit.RefEditTextChanged, Sub(box) changed.Text = "RefEditTextChanged: " & box.Text
        Dim ok As New Button With {.Text = "OK", .Left = 195, .Top = 140}
        AddHandler ok.Click, Sub() dialog.Close()
        dialog.Controls.AddRange({refEdit, changed, ok,
            OptionBox("Sheet name (SheetAddRange)", 45, refEdit.SheetAddRange, Sub(checked) refEdit.SheetAddRange = checked),
            OptionBox("Whole range (ViewRangeAll)", 68, refEdit.ViewRangeAll, Sub(checked) refEdit.ViewRangeAll = checked),
            OptionBox("Absolute (AddressRangeAbsolute)", 91, refEdit.AddressRangeAbsolute, Sub(checked) refEdit.AddressRangeAbsolute = checked)})

        excelWindow.Show()
        Application.Run(dialog)
        Console.WriteLine("address: " & refEdit.RefEditValue)
    End Sub

    Private Function OptionBox(text As String, top As Integer, value As Boolean, setValue As Action(Of Boolean)) As CheckBox
        Dim box As New CheckBox With {.Text = text, .Left = 10, .Top = top, .Width = 270, .Checked = value}
        AddHandler box.CheckedChanged, Sub() setValue(box.Checked)
        Return box
    End Function

End Module
