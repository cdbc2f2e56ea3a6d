<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EditManagerForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditManagerForm))
        Me.RichTextBoxView = New System.Windows.Forms.RichTextBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonRefreshText = New System.Windows.Forms.Button()
        Me.ButtonAddIF = New System.Windows.Forms.Button()
        Me.ButtonAddCommand = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LabelSymbols = New System.Windows.Forms.Label()
        Me.NumericUpDownCompactWrappedLines = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxCompactWrappedLines = New System.Windows.Forms.CheckBox()
        Me.LabelSpace = New System.Windows.Forms.Label()
        Me.NumericUpDownQuantityCharacters = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxIndent = New System.Windows.Forms.CheckBox()
        Me.CheckBoxRemoveEmptyLines = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFormatText = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.NumericUpDownCompactWrappedLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownQuantityCharacters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RichTextBoxView
        '
        resources.ApplyResources(Me.RichTextBoxView, "RichTextBoxView")
        Me.RichTextBoxView.Name = "RichTextBoxView"
        '
        'ButtonSave
        '
        resources.ApplyResources(Me.ButtonSave, "ButtonSave")
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonRefreshText
        '
        resources.ApplyResources(Me.ButtonRefreshText, "ButtonRefreshText")
        Me.ButtonRefreshText.Name = "ButtonRefreshText"
        Me.ButtonRefreshText.UseVisualStyleBackColor = True
        '
        'ButtonAddIF
        '
        resources.ApplyResources(Me.ButtonAddIF, "ButtonAddIF")
        Me.ButtonAddIF.Name = "ButtonAddIF"
        Me.ButtonAddIF.UseVisualStyleBackColor = True
        '
        'ButtonAddCommand
        '
        resources.ApplyResources(Me.ButtonAddCommand, "ButtonAddCommand")
        Me.ButtonAddCommand.Name = "ButtonAddCommand"
        Me.ButtonAddCommand.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.RichTextBoxView)
        Me.TabPage1.Controls.Add(Me.ButtonRefreshText)
        Me.TabPage1.Controls.Add(Me.ButtonAddIF)
        Me.TabPage1.Controls.Add(Me.ButtonAddCommand)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LabelSymbols)
        Me.TabPage2.Controls.Add(Me.NumericUpDownCompactWrappedLines)
        Me.TabPage2.Controls.Add(Me.CheckBoxCompactWrappedLines)
        Me.TabPage2.Controls.Add(Me.LabelSpace)
        Me.TabPage2.Controls.Add(Me.NumericUpDownQuantityCharacters)
        Me.TabPage2.Controls.Add(Me.CheckBoxIndent)
        Me.TabPage2.Controls.Add(Me.CheckBoxRemoveEmptyLines)
        Me.TabPage2.Controls.Add(Me.CheckBoxFormatText)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LabelSymbols
        '
        resources.ApplyResources(Me.LabelSymbols, "LabelSymbols")
        Me.LabelSymbols.Name = "LabelSymbols"
        '
        'NumericUpDownCompactWrappedLines
        '
        resources.ApplyResources(Me.NumericUpDownCompactWrappedLines, "NumericUpDownCompactWrappedLines")
        Me.NumericUpDownCompactWrappedLines.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NumericUpDownCompactWrappedLines.Minimum = New Decimal(New Integer() {40, 0, 0, 0})
        Me.NumericUpDownCompactWrappedLines.Name = "NumericUpDownCompactWrappedLines"
        Me.NumericUpDownCompactWrappedLines.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'CheckBoxCompactWrappedLines
        '
        resources.ApplyResources(Me.CheckBoxCompactWrappedLines, "CheckBoxCompactWrappedLines")
        Me.CheckBoxCompactWrappedLines.Checked = True
        Me.CheckBoxCompactWrappedLines.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxCompactWrappedLines.Name = "CheckBoxCompactWrappedLines"
        Me.CheckBoxCompactWrappedLines.UseVisualStyleBackColor = True
        '
        'LabelSpace
        '
        resources.ApplyResources(Me.LabelSpace, "LabelSpace")
        Me.LabelSpace.Name = "LabelSpace"
        '
        'NumericUpDownQuantityCharacters
        '
        resources.ApplyResources(Me.NumericUpDownQuantityCharacters, "NumericUpDownQuantityCharacters")
        Me.NumericUpDownQuantityCharacters.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownQuantityCharacters.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownQuantityCharacters.Name = "NumericUpDownQuantityCharacters"
        Me.NumericUpDownQuantityCharacters.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'CheckBoxIndent
        '
        resources.ApplyResources(Me.CheckBoxIndent, "CheckBoxIndent")
        Me.CheckBoxIndent.Checked = True
        Me.CheckBoxIndent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxIndent.Name = "CheckBoxIndent"
        Me.CheckBoxIndent.UseVisualStyleBackColor = True
        '
        'CheckBoxRemoveEmptyLines
        '
        resources.ApplyResources(Me.CheckBoxRemoveEmptyLines, "CheckBoxRemoveEmptyLines")
        Me.CheckBoxRemoveEmptyLines.Checked = True
        Me.CheckBoxRemoveEmptyLines.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxRemoveEmptyLines.Name = "CheckBoxRemoveEmptyLines"
        Me.CheckBoxRemoveEmptyLines.UseVisualStyleBackColor = True
        '
        'CheckBoxFormatText
        '
        resources.ApplyResources(Me.CheckBoxFormatText, "CheckBoxFormatText")
        Me.CheckBoxFormatText.Checked = True
        Me.CheckBoxFormatText.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxFormatText.Name = "CheckBoxFormatText"
        Me.CheckBoxFormatText.UseVisualStyleBackColor = True
        '
        'EditManagerForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ButtonSave)
        Me.MinimizeBox = False
        Me.Name = "EditManagerForm"
        Me.ShowIcon = False
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.NumericUpDownCompactWrappedLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownQuantityCharacters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RichTextBoxView As RichTextBox
    Friend WithEvents ButtonSave As Button
    Friend WithEvents ButtonRefreshText As Button
    Friend WithEvents ButtonAddIF As Button
    Friend WithEvents ButtonAddCommand As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents LabelSpace As Label
    Friend WithEvents NumericUpDownQuantityCharacters As NumericUpDown
    Friend WithEvents CheckBoxIndent As CheckBox
    Friend WithEvents CheckBoxRemoveEmptyLines As CheckBox
    Friend WithEvents CheckBoxFormatText As CheckBox
    Friend WithEvents LabelSymbols As Label
    Friend WithEvents NumericUpDownCompactWrappedLines As NumericUpDown
    Friend WithEvents CheckBoxCompactWrappedLines As CheckBox
End Class
