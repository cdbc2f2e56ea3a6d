Imports System.Windows.Forms
Imports RefEditControl
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own Excel, workbook and shown
''' dialog; parallel runs are off because the tests share Application.OpenForms and the one message
''' loop.
''' </summary>
Public Class RefEditTests

    Private ReadOnly Xl As New Excel.Application
    Private ReadOnly Data As Excel.Worksheet
    Private ReadOnly Dialog As New Form With {.Text = "Dialog"}
    Private ReadOnly Other As New Button
    Private ReadOnly RefEdit As New Excel2010RefEdit

    Public Sub New()
        Data = Xl.Workbooks.Add().Worksheets(1)
        Data.Name = "Data"
        ' A second sheet is added after Data is named, so the workbook holds two sheets and the
        ' tests reach Data only through its field.
        Xl.Workbooks(1).Worksheets.Add()
        RefEdit.Connection = Xl
        ' This is the form the control hides when it collapses, as the collapse test checks with
        ' Dialog.Visible.
        RefEdit.ParentFormRefEdit = Dialog
        Other.Top = 40
        Dialog.Controls.AddRange({RefEdit, Other})
        Dialog.Show()
        ' Lets the shown dialog create its handles before a test moves focus.
        Application.DoEvents()
    End Sub

    ''' <summary>What the person does: click into the box (or leave it for another control).</summary>
    Private Shared Sub FocusOn(control As Control)
        ' Setting ActiveControl moves focus as a click would; DoEvents lets the Enter and Leave
        ' handling run before the next step.
        control.FindForm().ActiveControl = control
        Application.DoEvents()
    End Sub

    Private Shared Function Box(refEdit As Excel2010RefEdit) As TextBox
        Return DirectCast(refEdit.Controls("txtAddress"), TextBox)
    End Function

    ''' <summary>
    ''' Sheet name off, whole range on, relative gives "B2:C4"; sheet on, whole range off gives only
    ''' the first cell, "'Data'!B2"; all three on gives "'Data'!$B$2:$C$4".
    ''' </summary>
    <Theory>
    <InlineData(False, True, False, "B2:C4")>
    <InlineData(True, False, False, "'Data'!B2")>
    <InlineData(True, True, True, "'Data'!$B$2:$C$4")>
    Public Sub SelectionInExcel_WritesTheAddressAsTheOptionsSay(sheet As Boolean, all As Boolean, absolute As Boolean, expected As String)
        RefEdit.SheetAddRange = sheet
        RefEdit.ViewRangeAll = all
        RefEdit.AddressRangeAbsolute = absolute
        Dim raised As String = Nothing
        ' Records the text the event hands over, so the test checks the event as well as the
        ' property.
        AddHandler RefEdit.RefEditTextChanged, Sub(box) raised = box.Text
        FocusOn(Box(RefEdit))

        Data.Range("B2:C4").Select()

        Assert.Equal(expected, RefEdit.RefEditValue)
        Assert.Equal(expected, raised)
        Dialog.Close()
    End Sub

    <Fact>
    Public Sub CollapseAndExpand_ShortFormMirrorsAndHandsTheAddressBack()
        RefEdit.SheetAddRange = True
        RefEdit.AddressRangeAbsolute = True
        RefEdit.RefEditValue = "'Data'!$A$1"
        FocusOn(Box(RefEdit))

        ' Collapsing hides the dialog and opens a ShortForm whose inner control copies the
        ' options, value, connection and dialog title; ViewRangeAll is never set in this test, so
        ' its expected True is the control's default.
        RefEdit.ResizeViewState()
        Application.DoEvents()
        Dim collapsed = Application.OpenForms.OfType(Of ShortForm)().Single()
        Dim inner = DirectCast(collapsed.Controls("Excel2010RefEdit1"), Excel2010RefEdit)
        Assert.False(Dialog.Visible)
        Assert.Equal({True, True, True, "'Data'!$A$1", "Dialog"},
                     New Object() {inner.SheetAddRange, inner.ViewRangeAll, inner.AddressRangeAbsolute, inner.RefEditValue, collapsed.Text})
        Assert.Same(Xl, inner.Connection)

        FocusOn(Box(inner))
        Data.Range("C3:D5").Select()
        Assert.Equal("'Data'!$C$3:$D$5", inner.RefEditValue)
        ' While collapsed, only the inner control takes selections; the dialog's control keeps its
        ' value until expanding.
        Assert.Equal("'Data'!$A$1", RefEdit.RefEditValue)

        ' Expanding from the inner control disposes the short form, shows the dialog again and
        ' hands the inner address back.
        inner.ResizeViewState()
        Application.DoEvents()
        Assert.True(Dialog.Visible)
        Assert.True(collapsed.IsDisposed)
        Assert.Equal("'Data'!$C$3:$D$5", RefEdit.RefEditValue)
        Dialog.Close()
    End Sub

    <Fact>
    Public Sub SelectionWhileTheBoxHasNoFocus_ChangesNothing()
        RefEdit.RefEditValue = "A1"
        Data.Range("B2").Select()
        FocusOn(Box(RefEdit))
        ' Focus enters the box and then leaves it for the button, so the later selection must not
        ' be written.
        FocusOn(Other)

        Data.Range("C3").Select()

        Assert.Equal("A1", RefEdit.RefEditValue)
        Dialog.Close()
    End Sub

End Class
