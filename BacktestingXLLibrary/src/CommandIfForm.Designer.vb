<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommandIfForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CommandIfForm))
        Me.LabelIF = New System.Windows.Forms.Label()
        Me.ComboBoxArg1IF = New System.Windows.Forms.ComboBox()
        Me.ComboBoxCondition = New System.Windows.Forms.ComboBox()
        Me.ComboBoxArg2IF = New System.Windows.Forms.ComboBox()
        Me.LabelThen = New System.Windows.Forms.Label()
        Me.CheckBoxElse = New System.Windows.Forms.CheckBox()
        Me.LabelEndIf = New System.Windows.Forms.Label()
        Me.ButtonAdd = New System.Windows.Forms.Button()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.LabelStatements = New System.Windows.Forms.Label()
        Me.LabelElseStatements = New System.Windows.Forms.Label()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelIF
        '
        resources.ApplyResources(Me.LabelIF, "LabelIF")
        Me.LabelIF.Name = "LabelIF"
        '
        'ComboBoxArg1IF
        '
        Me.ComboBoxArg1IF.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxArg1IF, "ComboBoxArg1IF")
        Me.ComboBoxArg1IF.Name = "ComboBoxArg1IF"
        '
        'ComboBoxCondition
        '
        Me.ComboBoxCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCondition.FormattingEnabled = True
        Me.ComboBoxCondition.Items.AddRange(New Object() {resources.GetString("ComboBoxCondition.Items"), resources.GetString("ComboBoxCondition.Items1"), resources.GetString("ComboBoxCondition.Items2"), resources.GetString("ComboBoxCondition.Items3"), resources.GetString("ComboBoxCondition.Items4"), resources.GetString("ComboBoxCondition.Items5"), resources.GetString("ComboBoxCondition.Items6"), resources.GetString("ComboBoxCondition.Items7")})
        resources.ApplyResources(Me.ComboBoxCondition, "ComboBoxCondition")
        Me.ComboBoxCondition.Name = "ComboBoxCondition"
        '
        'ComboBoxArg2IF
        '
        Me.ComboBoxArg2IF.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxArg2IF, "ComboBoxArg2IF")
        Me.ComboBoxArg2IF.Name = "ComboBoxArg2IF"
        '
        'LabelThen
        '
        resources.ApplyResources(Me.LabelThen, "LabelThen")
        Me.LabelThen.Name = "LabelThen"
        '
        'CheckBoxElse
        '
        resources.ApplyResources(Me.CheckBoxElse, "CheckBoxElse")
        Me.CheckBoxElse.Name = "CheckBoxElse"
        Me.CheckBoxElse.UseVisualStyleBackColor = True
        '
        'LabelEndIf
        '
        resources.ApplyResources(Me.LabelEndIf, "LabelEndIf")
        Me.LabelEndIf.Name = "LabelEndIf"
        '
        'ButtonAdd
        '
        resources.ApplyResources(Me.ButtonAdd, "ButtonAdd")
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.UseVisualStyleBackColor = True
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'LabelStatements
        '
        resources.ApplyResources(Me.LabelStatements, "LabelStatements")
        Me.LabelStatements.Name = "LabelStatements"
        '
        'LabelElseStatements
        '
        resources.ApplyResources(Me.LabelElseStatements, "LabelElseStatements")
        Me.LabelElseStatements.Name = "LabelElseStatements"
        '
        'CommandIfForm
        '
        Me.AcceptButton = Me.ButtonAdd
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LabelElseStatements)
        Me.Controls.Add(Me.LabelStatements)
        Me.Controls.Add(Me.ButtonAdd)
        Me.Controls.Add(Me.LabelEndIf)
        Me.Controls.Add(Me.CheckBoxElse)
        Me.Controls.Add(Me.LabelThen)
        Me.Controls.Add(Me.ComboBoxArg2IF)
        Me.Controls.Add(Me.ComboBoxCondition)
        Me.Controls.Add(Me.ComboBoxArg1IF)
        Me.Controls.Add(Me.LabelIF)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CommandIfForm"
        Me.ShowIcon = False
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelIF As System.Windows.Forms.Label
    Friend WithEvents ComboBoxArg1IF As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxCondition As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxArg2IF As System.Windows.Forms.ComboBox
    Friend WithEvents LabelThen As System.Windows.Forms.Label
    Friend WithEvents CheckBoxElse As System.Windows.Forms.CheckBox
    Friend WithEvents LabelEndIf As System.Windows.Forms.Label
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents LabelElseStatements As Label
    Friend WithEvents LabelStatements As Label
End Class
