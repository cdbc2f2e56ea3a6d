<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommandOperatorForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CommandOperatorForm))
        Me.ComboBoxArg2IF = New System.Windows.Forms.ComboBox()
        Me.LabelOperator = New System.Windows.Forms.Label()
        Me.ButtonAdd = New System.Windows.Forms.Button()
        Me.ComboBoxField = New System.Windows.Forms.ComboBox()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboBoxArg2IF
        '
        Me.ComboBoxArg2IF.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxArg2IF, "ComboBoxArg2IF")
        Me.ComboBoxArg2IF.Name = "ComboBoxArg2IF"
        '
        'LabelOperator
        '
        resources.ApplyResources(Me.LabelOperator, "LabelOperator")
        Me.LabelOperator.Name = "LabelOperator"
        '
        'ButtonAdd
        '
        resources.ApplyResources(Me.ButtonAdd, "ButtonAdd")
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.UseVisualStyleBackColor = True
        '
        'ComboBoxField
        '
        Me.ComboBoxField.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxField, "ComboBoxField")
        Me.ComboBoxField.Name = "ComboBoxField"
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'CommandOperatorForm
        '
        Me.AcceptButton = Me.ButtonAdd
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ComboBoxField)
        Me.Controls.Add(Me.ButtonAdd)
        Me.Controls.Add(Me.LabelOperator)
        Me.Controls.Add(Me.ComboBoxArg2IF)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CommandOperatorForm"
        Me.ShowIcon = False
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ComboBoxArg2IF As System.Windows.Forms.ComboBox
    Friend WithEvents LabelOperator As System.Windows.Forms.Label
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents ComboBoxField As System.Windows.Forms.ComboBox
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
End Class
