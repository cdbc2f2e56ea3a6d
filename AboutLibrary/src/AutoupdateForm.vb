''' <summary>
''' Modal dialog that displays the update check result filled in by AutoUpdate; its Download and
''' News buttons hand the URLHomeDownload and URLHomeNews addresses set by the caller to the shell.
''' The constructor subscribes ml_UpdateControls to the static MlRuntime.LanguageChanged event and
''' the Disposed handler removes it, so the static event does not keep a disposed form attached.
''' </summary>
Public Class AutoupdateForm

#Region " Declarations "

    Public Property URLHomeNews As String
    Public Property URLHomeDownload As String

#End Region

#Region " Methods "

    ''' <summary>
    ''' Resets every caption, including lblInfo, to its localized default, so a language change
    ''' while the dialog is open replaces the result text.
    ''' </summary>
    Protected Overridable Sub ml_UpdateControls()
        Text = MLString.ml_string(8, "AutoupdateForm")
        ButtonDownload.Text = MLString.ml_string(10, "Download")
        ButtonCancel.Text = MLString.ml_string(11, "Cancel")
        ButtonNews.Text = MLString.ml_string(14, "News")
        CheckBoxAutomatically.Text = MLString.ml_string(12, "Automatically check for updates")
        lblInfo.Text = MLString.ml_string(9, "The version number of products will be displayed after verification")
        lblNone.Text = MLString.ml_string(13, "Final user license agreement cannot be provided")
    End Sub

    Private Sub AutoupdateForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Sub New()
        InitializeComponent()
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDownload.Click
        Process.Start(URLHomeDownload)
    End Sub

    Private Sub ButtonNews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNews.Click
        Process.Start(URLHomeNews)
    End Sub

#End Region

End Class
