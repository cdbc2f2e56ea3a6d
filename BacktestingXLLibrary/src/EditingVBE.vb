' Keeps strategy procedures as VBA code inside an Excel workbook's VBA project, working through
' the VBE interop object model. The four properties choose the workbook, the module and the
' procedure. Each method looks up the workbook by StrategyWorkBook and finds the module by a
' case-insensitive name match. SaveTextStrategy runs a fixed sequence: make sure the module
' exists, delete the old procedure, append TextStrategy, make sure the BacktestingXLpro reference
' is present, then run the procedure by name. ReadTextStrategy returns a procedure's lines,
' ReadNextStrategyNumber proposes the next StrategyNN name in the active workbook, and
' ActivateStrategyWindowsBook opens the module in the editor.
Imports Microsoft.Office.Interop
Imports Microsoft.Vbe.Interop

Public Class EditingVBE

    ''' <summary>
    ''' Key into MyExcel.Workbooks; it also forms the Application.Run qualifier and the start of the
    ''' editor window caption pattern.
    ''' </summary>
    Private _StrategyWorkBook As String
    Property StrategyWorkBook() As String
        Get
            Return _StrategyWorkBook
        End Get
        Set(ByVal Value As String)
            _StrategyWorkBook = Value
        End Set
    End Property

    ''' <summary>
    ''' Matched with StrComp in Text mode, so "strategies" and "Strategies" name the same module;
    ''' New sets the default from ml_string(152).
    ''' </summary>
    Private _VBComponentName As String
    Property VBComponentName() As String
        Get
            Return _VBComponentName
        End Get
        Set(ByVal Value As String)
            _VBComponentName = Value
        End Set
    End Property

    ''' <summary>
    ''' Procedure name used for Find, ProcStartLine, ProcCountLines and Application.Run.
    ''' </summary>
    Private _StrategyCodeName As String
    Property StrategyCodeName() As String
        Get
            Return _StrategyCodeName
        End Get
        Set(ByVal Value As String)
            _StrategyCodeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Appended as is by SaveTextStrategy; ReadTextStrategy returns its text rather than storing it
    ''' here.
    ''' </summary>
    Private _TextStrategy As String
    Property TextStrategy() As String
        Get
            Return _TextStrategy
        End Get
        Set(ByVal Value As String)
            _TextStrategy = Value
        End Set
    End Property

    '' ============= ================== =============

    Public Sub ActivateStrategyWindowsBook()
        ' Any exception, such as an unknown workbook name, is swallowed, so the caller gets no
        ' signal either way.
        Try
            Dim App As Excel.Application = MyExcelProperties.MyExcel.Application()

            ' The module is created first when missing, so ShowVBComponentName always has a code
            ' pane to open.
            If Me.CreateComponentName = True Then
                Me.ShowVBComponentName()
            End If

            App = Nothing
        Catch ex1 As System.Exception
        End Try
    End Sub

    '' ============= ================== =============
    Private Function CreateComponentName() As Boolean
        ' Returns True when the module was found or added, and False only after an exception has
        ' been shown in a message box.
        CreateComponentName = False
        Try
            Dim ReturnValue As Boolean = False
            Dim VBC As Microsoft.Vbe.Interop.VBComponent
            Dim Book As Excel.Workbook

            '' получение VBA объекта листа
            Book = MyExcelProperties.MyExcel.Workbooks(Me.StrategyWorkBook)
            ' The loop does not stop at a match, so VBC ends as the last component whose name
            ' matches.
            For Each Component As Microsoft.Vbe.Interop.VBComponent In Book.VBProject.VBComponents
                If Not Component Is Nothing Then
                    If StrComp(Component.Name, Me.VBComponentName, CompareMethod.Text) = 0 Then
                        VBC = Component
                        ReturnValue = True
                    End If
                End If
            Next

            '' имени листа свой код нет - добавляем код модулю
            If ReturnValue = False Then
                ' Adds a standard module only when no name matched; if the VBA project cannot be
                ' reached, the exception goes to the Catch below.
                VBC = Book.VBProject.VBComponents.Add(Microsoft.Vbe.Interop.vbext_ComponentType.vbext_ct_StdModule)
                ' An invalid module name makes this assignment throw, which the Catch reports and
                ' turns into a False result.
                VBC.Name = Me.VBComponentName
            End If

            CreateComponentName = True
        Catch ex1 As System.Exception
            MsgBox(ex1.Message, MsgBoxStyle.Critical, "BacktestingXL Pro")
        End Try
    End Function

    '' ============= ================== =============
    Private Function ShowVBComponentName() As Boolean
        ShowVBComponentName = False
        Try
            Dim Book As Excel.Workbook = MyExcelProperties.MyExcel.Workbooks(Me.StrategyWorkBook)
            Dim VBE As Microsoft.Vbe.Interop.VBE = Book.Application.VBE

            Dim i As Integer
            ' Each Cast(Of Object).ElementAtOrDefault(i) call enumerates the Windows collection
            ' again and is late bound. With workbook "Book1.xlsm", a caption such as "Book1.xlsm -
            ' Strategies (Code)" fits the Like pattern because of the trailing *.
            For i = 0 To VBE.Windows.Count - 1
                If VBE.Windows.Cast(Of Object)().ElementAtOrDefault(i).Caption Like Me.StrategyWorkBook & " - Strategies*" Then
                    VBE.Windows.Cast(Of Object)().ElementAtOrDefault(i).Visible = True
                    VBE.Windows.Cast(Of Object)().ElementAtOrDefault(i).WindowState = Microsoft.Vbe.Interop.vbext_WindowState.vbext_ws_Normal
                    VBE.Windows.Cast(Of Object)().ElementAtOrDefault(i).SetFocus()
                End If
            Next

            Dim VBP As Microsoft.Vbe.Interop.VBProject = Book.VBProject
            ' This second pass opens the code pane of the matching module even when the first loop
            ' found no window.
            For iCount As Integer = 0 To VBP.VBComponents.Count() - 1
                Dim txt As String = VBP.VBComponents.Cast(Of Object)().ElementAtOrDefault(iCount).Name
                If StrComp(txt, Me.VBComponentName, CompareMethod.Text) = 0 Then
                    VBP.VBComponents.Cast(Of Object)().ElementAtOrDefault(iCount).CodeModule.CodePane.Show()
                End If
            Next iCount
            VBP = Nothing

            ' Returns the main editor window to normal size, so a minimized editor becomes
            ' visible.
            VBE.MainWindow.WindowState = Microsoft.Vbe.Interop.vbext_WindowState.vbext_ws_Normal
            VBE = Nothing

            ' True only when no exception occurred; ActivateStrategyWindowsBook ignores this
            ' value.
            ShowVBComponentName = True
        Catch ex1 As System.Exception
        End Try
    End Function

    '' ============= ================== =============
    Public Function SaveTextStrategy() As backEnum.IndexCodeSaveReturn
        ' This default also stands when CreateComponentName returns False, since that failure has
        ' already been shown to the user.
        SaveTextStrategy = backEnum.IndexCodeSaveReturn.indexErrorCode
        Try

            '' проверка имени а ннепустую в листе
            If Me.CreateComponentName = True Then

                '' удаление старого кода
                Me.DeleteTextStrategy()

                '' получение VBA объекта листа
                Dim Book As Excel.Workbook = MyExcelProperties.MyExcel.Workbooks(Me.StrategyWorkBook)
                Dim VBC As Microsoft.Vbe.Interop.VBComponent
                For Each VBC In Book.VBProject.VBComponents
                    If Not VBC Is Nothing Then
                        If StrComp(VBC.Name, Me.VBComponentName, CompareMethod.Text) = 0 Then
                            With VBC
                                Dim LengthCode As Integer = .CodeModule.CountOfLines + 1
                                ' The old procedure was removed just above, so saving again
                                ' replaces the procedure instead of adding a second copy;
                                ' DeleteTextStrategy's result is not checked.
                                .CodeModule.InsertLines(LengthCode, Me.TextStrategy)
                            End With
                        End If
                    End If
                Next

                '' проверка ссылки на BacktestingXLpro.xlam
                If Me.CheckReferencesXLA = False Then
                    ' The reference is ensured before the run, so calls into the add-in from the
                    ' new code can resolve.
                    SaveTextStrategy = backEnum.IndexCodeSaveReturn.indexErrorReferenseXLA
                    Exit Function
                End If

                '' компиляция маркоса
                If Me.RunCompileMacros = False Then
                    SaveTextStrategy = backEnum.IndexCodeSaveReturn.indexErrorCodeCompile
                    Exit Function
                End If

                SaveTextStrategy = backEnum.IndexCodeSaveReturn.indexNotErrorCode
            End If

            '' есть то ошибка 
        Catch ex1 As System.Exception
            ' Unexpected errors, such as a missing workbook, are shown here and mapped to
            ' indexErrorCode.
            MsgBox(ex1.Message, MsgBoxStyle.Critical, "BacktestingXL Pro")
            SaveTextStrategy = backEnum.IndexCodeSaveReturn.indexErrorCode
        End Try
    End Function

    '' ============= ================== =============
    Private Function RunCompileMacros() As Boolean
        RunCompileMacros = False
        Try
            'Use Application VBA's Run function
            With MyExcelProperties.MyExcel.Application
                ' Builds a qualified name such as 'Book1.xlsm'!Strategy03; the quotes let workbook
                ' names with spaces resolve.
                .Run("'" & Me.StrategyWorkBook & "'" & "!" & Me.StrategyCodeName) 'Run macro
            End With
            ' Reached only if Run returned without throwing.
            RunCompileMacros = True
        Catch ex1 As System.Exception
        End Try
    End Function


    '' ============= ================== =============
    Private Function RunCompileMacrosTest() As Boolean
        Try
            Dim ms As Object = CreateObject("MSScriptControl.ScriptControl")

            ms.Language = "vbscript"
            ms.AddObject("ThisWorkbook")

            Dim Code As String = "sub Activate()" & vbNewLine & _
            "ThisWorkbook.Sheets(1).Activate" & vbNewLine & _
            "sdl5,u.7jf y;y54 'синтаксическая ошибка" & vbNewLine & _
            "End Sub"

            ms.AddCode(Code)

            ms.Run("Activate")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function


    '' ============= ================== =============
    Private Function CheckReferencesXLA() As Boolean
        ' Returns True when the reference was found or added; it is False after an exception,
        ' which SaveTextStrategy maps to indexErrorReferenseXLA.
        CheckReferencesXLA = False
        Try
            Dim ReturnValue As Boolean = False

            '' получение VBA объекта листа
            Dim Book As Excel.Workbook = MyExcelProperties.MyExcel.Workbooks(Me.StrategyWorkBook)

            '' перебор ссылок
            Dim References As Microsoft.Vbe.Interop.References = Book.VBProject.References
            ' The VBE References collection is 1-based, hence 1 To Count.
            For Counter As Integer = 1 To References.Count
                Dim NameReference As String = Nothing
                NameReference = References.Item(Counter).Name()

                ' Compares the reference's project Name, not its file path.
                If StrComp("BacktestingXLpro", NameReference, CompareMethod.Text) = 0 Then
                    ReturnValue = True
                    Exit For
                End If
            Next Counter

            '' добавление ссылки на BacktestingXLpro.xlam
            If ReturnValue = False Then
                ' Runs only when no reference named BacktestingXLpro was found; if AddFromFile
                ' fails, the Catch shows the message.
                References.AddFromFile("BacktestingXLpro.xlam")
            End If

            '' освобождение объектов
            References = Nothing
            Book = Nothing

            CheckReferencesXLA = True
        Catch ex1 As System.Exception
            MsgBox(ex1.Message, MsgBoxStyle.Critical, "BacktestingXL Pro")
        End Try
    End Function

    '' ============= ================== =============
    Private Function DeleteTextStrategy() As Boolean
        DeleteTextStrategy = False
        Try

            '' получение VBA объекта листа
            Dim Book As Excel.Workbook = MyExcelProperties.MyExcel.Workbooks(Me.StrategyWorkBook)
            Dim VBC As Microsoft.Vbe.Interop.VBComponent
            For Each VBC In Book.VBProject.VBComponents
                If Not VBC Is Nothing Then
                    If StrComp(VBC.Name, Me.VBComponentName, CompareMethod.Text) = 0 Then

                        '' удаляем код с блокнота
                        With VBC
                            Dim begline As Integer = 1
                            Dim begcol As Integer = 1
                            Dim endline As Integer = VBC.CodeModule.CountOfLines
                            ' Find takes these positions ByRef; a column of 9999 lets the search
                            ' span each whole line.
                            Dim endcol As Integer = 9999
                            ' Find is a plain text search, so any occurrence of the name counts.
                            ' If no procedure of that name exists, ProcStartLine throws and the
                            ' method returns False.
                            If .CodeModule.Find(Me.StrategyCodeName, begline, begcol, endline, endcol) = True Then
                                Dim ProcStartLine As Integer = VBC.CodeModule.ProcStartLine(Me.StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)
                                Dim ProcCountLines As Integer = VBC.CodeModule.ProcCountLines(Me.StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)
                                ' The range from ProcStartLine and ProcCountLines includes comment
                                ' and blank lines just above the procedure, so these are deleted
                                ' with it.
                                .CodeModule.DeleteLines(ProcStartLine, ProcCountLines)
                            End If
                        End With
                    End If
                End If
            Next

            DeleteTextStrategy = True
        Catch ex1 As System.Exception
        End Try
    End Function

    '' ============= ================== =============
    Public Function ReadTextStrategy() As String
        ' Nothing is returned when the module or procedure is not found, or when an exception
        ' occurs.
        ReadTextStrategy = Nothing
        Try
            Dim listCodeLines As New List(Of String)
            Dim TextStrategy As String = Nothing

            '' очистка листа
            listCodeLines.Clear()

            '' определение  номера стратегии
            Dim Book As Excel.Workbook = MyExcelProperties.MyExcel.Workbooks(Me.StrategyWorkBook)
            Dim VBC As Microsoft.Vbe.Interop.VBComponent
            For Each VBC In Book.VBProject.VBComponents
                If Not VBC Is Nothing Then
                    If StrComp(VBC.Name, Me.VBComponentName, CompareMethod.Text) = 0 Then

                        '' выбор тела стратегии с блокнота
                        With VBC
                            Dim begline As Integer = 1
                            Dim begcol As Integer = 1
                            Dim endline As Integer = VBC.CodeModule.CountOfLines
                            Dim endcol As Integer = 9999
                            If .CodeModule.Find(Me.StrategyCodeName, begline, begcol, endline, endcol) = True Then
                                Dim proc_start_line As Integer = VBC.CodeModule.ProcStartLine(Me.StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)
                                Dim proc_count_lines As Integer = VBC.CodeModule.ProcCountLines(Me.StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)
                                For codeline As Integer = proc_start_line To (proc_start_line + proc_count_lines - 1)
                                    ' The default Lines(start, count) property with count 1
                                    ' returns just that single line's text.
                                    listCodeLines.Add(VBC.CodeModule(codeline, 1))
                                Next codeline
                            End If
                        End With

                        '' вывод стратегии
                        If listCodeLines.Count > 0 Then
                            For Each itmx As String In listCodeLines
                                ' Each line gets vbCrLf, so the result ends with one. Concat
                                ' treats the initial Nothing as empty.
                                TextStrategy = String.Concat(TextStrategy, itmx, vbCrLf)
                            Next
                            ReadTextStrategy = TextStrategy
                        End If

                    End If
                End If
            Next
            Book = Nothing
        Catch ex1 As System.Exception
        End Try
    End Function

    '' ============= ================== =============
    Public Function ReadNextStrategyNumber(ByRef StrategyBookName As String, ByRef VBComponentName As String, ByRef StrategyCodeName As String) As Boolean
        ' All three results come back through the ByRef arguments. The return value is True unless
        ' an exception occurred.
        ReadNextStrategyNumber = False
        Try
            Dim listCodeLines As New List(Of String)
            Dim TextStrategy As String = Nothing

            '' очистка листа
            listCodeLines.Clear()

            '' определение  номера стратегии
            Dim maxStrategyNumber As Integer = 0
            ' Uses the active workbook rather than StrategyWorkBook, and reports its name through
            ' StrategyBookName.
            Dim Book As Excel.Workbook = MyExcelProperties.MyExcel.ActiveWorkbook
            StrategyBookName = Book.Name
            Dim VBC As Microsoft.Vbe.Interop.VBComponent
            For Each VBC In Book.VBProject.VBComponents
                If Not VBC Is Nothing Then
                    ' Modules with no code are skipped.
                    If VBC.CodeModule.CountOfLines > 0 Then

                        '' Поиск кода стратегии
                        Dim NameComponent As String = VBC.Name
                        ' Tries the numbers 1 to 99 in each module. The search text is
                        ' ml_string(162) plus two digits; with its default value it is, for
                        ' example, " Strategy07", whose leading space matches text such as "Sub
                        ' Strategy07".
                        For numStrategy As Integer = 1 To 99
                            Dim codeStrategyName As String = MLString.ml_string(162, " Strategy") & Format(numStrategy, "00")
                            With VBC
                                Dim begline As Integer = 1
                                Dim begcol As Integer = 1
                                Dim endline As Integer = VBC.CodeModule.CountOfLines
                                Dim endcol As Integer = 9999
                                'вызываем метод поиска
                                If .CodeModule.Find(codeStrategyName, begline, begcol, endline, endcol) Then
                                    codeStrategyName = Trim(codeStrategyName)
                                    ' The comparison is strictly greater, so when two modules hold
                                    ' the same top number, the module found first keeps it.
                                    If maxStrategyNumber < numStrategy Then
                                        maxStrategyNumber = numStrategy
                                        VBComponentName = NameComponent
                                    End If
                                End If
                            End With
                        Next
                    End If
                End If
            Next
            Book = Nothing

            '' есть стратегии в весомпонентах
            If maxStrategyNumber > 0 Then
                ' A highest number of 7 gives Strategy08; after 99, Format gives "100".
                maxStrategyNumber = maxStrategyNumber + 1
                StrategyCodeName = MLString.ml_string(40, "Strategy") & Format(maxStrategyNumber, "00")

                '' готовые вставки в ВБ стратегией нет создаем новыйдля Strategy01
            Else
                ' With no numbered strategy in any module, the default module name and Strategy01
                ' are proposed.
                VBComponentName = MLString.ml_string(152, "Strategies")
                StrategyCodeName = "Strategy01"
            End If

            ReadNextStrategyNumber = True
        Catch ex1 As System.Exception
        End Try
    End Function

    '' ============= ================== =============
    Public Sub New()
        ' Sets the default module name from ml_string(152) so the properties start with a usable
        ' value.
        VBComponentName = MLString.ml_string(152, "Strategies")
    End Sub

End Class
