Imports MlRuntime

Public Class CommandIfForm

#Region "Properties"

    ''' <summary> Operand List</summary>
    Public Property OperandList As List(Of String)

    ''' <summary> Form Location</summary>
    Public Property FormLocationValue As Point
        Get
            Return locationValue
        End Get
        Set(value As Point)
            locationValue = value
        End Set
    End Property
    Private locationValue As Point

    ''' <summary> Return value of IF Command </summary>
    Public Property TextIFCommand As String

#End Region

#Region "Form Events"

    ''' <summary> Form Shown event </summary>
    Private Sub CommandIfForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Initializa variable with setting
        Dim settings = My.Settings

        'Set location form 
        Me.Location = FormLocationValue

        ' Laod param
        LoadFields()

        'Get value Checkbox elsa from settings
        CheckBoxElse.Checked = settings.CheckBoxElse
        ' The stored index must be -1 or one of the eight fixed conditions. Any other value makes
        ' SelectedIndex throw. It is set after LoadFields so the operand lists are filled first.
        ComboBoxCondition.SelectedIndex = settings.ComboBoxCondition

        ' Enable Else Statement
        EnableElseStatements()
    End Sub

    Private Sub LoadFields()
        ' Any error while loading the operand lists is ignored, and the dialog still opens.
        Try
            ' Load Operand
            LoadComboBoxOfList(ComboBoxArg1IF, OperandList)
            LoadComboBoxOfList(ComboBoxArg2IF, OperandList)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SaveAppSettings()

        ' Initializa variable with setting
        Dim settings = My.Settings

        'Save value Checkbox elsa from settings
        settings.CheckBoxElse = CheckBoxElse.Checked
        ' Settings are saved only on a successful Add, so closing the dialog any other way keeps
        ' the previous choices.
        settings.ComboBoxCondition = ComboBoxCondition.SelectedIndex

        settings.Save()
    End Sub

    ''' <summary> Click on button add </summary>
    Private Sub ButtonAdd_Click(sender As Object, e As EventArgs) Handles ButtonAdd.Click

        ' Check Control 
        If CheckComboBoxNullOrEmpty(ComboBoxArg1IF, LabelIF) = False Then
            Exit Sub
        End If
        ' Checks stop at the first failure, so only one error marker is set per click. The
        ' reserved-name checks assume both operands are non-empty.
        If CheckComboBoxNullOrEmpty(ComboBoxArg2IF, LabelIF) = False Then
            Exit Sub
        End If

        ' Check For RezervFields
        If CheckRezervFields(ComboBoxArg1IF, ComboBoxArg1IF.Text) = False Then
            Exit Sub
        End If

        ' Check For RezervFields
        If CheckRezervFields(ComboBoxArg2IF, ComboBoxArg2IF.Text) = False Then
            Exit Sub
        End If

        ' Save Settings
        SaveAppSettings()

        ' Generator Text
        GeneratorTextIfCommand()

        ' TextIFCommand is set only on this path, so a close without Add leaves it Nothing.
        Me.Close()
    End Sub

    ''' <summary> Constructor of form</summary>
    Public Sub New()
        InitializeComponent()
        TextIFCommand = Nothing
        ' LanguageChanged is a shared event and holds a reference to this form. The Disposed
        ' handler removes it again, so the form is not kept alive and called after it is gone.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

#End Region

#Region "Check Functions"

    ''' <summary> Check Combox empty or null </summary>
    Private Function CheckComboBoxNullOrEmpty(ByRef FieldTextBox As ComboBox, ByRef FieldLabel As Label) As Boolean

        ' Initialization variable for check result
        Dim result As Boolean = False

        ' Error Check
        If String.IsNullOrEmpty(FieldTextBox.Text) Then

            ' Echo Error
            ErrorProvider.SetError(FieldTextBox, Replace(TextErrorField, "TEXTREPLICATE", FieldLabel.Text))

        Else
            ' Echo Reset Error
            ErrorProvider.SetError(FieldTextBox, String.Empty)

            ' Set Result to True
            result = True
        End If

        Return result
    End Function

    ''' <summary> Check Rezervfield  </summary>
    Private Function CheckRezervFields(ByRef FieldTextBox As ComboBox, ByRef Text As String) As Boolean

        ' Initialization variable for check result
        Dim result As Boolean = False

        ' Error Check
        If (RichTextBoxColor.RezervFieldsCommand(Text) Or RichTextBoxColor.RezervFields(Text)) Then

            ' Echo Error
            ErrorProvider.SetError(FieldTextBox, Replace(TextErrorRezervField, "TEXTREPLICATE", Text))

        Else
            ' Echo Reset Error
            ErrorProvider.SetError(FieldTextBox, String.Empty)

            ' Set Result to True
            result = True
        End If

        Return result
    End Function

    Private Sub My_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxArg2IF.TextChanged, ComboBoxArg1IF.TextChanged
        ' Editing an operand clears its marker at once, so an old error does not stay shown.
        ErrorProvider.SetError(sender, String.Empty)
    End Sub

#End Region

#Region "Generator Function"

    ''' <summary> Generator text of IF Command </summary>
    Private Sub GeneratorTextIfCommand()

        'Text for if 
        Dim textForif As String = "If"

        ' Set Arg1
        If Not String.IsNullOrEmpty(ComboBoxArg1IF.Text) Then
            ' Both operands are non-empty here after the checks, so the placeholders apply only if
            ' this is called from elsewhere. Example: a, ">", b with Else gives "If a > b Then", "
            ' ", " Else ", " ", "End If" on separate lines.
            textForif += " " + ComboBoxArg1IF.Text + " "
        Else
            textForif += " conditionA "
        End If

        'Set Condition 
        textForif += ComboBoxCondition.Text + " "

        ' Set Arg2
        If Not String.IsNullOrEmpty(ComboBoxArg2IF.Text) Then
            textForif += ComboBoxArg2IF.Text + " "
        Else
            textForif += "conditionB "
        End If

        ' Set Then 
        textForif += "Then" + vbNewLine + " " + vbNewLine

        ' Check Checkbox Else
        If CheckBoxElse.Checked Then textForif += " Else " + vbNewLine + " " + vbNewLine

        ' Set End If
        textForif += "End If" + vbNewLine

        ' Set Type Command
        TextIFCommand = textForif
    End Sub


#End Region

#Region "Setting Form Fucntion"

    ''' <summary> Checkbox  </summary>
    Private Sub CheckBoxElse_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxElse.CheckedChanged
        EnableElseStatements()
    End Sub

    ''' <summary>
    ''' This is also called from Shown, because restoring Checked to its current value raises no
    ''' CheckedChanged.
    ''' </summary>
    Private Sub EnableElseStatements()

        Dim value As Boolean = False

        ' Check Else Checkbox 
        If CheckBoxElse.Checked Then
            value = True
        End If

        ' Enable Else Statements lable
        LabelElseStatements.Enabled = value

    End Sub
#End Region

#Region "Multi language"
    ''' <summary> Update text on controls when changed language </summary>
    Protected Overridable Sub ml_UpdateControls()

        ' reference translations here to automatically update on language change, if Not, just leave the control setting empty
        Me.ButtonAdd.Text = ml_string(31, "Add")
        Me.LabelElseStatements.Text = ml_string(33, "[ Else Statements ]")
        Me.LabelEndIf.Text = ml_string(30, "End If")
        ' LabelIF.Text also goes into the empty-operand error message, so it is translated there
        ' too.
        Me.LabelIF.Text = ml_string(19, "IF")
        Me.LabelStatements.Text = ml_string(32, "[ Statements ]")
        Me.LabelThen.Text = ml_string(28, "Then")

    End Sub

#End Region

#Region "Dispose"

    Private Sub CommandIfForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Remove language change event
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub
#End Region

End Class
