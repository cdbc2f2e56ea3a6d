<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChoiceNewStrategyForm
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChoiceNewStrategyForm))
        Me.LabelTemplatesStrategy = New System.Windows.Forms.Label()
        Me.ComboBoxTemplatesStrategy = New System.Windows.Forms.ComboBox()
        Me.RichTextBoxView = New System.Windows.Forms.RichTextBox()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.lblStrategyPreview = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelTemplatesStrategy
        '
        resources.ApplyResources(Me.LabelTemplatesStrategy, "LabelTemplatesStrategy")
        Me.LabelTemplatesStrategy.Name = "LabelTemplatesStrategy"
        '
        'ComboBoxTemplatesStrategy
        '
        Me.ComboBoxTemplatesStrategy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTemplatesStrategy.FormattingEnabled = True
        Me.ComboBoxTemplatesStrategy.Items.AddRange(New Object() {resources.GetString("ComboBoxTemplatesStrategy.Items"), resources.GetString("ComboBoxTemplatesStrategy.Items1"), resources.GetString("ComboBoxTemplatesStrategy.Items2"), resources.GetString("ComboBoxTemplatesStrategy.Items3"), resources.GetString("ComboBoxTemplatesStrategy.Items4"), resources.GetString("ComboBoxTemplatesStrategy.Items5")})
        resources.ApplyResources(Me.ComboBoxTemplatesStrategy, "ComboBoxTemplatesStrategy")
        Me.ComboBoxTemplatesStrategy.Name = "ComboBoxTemplatesStrategy"
        '
        'RichTextBoxView
        '
        resources.ApplyResources(Me.RichTextBoxView, "RichTextBoxView")
        Me.RichTextBoxView.Name = "RichTextBoxView"
        Me.RichTextBoxView.ReadOnly = True
        '
        'ButtonNext
        '
        resources.ApplyResources(Me.ButtonNext, "ButtonNext")
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.UseVisualStyleBackColor = True
        '
        'lblStrategyPreview
        '
        resources.ApplyResources(Me.lblStrategyPreview, "lblStrategyPreview")
        Me.lblStrategyPreview.Name = "lblStrategyPreview"
        '
        'ChoiceNewStrategyForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblStrategyPreview)
        Me.Controls.Add(Me.ButtonNext)
        Me.Controls.Add(Me.RichTextBoxView)
        Me.Controls.Add(Me.ComboBoxTemplatesStrategy)
        Me.Controls.Add(Me.LabelTemplatesStrategy)
        Me.MinimizeBox = False
        Me.Name = "ChoiceNewStrategyForm"
        Me.ShowIcon = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelTemplatesStrategy As Label
    Friend WithEvents ComboBoxTemplatesStrategy As ComboBox
    Friend WithEvents RichTextBoxView As RichTextBox
    Friend WithEvents ButtonNext As Button
    Friend WithEvents lblStrategyPreview As Label
End Class
