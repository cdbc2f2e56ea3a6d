<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoupdateForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AutoupdateForm))
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.ButtonDownload = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.CheckBoxAutomatically = New System.Windows.Forms.CheckBox()
        Me.lblNone = New System.Windows.Forms.Label()
        Me.ButtonNews = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.lblInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'ButtonDownload
        '
        resources.ApplyResources(Me.ButtonDownload, "ButtonDownload")
        Me.ButtonDownload.Name = "ButtonDownload"
        Me.ButtonDownload.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'CheckBoxAutomatically
        '
        resources.ApplyResources(Me.CheckBoxAutomatically, "CheckBoxAutomatically")
        Me.CheckBoxAutomatically.Checked = True
        Me.CheckBoxAutomatically.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAutomatically.Name = "CheckBoxAutomatically"
        Me.CheckBoxAutomatically.UseVisualStyleBackColor = True
        '
        'lblNone
        '
        resources.ApplyResources(Me.lblNone, "lblNone")
        Me.lblNone.Name = "lblNone"
        '
        'ButtonNews
        '
        resources.ApplyResources(Me.ButtonNews, "ButtonNews")
        Me.ButtonNews.Name = "ButtonNews"
        Me.ButtonNews.UseVisualStyleBackColor = True
        '
        'AutoupdateForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonNews)
        Me.Controls.Add(Me.lblNone)
        Me.Controls.Add(Me.CheckBoxAutomatically)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonDownload)
        Me.Controls.Add(Me.lblInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoupdateForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents ButtonDownload As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents CheckBoxAutomatically As System.Windows.Forms.CheckBox
    Friend WithEvents lblNone As System.Windows.Forms.Label
    Friend WithEvents ButtonNews As System.Windows.Forms.Button
End Class
