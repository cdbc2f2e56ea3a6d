<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DetailedReportProgressWindowForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetailedReportProgressWindowForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelStep = New System.Windows.Forms.Label()
        Me.TextBoxPercentComplete = New System.Windows.Forms.TextBox()
        Me.LabelPercentComplete = New System.Windows.Forms.Label()
        Me.TextBoxTotalReportsToCreate = New System.Windows.Forms.TextBox()
        Me.LabelTotalReportsToCreate = New System.Windows.Forms.Label()
        Me.TextBoxCompletedReports = New System.Windows.Forms.TextBox()
        Me.LabelCompletedReports = New System.Windows.Forms.Label()
        Me.ButtonStop = New System.Windows.Forms.Button()
        Me.ProgressBarProcess = New System.Windows.Forms.ProgressBar()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LabelStep)
        Me.Panel1.Controls.Add(Me.TextBoxPercentComplete)
        Me.Panel1.Controls.Add(Me.LabelPercentComplete)
        Me.Panel1.Controls.Add(Me.TextBoxTotalReportsToCreate)
        Me.Panel1.Controls.Add(Me.LabelTotalReportsToCreate)
        Me.Panel1.Controls.Add(Me.TextBoxCompletedReports)
        Me.Panel1.Controls.Add(Me.LabelCompletedReports)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'LabelStep
        '
        resources.ApplyResources(Me.LabelStep, "LabelStep")
        Me.LabelStep.Name = "LabelStep"
        '
        'TextBoxPercentComplete
        '
        resources.ApplyResources(Me.TextBoxPercentComplete, "TextBoxPercentComplete")
        Me.TextBoxPercentComplete.Name = "TextBoxPercentComplete"
        Me.TextBoxPercentComplete.ReadOnly = True
        '
        'LabelPercentComplete
        '
        resources.ApplyResources(Me.LabelPercentComplete, "LabelPercentComplete")
        Me.LabelPercentComplete.Name = "LabelPercentComplete"
        '
        'TextBoxTotalReportsToCreate
        '
        resources.ApplyResources(Me.TextBoxTotalReportsToCreate, "TextBoxTotalReportsToCreate")
        Me.TextBoxTotalReportsToCreate.Name = "TextBoxTotalReportsToCreate"
        Me.TextBoxTotalReportsToCreate.ReadOnly = True
        '
        'LabelTotalReportsToCreate
        '
        resources.ApplyResources(Me.LabelTotalReportsToCreate, "LabelTotalReportsToCreate")
        Me.LabelTotalReportsToCreate.Name = "LabelTotalReportsToCreate"
        '
        'TextBoxCompletedReports
        '
        resources.ApplyResources(Me.TextBoxCompletedReports, "TextBoxCompletedReports")
        Me.TextBoxCompletedReports.Name = "TextBoxCompletedReports"
        Me.TextBoxCompletedReports.ReadOnly = True
        '
        'LabelCompletedReports
        '
        resources.ApplyResources(Me.LabelCompletedReports, "LabelCompletedReports")
        Me.LabelCompletedReports.Name = "LabelCompletedReports"
        '
        'ButtonStop
        '
        resources.ApplyResources(Me.ButtonStop, "ButtonStop")
        Me.ButtonStop.Name = "ButtonStop"
        Me.ButtonStop.UseVisualStyleBackColor = True
        '
        'ProgressBarProcess
        '
        resources.ApplyResources(Me.ProgressBarProcess, "ProgressBarProcess")
        Me.ProgressBarProcess.Name = "ProgressBarProcess"
        '
        'DetailedReportProgressWindowForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ProgressBarProcess)
        Me.Controls.Add(Me.ButtonStop)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DetailedReportProgressWindowForm"
        Me.ShowIcon = False
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextBoxPercentComplete As System.Windows.Forms.TextBox
    Friend WithEvents LabelPercentComplete As System.Windows.Forms.Label
    Friend WithEvents TextBoxTotalReportsToCreate As System.Windows.Forms.TextBox
    Friend WithEvents LabelTotalReportsToCreate As System.Windows.Forms.Label
    Friend WithEvents TextBoxCompletedReports As System.Windows.Forms.TextBox
    Friend WithEvents LabelCompletedReports As System.Windows.Forms.Label
    Friend WithEvents ButtonStop As System.Windows.Forms.Button
    Friend WithEvents ProgressBarProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelStep As System.Windows.Forms.Label
End Class
