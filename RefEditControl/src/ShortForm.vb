' Provides the collapsed window that stands in for the host form while a range is being picked. It
' holds its own Excel2010RefEdit control. StartRefEdit copies the original control's settings,
' connection and text into that control. On load, the window moves to the host form's top-left
' corner. When it closes, the address and connection are written back to the original control.
' CurrentRefEditControl must be set before StartRefEdit or Show.
Imports System.ComponentModel

Public Class ShortForm

    Private CurrentRefEdit As Excel2010RefEdit

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        DisableCloseButton.Disable(Me)
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Public Sub StartRefEdit()
        Excel2010RefEdit1.ParentFormRefEdit = CurrentRefEdit.ParentFormRefEdit
        Excel2010RefEdit1.ShortFormRefEdit = CurrentRefEdit.ShortFormRefEdit
        Excel2010RefEdit1.ViewRangeAll = CurrentRefEdit.ViewRangeAll
        Excel2010RefEdit1.SheetAddRange = CurrentRefEdit.SheetAddRange
        Excel2010RefEdit1.AddressRangeAbsolute = CurrentRefEdit.AddressRangeAbsolute
        Excel2010RefEdit1.Connection = CurrentRefEdit.Connection
        ' The state button gets a different image here, so it shows the collapsed state.
        Excel2010RefEdit1.btnState.Image = My.Resources.RefEdit1
        Me.Text = CurrentRefEditControl.ParentForm.Text
        ' An empty source address leaves the embedded text box as the designer created it.
        If Not String.IsNullOrEmpty(CurrentRefEditControl.txtAddress.Text) Then
            Excel2010RefEdit1.txtAddress.Text = CurrentRefEditControl.txtAddress.Text
        End If
    End Sub
    Public Property CurrentRefEditControl() As Excel2010RefEdit
        Get
            Return CurrentRefEdit
        End Get
        Set(ByVal vNewValue As Excel2010RefEdit)
            CurrentRefEdit = vNewValue
        End Set
    End Property

    Private Sub ShortForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RestoreCurrentRefEditControlValues()
    End Sub
    Private Sub ShortForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetFormPosition()
    End Sub
    Private Sub SetFormPosition()
        Me.Left = CurrentRefEditControl.ParentForm.Left
        Me.Top = CurrentRefEditControl.ParentForm.Top
    End Sub
    Private Sub RestoreCurrentRefEditControlValues()

        ' This runs on every close, so the original control always gets the last address shown in
        ' the short form.
        CurrentRefEditControl.txtAddress.Text = Excel2010RefEdit1.txtAddress.Text
        CurrentRefEditControl.Connection = Excel2010RefEdit1.Connection

    End Sub

End Class
