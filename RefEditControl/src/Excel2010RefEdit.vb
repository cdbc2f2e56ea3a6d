' Implements a cell-address picker control that fills its text box from the current Excel
' selection while the box has focus and can collapse its parent form into a small ShortForm.
' Entering the text box subscribes SheetSelectionChange to the connected Excel.Application, and
' leaving it unsubscribes. Each selection is formatted from the SheetAddRange, ViewRangeAll and
' AddressRangeAbsolute flags and written back through WriteAddress. ResizeViewState toggles
' between the parent form and a ShortForm that holds its own copy of this control.
' ParentFormRefEdit must be set before the first toggle.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Excel2010RefEdit
    Private RefEditExcel As Excel.Application
    Private xlSheet As Excel.Worksheet
    Private EventDel_SelectionChange As Excel.DocEvents_SelectionChangeEventHandler
    ''' <summary>
    ''' Set by the host. ResizeViewState copies it into frmParent once, so later changes to
    ''' ParentFormRefEdit are not picked up.
    ''' </summary>
    Private parentFormValue As Form
    Private ShortFormValue As Form
    Private SheetAddRangeValue As Boolean
    Private ViewRangeAllValue As Boolean
    Private AddressRangeAbsoluteValue As Boolean
    Private RangeBorderSelect As Range = Nothing
    Private frmParent As Form
    Private frmShort As ShortForm
    Public Delegate Sub OnRefEditGotFocus(ByVal RefEditTextBox As System.Windows.Forms.TextBox)
    Public Delegate Sub OnRefEditTextTextChanged(ByVal RefEditTextBox As System.Windows.Forms.TextBox)
    Public Event RefEditGotFocus As OnRefEditGotFocus
    Public Event RefEditTextChanged As OnRefEditTextTextChanged
#Region "Свойства"
    Public Property RefEditValue() As String
        Get
            Return (txtAddress.Text)
        End Get
        Set(ByVal vNewValue As String)
            txtAddress.Text = vNewValue
        End Set
    End Property
    Public Property ParentFormRefEdit As Form
        Get
            Return parentFormValue
        End Get
        Set(value As Form)
            parentFormValue = value
        End Set
    End Property
    Public Property ShortFormRefEdit As Form
        Get
            Return ShortFormValue
        End Get
        Set(value As Form)
            ShortFormValue = value
        End Set
    End Property
    ''' <summary>
    ''' Used by WriteAddress to re-enter itself through Control.Invoke.
    ''' </summary>
    Public Delegate Sub WriteData(ByVal value As String)
    ''' <summary>
    ''' If the caller is not on the thread that owns the control, Invoke re-runs this method on the
    ''' UI thread before txtAddress is set. SheetSelectionChange relies on this because it is driven
    ''' by an Excel event.
    ''' </summary>
    Private Sub WriteAddress(ByVal value As String)
        If Me.InvokeRequired Then
            Dim x As New WriteData(AddressOf WriteAddress)
            Me.Invoke(x, New Object() {(value)})
        Else
            Me.txtAddress.Text = value
        End If
    End Sub
    Public Property SheetAddRange As Boolean
        Get
            Return SheetAddRangeValue
        End Get
        Set(ByVal vNewValue As Boolean)
            SheetAddRangeValue = vNewValue
        End Set
    End Property
    Public Property ViewRangeAll As Boolean
        Get
            Return ViewRangeAllValue
        End Get
        Set(ByVal vNewValue As Boolean)
            ViewRangeAllValue = vNewValue
        End Set
    End Property
    Public Property AddressRangeAbsolute As Boolean
        Get
            Return AddressRangeAbsoluteValue
        End Get
        Set(ByVal vNewValue As Boolean)
            AddressRangeAbsoluteValue = vNewValue
        End Set
    End Property
    Public Property Connection() As Excel.Application
        Get
            Return RefEditExcel
        End Get
        Set(ByVal vNewValue As Excel.Application)
            RefEditExcel = vNewValue
        End Set
    End Property
#End Region

#Region "Процедуры и функции обработки событий"
    Private Sub btnState_Click(sender As Object, e As EventArgs) Handles btnState.Click
        ResizeViewState()
    End Sub

    ''' <summary>
    ''' Toggles the view state. If the parent form is visible, it hides the parent and shows a new
    ''' ShortForm. Otherwise it makes the parent visible again, takes the short form's address,
    ''' closes that form and puts the address into this text box. If frmParent and parentFormValue
    ''' are both Nothing, the Visible check fails.
    ''' </summary>
    Public Sub ResizeViewState()
        txtAddress.Focus()
        If frmParent Is Nothing Then frmParent = parentFormValue
        If frmParent.Visible Then
            'свернуть
            frmParent.Visible = False
            frmShort = New ShortForm
            ' This must run before StartRefEdit, because StartRefEdit copies ShortFormRefEdit into
            ' the embedded control. Pressing the embedded control's button later finds the short
            ' form through ShortFormValue, because that control's own frmShort is Nothing.
            ShortFormRefEdit = frmShort
            ' StartRefEdit and the short form's Load both read CurrentRefEditControl, so it has to
            ' be assigned before either runs.
            frmShort.CurrentRefEditControl = Me
            frmShort.StartRefEdit()
            frmShort.Show()
            frmShort.Excel2010RefEdit1.txtAddress.Focus()
        Else
            'развернуть
            frmParent.Visible = True
            If frmShort Is Nothing Then frmShort = ShortFormValue
            ' The text is read before Close, because closing the form copies the same text and the
            ' Connection back to CurrentRefEditControl.
            Dim addressRange As String = frmShort.Excel2010RefEdit1.txtAddress.Text
            frmShort.Close()
            frmShort = Nothing
            txtAddress.Text = addressRange
            txtAddress.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Same branches as ResizeViewState, except that the expand branch drops its reference to the
    ''' short form without calling Close, so ShortForm's FormClosing copy-back does not run here.
    ''' </summary>
    Public Sub RestoreViewState()
        txtAddress.Focus()
        If frmParent Is Nothing Then frmParent = parentFormValue
        If frmParent.Visible Then
            frmParent.Visible = False
            frmShort = New ShortForm
            ShortFormRefEdit = frmShort
            frmShort.CurrentRefEditControl = Me
            frmShort.StartRefEdit()
            frmShort.Show()
            frmShort.Excel2010RefEdit1.txtAddress.Focus()
        Else
            frmParent.Visible = True
            If frmShort Is Nothing Then frmShort = ShortFormValue
            Dim addressRange As String = frmShort.Excel2010RefEdit1.txtAddress.Text
            frmShort = Nothing
            txtAddress.Text = addressRange
            txtAddress.Focus()
        End If
    End Sub
    Private Sub SheetActive(sh)
    End Sub
    ''' <summary>
    ''' Runs only while the control is visible. Example: sheet Data, selection B2:C5, SheetAddRange
    ''' and ViewRangeAll both True, not absolute gives 'Data'!B2:C5. With ViewRangeAll False, only
    ''' the top-left cell is kept, giving 'Data'!B2. With AddressRangeAbsolute True, the result is
    ''' $B$2:$C$5.
    ''' </summary>
    Private Sub SheetSelectionChange(ByVal sh As Object, ByVal target As Excel.Range)
        If Visible Then
            Dim sAddress As String = Nothing
            ' sAddress starts as Nothing when the sheet name is off. Concatenating Nothing adds no text,
            ' so only the address remains.
            If SheetAddRange Then sAddress = String.Concat("'", target.Worksheet.Name, "'!")
            If Not ViewRangeAll Then
                ' Cells(1, 1) is relative to target, so this is the selection's top-left cell
                ' rather than A1.
                sAddress = sAddress & target.Cells(1, 1).Address(AddressRangeAbsoluteValue, AddressRangeAbsoluteValue)
            Else
                sAddress = String.Concat(sAddress, target.Address(AddressRangeAbsoluteValue, AddressRangeAbsoluteValue))
            End If
            WriteAddress(sAddress)
            NAR(target)
        End If
    End Sub

    Private Sub SelectionChange(ByVal Target As Excel.Range)
    End Sub

    ''' <summary>
    ''' Selections in Excel reach SheetSelectionChange only between these two calls.
    ''' </summary>
    Private Sub SinkEvents()
        If Not RefEditExcel Is Nothing Then AddHandler RefEditExcel.SheetSelectionChange, AddressOf SheetSelectionChange
    End Sub

    Private Sub UnSinkEvents()
        ' Uses the same delegate target as SinkEvents, so the handler it removes is the one
        ' SinkEvents added.
        If Not RefEditExcel Is Nothing Then RemoveHandler RefEditExcel.SheetSelectionChange, AddressOf SheetSelectionChange
    End Sub

    ''' <summary>
    ''' The reference is cleared only in this local parameter. A full collection is forced and then
    ''' the method waits for finalizers. A COMException is shown to the user instead of being
    ''' rethrown.
    ''' </summary>
    Private Sub NAR(ByVal ComObj As Object)
        ' Release the COM Object From Memory...
        Try
            ComObj = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch ex As COMException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub txtAddress_Click(sender As Object, e As EventArgs) Handles txtAddress.Click
        ' Raised on a mouse click, not on focus entry, and passes the text box as the argument.
        RaiseEvent RefEditGotFocus(sender)
    End Sub

    Private Sub txtAddress_Enter(sender As Object, e As EventArgs) Handles txtAddress.Enter
        SinkEvents()
    End Sub

    Private Sub txtAddress_KeyDown(sender As Object, e As KeyEventArgs) Handles txtAddress.KeyDown
        ' F4 toggles the collapsed view the same way the state button does.
        If e.KeyCode = Keys.F4 Then
            ResizeViewState()
        End If
    End Sub

    Private Sub txtAddress_Leave(sender As Object, e As EventArgs) Handles txtAddress.Leave
        UnSinkEvents()
    End Sub

    ''' <summary>
    ''' Teardown detaches the sheet SelectionChange handler through ComAwareEventInfo if a sheet was
    ''' attached, then releases the Excel references. Any exception is swallowed so that disposal
    ''' always finishes.
    ''' </summary>
    Private Sub RefEditControl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            If Not xlSheet Is Nothing Then
                ' The following statement uses the ComAwareEventInfo class
                ' to remove the handler:
                Dim ei As ComAwareEventInfo = New ComAwareEventInfo _
               (GetType(Excel.DocEvents_Event), "SelectionChange")
                ei.RemoveEventHandler(xlSheet,
               EventDel_SelectionChange)
                EventDel_SelectionChange = Nothing
                NAR(xlSheet)
                xlSheet = Nothing
            End If
            If Not RefEditExcel Is Nothing Then
                NAR(RefEditExcel)
                RefEditExcel = Nothing
            End If
            ' Connection reads and writes the same field as RefEditExcel.
            If Not Connection Is Nothing Then
                NAR(Connection)
                Connection = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With the default style, all outer borders are cleared. With any other style, the four outer
    ''' edges are drawn in that style using automatic color. Diagonal and inside borders are cleared
    ''' in both cases. Errors are swallowed.
    ''' </summary>
    Private Sub BordersRange(ByVal SelectionRange As Excel.Range, Optional ByVal LineStyleBorder As XlLineStyle = XlLineStyle.xlLineStyleNone)
        Try
            With SelectionRange
                .Borders(XlBordersIndex.xlDiagonalDown).LineStyle = XlLineStyle.xlLineStyleNone
                .Borders(XlBordersIndex.xlDiagonalUp).LineStyle = XlLineStyle.xlLineStyleNone
                If Not LineStyleBorder = XlLineStyle.xlLineStyleNone Then
                    With .Borders(XlBordersIndex.xlEdgeLeft)
                        .LineStyle = LineStyleBorder
                        .ColorIndex = Excel.Constants.xlAutomatic
                    End With
                    With .Borders(XlBordersIndex.xlEdgeTop)
                        .LineStyle = LineStyleBorder
                        .ColorIndex = Excel.Constants.xlAutomatic
                    End With
                    With .Borders(XlBordersIndex.xlEdgeBottom)
                        .LineStyle = LineStyleBorder
                        .ColorIndex = Excel.Constants.xlAutomatic
                    End With
                    With .Borders(XlBordersIndex.xlEdgeRight)
                        .LineStyle = LineStyleBorder
                        .ColorIndex = Excel.Constants.xlAutomatic
                    End With
                Else
                    .Borders(XlBordersIndex.xlEdgeLeft).LineStyle = XlLineStyle.xlLineStyleNone
                    .Borders(XlBordersIndex.xlEdgeTop).LineStyle = XlLineStyle.xlLineStyleNone
                    .Borders(XlBordersIndex.xlEdgeBottom).LineStyle = XlLineStyle.xlLineStyleNone
                    .Borders(XlBordersIndex.xlEdgeRight).LineStyle = XlLineStyle.xlLineStyleNone
                End If
                .Borders(XlBordersIndex.xlInsideVertical).LineStyle = XlLineStyle.xlLineStyleNone
                .Borders(XlBordersIndex.xlInsideHorizontal).LineStyle = XlLineStyle.xlLineStyleNone
            End With
            NAR(SelectionRange)
        Catch ex As Exception

        End Try
    End Sub

#End Region

    Private Sub txtAddress_TextChanged(sender As Object, e As EventArgs) Handles txtAddress.TextChanged
        RaiseEvent RefEditTextChanged(sender)
    End Sub

    ''' <summary>
    ''' Returns False only when Excel's Range accepts the address. A rejected address, or a Nothing
    ''' RefEditExcel, raises an exception that is caught, so the result stays True.
    ''' </summary>
    Private Function ErrorRange(ByRef AddressRange As String) As Boolean
        'True - диапазон неверный
        'False - диапазон верный
        Try
            ErrorRange = True
            Dim testRange1 = RefEditExcel.Range(AddressRange)
            ErrorRange = False
        Catch ex As Exception
            ErrorRange = True
        End Try
    End Function
    ''' <summary>
    ''' Defaults: no sheet prefix, the full selection, and relative addresses. For example, a
    ''' selection B2:C5 is written as B2:C5.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        SheetAddRange = False

        ViewRangeAll = True

        AddressRangeAbsoluteValue = False
    End Sub
    Private Sub Excel2010RefEdit_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus

    End Sub
End Class
