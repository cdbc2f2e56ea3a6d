Imports System.IO
Imports System.Windows.Forms
Imports BacktestingXLLibrary
Imports Microsoft.Win32
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The strategy editor, from the template chooser to the procedure in the workbook's code.</summary>
Public Class StrategyEditorTests

    ''' <summary>The installer's Path value, written under the very key string the library reads.</summary>
    Private Shared Sub SetPath(folder As String)
        ' CreateSubKey opens the key or creates it. The folder written here is where
        ' RunStrategyEditor looks for Strategys.INI.
        Registry.CurrentUser.CreateSubKey("Software\BRAREREL\BacktestingXLPro\").SetValue("Path", folder)
    End Sub

    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        ' Takes the first match of the recursive search; Part in ReportTests requires exactly one.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Answers the next count message boxes (Forms under Mono), recording their text.</summary>
    Private Shared Sub Answer(answer As DialogResult, seen As List(Of String), Optional count As Integer = 1)
        ' last remembers the box just answered, so a box still closing is not counted twice. Once
        ' count boxes have been answered the timer is disposed, and later boxes stay open.
        Dim timer As New Timer With {.Interval = 50}
        Dim last As Form = Nothing
        AddHandler timer.Tick,
            Sub()
                Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox") AndAlso f IsNot last)
                If box Is Nothing Then Return
                last = box
                count -= 1
                If count = 0 Then timer.Dispose()
                seen.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                ' Setting DialogResult on a modal form closes it with that result.
                box.DialogResult = answer
            End Sub
        timer.Start()
    End Sub

    Private Shared Function ModuleText(xl As Excel.Application, name As String) As String
        With xl.ActiveWorkbook.VBProject.VBComponents(name).CodeModule
            ' Lines joins all the module's lines with vbCrLf, which the asserts rely on.
            Return .Lines(1, .CountOfLines)
        End With
    End Function

    <Fact>
    Public Sub RunStrategyEditor_SavesTheChosenTemplateAsTheNextStrategy()
        Dim xl = NewExcel()
        ' The test output folder, from which the templates file is read.
        SetPath(AppDomain.CurrentDomain.BaseDirectory)
        Dim seen As New List(Of String)
        WhenOpen(Of ChoiceNewStrategyForm)(
            Sub(f)
                Find(Of ComboBox)(f, "ComboBoxTemplatesStrategy").SelectedItem = "Volume above limit"
                Find(Of Button)(f, "ButtonNext").PerformClick()
            End Sub)
        WhenOpen(Of EditManagerForm)(
            Sub(f)
                ' Queued before Save, so the single box that Save raises is answered OK.
                Answer(DialogResult.OK, seen)
                Find(Of Button)(f, "ButtonSave").PerformClick()
                f.Close()
            End Sub)
        ' Call lets a method of a newly created instance run as a statement.
        Call New BacktestingXLManager().RunStrategyEditor()

        Dim code = ModuleText(xl, "Strategies")
        ' The workbook has no Strategies module at the start, so the template is saved as
        ' Strategy01.
        Assert.StartsWith("Sub Strategy01()" & vbCrLf & "StrategyName = ""Volume above limit""", code)
        Assert.EndsWith("End Sub", code.TrimEnd())
        Assert.NotNull(xl.ActiveWorkbook.VBProject.References.Item("BacktestingXLpro"))
        Assert.Contains("Strategy01 strategy", seen.Single())
    End Sub

    <Fact>
    Public Sub RunStrategyEditor_WithoutTemplateFile_SaysFileNotFound()
        NewExcel()
        Dim folder = Path.Combine(Home, "no-templates")
        Directory.CreateDirectory(folder)
        SetPath(folder)
        Dim seen As New List(Of String)
        ' Two boxes come up in turn: the missing file, then the empty template list.
        Answer(DialogResult.OK, seen, 2)
        Call New BacktestingXLManager().RunStrategyEditor()
        ' The path follows "File not found:" with no space between them.
        Assert.Equal({"File not found:" & Path.Combine(folder, "Strategys.INI"), "There are no strategy templates available! "}, seen)
    End Sub

    <Fact>
    Public Sub ReadNextStrategyNumber_FollowsTheHighestNumberInAnyModule()
        Dim xl = NewExcel()
        Dim book As String = Nothing, component As String = Nothing, code As String = Nothing
        ' An empty project gives the active workbook, a Strategies module and Strategy01.
        Assert.True(New EditingVBE().ReadNextStrategyNumber(book, component, code))
        Assert.Equal({xl.ActiveWorkbook.Name, "Strategies", "Strategy01"}, {book, component, code})

        Dim components = xl.ActiveWorkbook.VBProject.VBComponents
        components.Add(Microsoft.Vbe.Interop.vbext_ComponentType.vbext_ct_StdModule).CodeModule.InsertLines(1, "Sub Strategy02()" & vbCrLf & "End Sub")
        Dim mine = components.Add(Microsoft.Vbe.Interop.vbext_ComponentType.vbext_ct_StdModule)
        mine.Name = "Mine"
        ' Mine holds the highest number, 5, even though it appears before 3. The next strategy is
        ' therefore Strategy06 in Mine, not in the module holding Strategy02.
        mine.CodeModule.InsertLines(1, "Sub Strategy05()" & vbCrLf & "End Sub" & vbCrLf & "Sub Strategy03()" & vbCrLf & "End Sub")
        Assert.True(New EditingVBE().ReadNextStrategyNumber(book, component, code))
        Assert.Equal({"Mine", "Strategy06"}, {component, code})
    End Sub

    <Fact>
    Public Sub SaveTextStrategy_ReplacesTheOldProcedure_AndRunsItAsACompileCheck()
        Dim xl = NewExcel()
        Dim strategies = xl.ActiveWorkbook.VBProject.VBComponents.Add(Microsoft.Vbe.Interop.vbext_ComponentType.vbext_ct_StdModule)
        strategies.Name = "Strategies"
        strategies.CodeModule.InsertLines(1, "' old one" & vbCrLf & "Sub Strategy01()" & vbCrLf & "Sell" & vbCrLf & "End Sub" & vbCrLf & "Sub Strategy02()" & vbCrLf & "End Sub")
        Dim editor As New EditingVBE With {.StrategyWorkBook = xl.ActiveWorkbook.Name, .StrategyCodeName = "Strategy01",
                                           .TextStrategy = "Sub Strategy01()" & vbCrLf & "Buy" & vbCrLf & "End Sub"}
        Assert.Equal(backEnum.IndexCodeSaveReturn.indexNotErrorCode, editor.SaveTextStrategy())
        ' The old Strategy01, with the comment line above it, is removed, and the new text is
        ' appended after Strategy02.
        Assert.Equal("Sub Strategy02()|End Sub|Sub Strategy01()|Buy|End Sub", ModuleText(xl, "Strategies").Replace(vbCrLf, "|"))

        ' Text whose procedure is not the strategy named: saved, but Run finds no such macro.
        editor.StrategyCodeName = "Strategy03"
        ' The text still declares Strategy01, so running Strategy03 fails, which reports a compile
        ' error.
        Assert.Equal(backEnum.IndexCodeSaveReturn.indexErrorCodeCompile, editor.SaveTextStrategy())
    End Sub

    <Fact>
    Public Sub AddIfAndAddCommand_InsertTheirTextAtTheCursor()
        NewExcel()
        ' Loads the language texts the form and its dialogs use.
        BacktestingXLManager.LoadAllConstantLanguage()
        Dim text As String = Nothing, afterCommand As String = Nothing
        Dim form As New EditManagerForm With {.textStrategy = "Sub Strategy01()" & vbCrLf & "Buy" & vbCrLf & "End Sub",
                                              .TypeRecordStrategy = backEnum.IndexTypeRocord.IndexNewStrategy}
        WhenOpen(Of EditManagerForm)(
            Sub(f)
                Dim box = Find(Of RichTextBox)(f, "RichTextBoxView")
                ' The caret sits right after "Buy"; the If block is inserted there on new lines.
                box.SelectionStart = box.Text.IndexOf("Buy") + 3
                ' Registered before the click because ButtonAddIF opens this dialog modally and
                ' blocks until it closes.
                WhenOpen(Of CommandIfForm)(
                    Sub(d)
                        Find(Of ComboBox)(d, "ComboBoxArg1IF").Text = "CL"
                        Find(Of ComboBox)(d, "ComboBoxCondition").SelectedItem = ">"
                        Find(Of ComboBox)(d, "ComboBoxArg2IF").Text = "OP"
                        Find(Of CheckBox)(d, "CheckBoxElse").Checked = False
                        Find(Of Button)(d, "ButtonAdd").PerformClick()
                    End Sub)
                Find(Of Button)(f, "ButtonAddIF").PerformClick()
                text = box.Text
                ' 16 is the length of "Sub Strategy01()", so the caret is placed at the end of the
                ' first line.
                box.SelectionStart = box.Text.IndexOf("Sub Strategy01()") + 16
                WhenOpen(Of CommandOperatorForm)(
                    Sub(d)
                        Find(Of ComboBox)(d, "ComboBoxField").Text = "Level"
                        Find(Of ComboBox)(d, "ComboBoxArg2IF").Text = "Rng(""G2"")"
                        Find(Of Button)(d, "ButtonAdd").PerformClick()
                    End Sub)
                Find(Of Button)(f, "ButtonAddCommand").PerformClick()
                afterCommand = box.Text
                ' Answers No to the box that comes up as the editor closes; its text is not kept.
                Answer(DialogResult.No, New List(Of String))
                f.Close()
            End Sub)
        form.ShowDialog()

        ' The RichTextBox breaks lines with vbLf alone. The If block gets a one-space body line
        ' and two blank lines after End If.
        Assert.Equal("Sub Strategy01()|Buy|If CL > OP Then| |End If|||End Sub", text.Replace(vbLf, "|"))
        Assert.StartsWith("Sub Strategy01()|Level = Rng(""G2"")||Buy|If CL > OP Then", afterCommand.Replace(vbLf, "|"))
    End Sub

    <Fact>
    Public Sub RunFormatText_IndentsBlocks_SpacesThemByTheTable_KeepsLabelsAndCalls()
        ' Empty lines are removed and indenting is 4 characters per level, applied to the whole
        ' text.
        Dim formatter As New EditingText With {.RemoveEmptyLines = True, .QuantityCharacters = 4, .IndentEntire = True}
        Dim sample = Join({"Sub Strategy01()", "      If CL > OP Then", "Buy", "", "   Else", "Again:  Sell", " End If", "End Sub"}, vbCrLf)
        ' The input's blank line is dropped. Blank lines appear at the start, after the Sub line,
        ' after the If line and at the end. Buy sits at level 2, and the label Again: stands alone
        ' at column 0 with Sell on its own indented line.
        Assert.Equal(Join({"", "Sub Strategy01()", "", "    If CL > OP Then", "", "        Buy", "    Else", "Again:", "        Sell", "    End If", "End Sub", ""}, vbCrLf),
                     formatter.RunFormatText(sample))
        ' A Friend procedure, like a Public one, starts again at the first level below a blank line.
        Assert.Equal(Join({"", "Friend Sub Helper()", "    Buy", "End Sub", ""}, vbCrLf),
                     formatter.RunFormatText(Join({"Friend Sub Helper()", "Buy", "End Sub"}, vbCrLf)))
    End Sub

End Class
