<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateDetailedReportForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateDetailedReportForm))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DataGridViewAllDataSeries = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ButtonVBAEditor = New System.Windows.Forms.Button()
        Me.ButtonEditStrategy = New System.Windows.Forms.Button()
        Me.ButtonAddNewSrtategy = New System.Windows.Forms.Button()
        Me.DataGridViewStrategy = New System.Windows.Forms.DataGridView()
        Me.Column4 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ButtonAutoFind = New System.Windows.Forms.Button()
        Me.ButtonStart = New System.Windows.Forms.Button()
        Me.ButtonSettings = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridViewAllDataSeries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridViewStrategy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.TabPage1.Controls.Add(Me.DataGridViewAllDataSeries)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DataGridViewAllDataSeries
        '
        Me.DataGridViewAllDataSeries.AllowUserToAddRows = False
        Me.DataGridViewAllDataSeries.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.DataGridViewAllDataSeries, "DataGridViewAllDataSeries")
        Me.DataGridViewAllDataSeries.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridViewAllDataSeries.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewAllDataSeries.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column8})
        Me.DataGridViewAllDataSeries.Name = "DataGridViewAllDataSeries"
        Me.DataGridViewAllDataSeries.RowHeadersVisible = False
        '
        'Column1
        '
        Me.Column1.Frozen = True
        resources.ApplyResources(Me.Column1, "Column1")
        Me.Column1.Name = "Column1"
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'Column2
        '
        Me.Column2.Frozen = True
        resources.ApplyResources(Me.Column2, "Column2")
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'Column3
        '
        resources.ApplyResources(Me.Column3, "Column3")
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'Column8
        '
        resources.ApplyResources(Me.Column8, "Column8")
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ButtonVBAEditor)
        Me.TabPage2.Controls.Add(Me.ButtonEditStrategy)
        Me.TabPage2.Controls.Add(Me.ButtonAddNewSrtategy)
        Me.TabPage2.Controls.Add(Me.DataGridViewStrategy)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ButtonVBAEditor
        '
        resources.ApplyResources(Me.ButtonVBAEditor, "ButtonVBAEditor")
        Me.ButtonVBAEditor.Name = "ButtonVBAEditor"
        Me.ButtonVBAEditor.UseVisualStyleBackColor = True
        '
        'ButtonEditStrategy
        '
        resources.ApplyResources(Me.ButtonEditStrategy, "ButtonEditStrategy")
        Me.ButtonEditStrategy.Name = "ButtonEditStrategy"
        Me.ButtonEditStrategy.UseVisualStyleBackColor = True
        '
        'ButtonAddNewSrtategy
        '
        resources.ApplyResources(Me.ButtonAddNewSrtategy, "ButtonAddNewSrtategy")
        Me.ButtonAddNewSrtategy.Name = "ButtonAddNewSrtategy"
        Me.ButtonAddNewSrtategy.UseVisualStyleBackColor = True
        '
        'DataGridViewStrategy
        '
        Me.DataGridViewStrategy.AllowUserToAddRows = False
        Me.DataGridViewStrategy.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.DataGridViewStrategy, "DataGridViewStrategy")
        Me.DataGridViewStrategy.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridViewStrategy.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewStrategy.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column4, Me.Column5, Me.Column6, Me.Column9, Me.Column7})
        Me.DataGridViewStrategy.Name = "DataGridViewStrategy"
        Me.DataGridViewStrategy.RowHeadersVisible = False
        '
        'Column4
        '
        Me.Column4.Frozen = True
        resources.ApplyResources(Me.Column4, "Column4")
        Me.Column4.Name = "Column4"
        Me.Column4.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'Column5
        '
        Me.Column5.Frozen = True
        resources.ApplyResources(Me.Column5, "Column5")
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        '
        'Column6
        '
        resources.ApplyResources(Me.Column6, "Column6")
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        '
        'Column9
        '
        resources.ApplyResources(Me.Column9, "Column9")
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        '
        'Column7
        '
        resources.ApplyResources(Me.Column7, "Column7")
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        '
        'ButtonAutoFind
        '
        resources.ApplyResources(Me.ButtonAutoFind, "ButtonAutoFind")
        Me.ButtonAutoFind.Name = "ButtonAutoFind"
        Me.ButtonAutoFind.UseVisualStyleBackColor = True
        '
        'ButtonStart
        '
        resources.ApplyResources(Me.ButtonStart, "ButtonStart")
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.UseVisualStyleBackColor = True
        '
        'ButtonSettings
        '
        resources.ApplyResources(Me.ButtonSettings, "ButtonSettings")
        Me.ButtonSettings.Name = "ButtonSettings"
        Me.ButtonSettings.UseVisualStyleBackColor = True
        '
        'CreateDetailedReportForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonSettings)
        Me.Controls.Add(Me.ButtonStart)
        Me.Controls.Add(Me.ButtonAutoFind)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "CreateDetailedReportForm"
        Me.ShowIcon = False
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DataGridViewAllDataSeries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DataGridViewStrategy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents DataGridViewAllDataSeries As DataGridView
    Friend WithEvents DataGridViewStrategy As DataGridView
    Friend WithEvents ButtonStart As Button
    Friend WithEvents Column1 As DataGridViewCheckBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Friend WithEvents Column3 As DataGridViewTextBoxColumn
    Friend WithEvents Column8 As DataGridViewTextBoxColumn
    Friend WithEvents ButtonEditStrategy As Button
    Friend WithEvents ButtonAddNewSrtategy As Button
    Friend WithEvents Column4 As DataGridViewCheckBoxColumn
    Friend WithEvents Column5 As DataGridViewTextBoxColumn
    Friend WithEvents Column6 As DataGridViewTextBoxColumn
    Friend WithEvents Column9 As DataGridViewTextBoxColumn
    Friend WithEvents Column7 As DataGridViewTextBoxColumn
    Friend WithEvents ButtonAutoFind As Button
    Friend WithEvents ButtonVBAEditor As Button
    Friend WithEvents ButtonSettings As Button
End Class
