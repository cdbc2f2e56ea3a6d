''' <summary>
''' Dialog for choosing one data-series sheet and one strategy procedure from the open workbooks
''' before the detailed report is started.
''' </summary>
Public Class CreateDetailedReportForm

#Region "Variables"

    ''' <summary>
    ''' These fields hold the last chosen data-series row and strategy. They are loaded from and
    ''' saved to My.Settings as ";"-separated strings.
    ''' </summary>
    Private Property DataBookWSName As String

    Private Property DataBookWBName As String

    Private Property DataBookAddressHeaderDate As String

    Private Property StrategyWBName As String

    Private Property StrategyVBComponentName As String

    Private Property StrategyStrategyCodeName As String

    Private Property StrategyStrategyName As String

#End Region

#Region "Events processing"

    Private Sub ButtonStart_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click

        'Назначение: Запускаем процесс проведения проверки, форматирования вывода результатов тестирования стратегии.

        Dim StrategyWorkBook As String = Nothing
        Dim StrategyCodeName As String = Nothing
        Dim VBComponentName As String = Nothing

        Dim DataBookName As String = Nothing
        Dim DataSheetName As String = Nothing
        Dim DataStartCell As String = Nothing

        If Not CheckFieldsDataSeries(DataBookName, DataSheetName, DataStartCell) Then
            'Устанавливаем выбраной первую вкладку условно всех тикеров
            TabControl1.SelectedIndex = 0
            'Выводим сообщение об ошибке проверки чеков у тикеров.
            MsgBox(BacktestingXLManager.TextErrorCheckedAllDataSeries, MsgBoxStyle.Critical, "BacktestingXL Pro")
            'выходим из процедуры.
            Exit Sub
        End If

        If Not CheckFieldsStrategy(StrategyCodeName, StrategyWorkBook, VBComponentName) Then
            'Устанавливаем выбраной вторую вкладку стратегий
            TabControl1.SelectedIndex = 1
            'Выводим сообщение об ошибке проверки чеков у стратегий.
            MsgBox(BacktestingXLManager.TextErrorCheckedStrategy, MsgBoxStyle.Critical, "BacktestingXL Pro")
            'выходим из процедуры.
            Exit Sub
        End If

        'Проверяем, подключена ли XLA надстройка к текущей книги стратегии, если нет, то подключаем
        If Not CheckReferencesXLA(StrategyWorkBook) Then

            ' The error message was already shown inside CheckReferencesXLA, so only the strategy
            ' tab is brought forward.
            TabControl1.SelectedIndex = 1

            Exit Sub
        End If

        ' Saved before the report runs so the choice persists even if RunReport fails and the form
        ' stays open. Close later triggers FormClosing, which saves again.
        SaveCheckFieldsStrategy()
        SaveAppSettings()

        ' False only when creating or showing the progress form throws. The dialog then stays open
        ' without a message.
        If RunReport(StrategyCodeName, StrategyWorkBook, DataBookName, DataSheetName, DataStartCell, VBComponentName) = False Then
            Return
        End If

        Close()

    End Sub

    ''' <summary>
    ''' Looks for a reference named BacktestingXLpro, ignoring case, in the strategy workbook's VBA
    ''' project, and adds the add-in file when it is missing. Any failure, including a workbook name
    ''' that is not open, shows the message here and returns False.
    ''' </summary>
    Private Function CheckReferencesXLA(ByRef StrategyBookName As String) As Boolean

        'Возвращаем результаты: 
        ' TRUE - Проверка и пописка прошла удачно.
        '  False - ошибка в проверки или подписке.

        Dim ResultBool As Boolean = False

        Try
            Dim Find As Boolean = False

            'Ссылка на книгу стратегии
            Dim StrategyBook As Microsoft.Office.Interop.Excel.Workbook = MyExcelProperties.MyExcel.Workbooks(StrategyBookName)

            'поключаем отчеты обратного тестирования.
            Dim myReferences As Microsoft.Vbe.Interop.References = StrategyBook.VBProject.References
            Dim CountReferens As Integer = myReferences.Count
            For IndexReferens As Integer = 1 To CountReferens

                ' Define variables.
                Dim strRefName As String = Nothing

                'Узнаем имя подключаемой ссылки @Libraries@
                strRefName = myReferences.Item(IndexReferens).Name

                ' Если эта ссылка уже подключена к выбраной книги, то выходим из цикла.	
                If StrComp("BacktestingXLpro", strRefName, CompareMethod.Text) = 0 Then
                    ' Set boolean variable to true.
                    Find = True
                    Exit For
                End If

            Next IndexReferens

            If Find = False Then
                myReferences.AddFromFile("BacktestingXLpro.xlam")
            End If

            myReferences = Nothing

            StrategyBook = Nothing

            ResultBool = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "BacktestingXL Pro")
        End Try

        Return ResultBool

    End Function

    ''' <summary>
    ''' Hands the chosen sheet and strategy to the modal progress form. It returns True once that
    ''' form has closed without an exception.
    ''' </summary>
    Private Function RunReport(ByRef StrategyCodeName As String, ByRef StrategyBookName As String, ByRef DataBookNameA As String,
                               ByRef DataSheetNameA As String, ByRef DataStartCellA As String, ByRef VBComponentName As String) As Boolean
        Dim AddingStrategiesOK = False
        Try
            Dim DetailedReportProgressWindowForm As New DetailedReportProgressWindowForm

            With DetailedReportProgressWindowForm
                'устанавливаем позицию формы.
                .FormLocationValue = New Drawing.Point(Me.Location.X + 20, Me.Location.Y + 120)

                .StrategyCodeName = StrategyCodeName
                .StrategyBookName = StrategyBookName
                .DataBookNameA = DataBookNameA
                .DataSheetNameA = DataSheetNameA
                .DataStartCellA = DataStartCellA
                .StrategyVBComponentName = VBComponentName

                .ShowDialog()

            End With

            DetailedReportProgressWindowForm = Nothing

            AddingStrategiesOK = True

        Catch ex As Exception

        End Try

        Return AddingStrategiesOK

    End Function

    ''' <summary>
    ''' Every way of closing the dialog saves the current check marks, window layout and column
    ''' widths.
    ''' </summary>
    Private Sub CreateDetailedReportForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Перед закрытием формы 

        SaveCheckFieldsStrategy()
        SaveAppSettings()

    End Sub

    ''' <summary>
    ''' Restores size and position from My.Settings before the tables are filled. Column widths are
    ''' restored inside LoadFields.
    ''' </summary>
    Private Sub CreateDetailedReportForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        'Назначение: проводим процедуру обновления информации на форме.

        With My.Settings

            'Устанавливаем масштаб формы.
            Me.Size = .CreateDetailedReportForm

            'устанавливаем позицию формы.
            Me.Location = .CreateDetailedReportPosition

            'Разбираем строку DataGridViewAllDataSeries и заполняем списоки.
            Load_StringToDataGridViewAllDataSeries(.String_DataGridViewAllDataSeries)

            ' Both saved strings must be parsed before LoadFields runs. LoadFields pre-checks only
            ' the row whose names match these properties.
            Load_DataGridViewStrategy(.String_DataGridViewStrategy)

        End With

        LoadFields()

        'Блокируем кнопку "Старт", если не выбраны тикеры и стратегии.
        EnableStart()

    End Sub

#End Region

#Region "Загрузка"

    Private Sub Load_DataGridViewStrategy(ParametrList As String)
        'текущая функция активируется в июне таблицы выбраных тикеров и стретегий. 

        '    ParametrList As String = "WorkbookName;StrategyName;ErrorStatus,;....."

        Try

            Dim Separator As String = ";"

            'перегоняем строку в функцию знанчений (массивов)
            Dim Result() As String = Split(ParametrList, Separator)

            '    Result(0) As String - WorkbookName (Имя рабочий книги)
            '    Result(1) As String - StrategyName (Имя модуля в рабочей книги)
            '    Result(2) As String - ErrorStatus, (наличие или отсутствие ошибке в модуле)

            'Проверяем на наличие всех переменных в строке.
            StrategyWBName = Nothing
            StrategyVBComponentName = Nothing
            StrategyVBComponentName = Nothing

            ' Parts are read in the order SaveAppSettings writes them: workbook, module, then code
            ' name, whatever the older layout note above says.
            If (UBound(Result) - LBound(Result) + 1) >= 3 Then

                'Есть все параметры в строке

                Dim LowBound As Integer = LBound(Result)

                StrategyWBName = Result(LowBound)
                StrategyVBComponentName = Result(LowBound + 1)
                StrategyStrategyCodeName = Result(LowBound + 2)

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Load_StringToDataGridViewAllDataSeries(ParametrList As String)

        'текущая функция активируется в июне таблицы выбраных тикеров и стретегий. 

        '    ParametrList As String = "SheetName;WorkbookName;HeaderData;....."

        Try

            Dim Separator As String = ";"

            'перегоняем строку в функцию знанчений (массивов)
            Dim Result() As String = Split(ParametrList, Separator)

            '    Result(0) As String - SheetName
            '    Result(1) As String - WorkbookName
            '    Result(2) As String - HeaderData

            'Проверяем на наличие всех переменных в строке.
            DataBookWSName = Nothing
            DataBookWBName = Nothing
            DataBookAddressHeaderDate = Nothing

            ' An empty or short setting splits into fewer than three parts. The fields then stay
            ' Nothing, no listed row can match, and LoadFields falls back to checking the first
            ' row.
            If (UBound(Result) - LBound(Result) + 1) >= 3 Then

                'Есть все параметры в строке

                Dim LowBound As Integer = LBound(Result)

                DataBookWSName = Result(LowBound)
                DataBookWBName = Result(LowBound + 1)
                DataBookAddressHeaderDate = Result(LowBound + 2)

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub LoadFields()

        'Процедура обновления полей.

        Dim WorkBookName As String
        Dim WorkSheetName As String

        Dim SelectedFirst As String
        Dim SelectedSecond As String
        Dim SelectedThird As String

        Try

            Dim AddressHeaderDate As String = Nothing
            Dim AddressHeaderOpen As String = Nothing
            Dim AddressHeaderHigh As String = Nothing
            Dim AddressHeaderLow As String = Nothing
            Dim AddressHeaderClose As String = Nothing

            Dim AddressHeaderVolume As String = Nothing
            Dim AddressHeaderAdjClose As String = Nothing
            Dim AddressHeaderOpenInt As String = Nothing

            Dim CreateRecord As Boolean = Nothing

            'Заполняем таблицу тикеров.
            CreateRecord = True

            'Разбираем строку DataGridViewAllDataSeries устанавливаем в визуализатор ключевые значение 
            '                                                               по умолчанию.
            With DataGridViewAllDataSeries

                'Пихаем обратно  (View) программы.
                .Columns("Column1").Width = My.Settings.Column1Width
                .Columns("Column2").Width = My.Settings.Column2Width
                .Columns("Column3").Width = My.Settings.Column3Width
                .Columns("Column8").Width = My.Settings.Column8Width

                ' Rows are rebuilt from every open workbook on each call, so the saved fields, not
                ' the grid, carry the selection across refreshes.
                .Rows.Clear()

                CreateRecord = False

                For Each WB As Microsoft.Office.Interop.Excel.Workbook In MyExcelProperties.MyExcel.Workbooks

                    'Имя книги.
                    WorkBookName = WB.Name

                    For Each WS As Microsoft.Office.Interop.Excel.Worksheet In WB.Worksheets

                        'Присваиваем имя листа
                        WorkSheetName = WS.Name

                        ' A sheet is listed only when this check returns True and yields a header
                        ' address. That address is shown in Column8 and later passed on as the
                        ' data start cell.
                        If BacktestingXLManager.ObrabotkaWorkBookHeaderSheet(WorkBookName, WorkSheetName, AddressHeaderDate, AddressHeaderOpen,
                              AddressHeaderHigh, AddressHeaderLow, AddressHeaderClose, AddressHeaderVolume, AddressHeaderAdjClose, AddressHeaderOpenInt) Then
                            If Not AddressHeaderDate Is Nothing Then

                                ' A row starts checked only when sheet, workbook and address all
                                ' match the saved choice, ignoring case. CreateRecord is cleared
                                ' right after that row is added, so no later row inherits the
                                ' check.
                                If StrComp(DataBookWSName, WorkSheetName, CompareMethod.Text) = 0 And
                                    StrComp(DataBookWBName, WorkBookName, CompareMethod.Text) = 0 And
                                    StrComp(DataBookAddressHeaderDate, AddressHeaderDate, CompareMethod.Text) = 0 Then
                                    CreateRecord = True
                                End If

                                'создаём новую строку в (View).
                                'устанвалваем значение отметки (usemI)

                                .Rows.Add(CreateRecord)

                                If CreateRecord = True Then CreateRecord = False

                                .Item("Column2", .Rows.Count - 1).Value = WorkSheetName
                                .Item("Column3", .Rows.Count - 1).Value = WorkBookName
                                .Item("Column8", .Rows.Count - 1).Value = AddressHeaderDate

                            End If
                        End If

                    Next WS

                Next WB

            End With

            'Заполняем таблицу стратегии.

            CreateRecord = False

            With DataGridViewStrategy

                'Пихаем обратно  (View) программы.
                .Columns("Column4").Width = My.Settings.Column4Width
                .Columns("Column5").Width = My.Settings.Column5Width
                .Columns("Column6").Width = My.Settings.Column6Width
                .Columns("Column7").Width = My.Settings.Column7Width
                .Columns("Column9").Width = My.Settings.Column9Width

                .Rows.Clear()

                'отметку заполнять не надо.

                For Each WB As Microsoft.Office.Interop.Excel.Workbook In MyExcelProperties.MyExcel.Workbooks

                    'Имя книги.
                    WorkBookName = WB.Name

                    For Each VBComponent As Microsoft.Vbe.Interop.VBComponent In WB.VBProject.VBComponents

                        ' Any exception in these loops, for example when Excel refuses access to a
                        ' VBA project, goes to the outer Catch. The strategy table is then left
                        ' partly filled and the default-check step is skipped.
                        If Not VBComponent Is Nothing Then

                            'проверяем что модуль не пустой.
                            If VBComponent.CodeModule.CountOfLines > 0 Then

                                Dim ComponentName As String = VBComponent.Name

                                Dim StrategyNumber As Integer = 1

                                ' Tries the fixed code names " Strategy01" through " Strategy99".
                                ' For example, 7 gives " Strategy07". The leading space means the
                                ' text must follow a space, as in "Sub Strategy07".
                                Do While Not StrategyNumber > 99

                                    'Перебираем каждый столбуц.
                                    Dim StrategyCodeName As String = " Strategy" & Format(StrategyNumber, "00")

                                    ' Plain, case-insensitive, non-whole-word search over every
                                    ' line and columns 1 to 9999 of the module. A hit only shows
                                    ' the text occurs somewhere; GetProcStartLine then confirms a
                                    ' procedure exists.
                                    If VBComponent.CodeModule.Find(StrategyCodeName, 1, 1, VBComponent.CodeModule.CountOfLines, 9999, False, False, False) Then

                                        ' The space is only there for the text search.
                                        ' ProcStartLine needs the bare procedure name.
                                        StrategyCodeName = Trim(StrategyCodeName)

                                        ' A row is added only when a Sub or Function with this
                                        ' exact name exists in the module. Text found in comments
                                        ' or strings alone does not add a row.
                                        If GetProcStartLine(VBComponent, StrategyCodeName) Then

                                            'Проводим проверку на уникальность кода.

                                            If StrComp(StrategyWBName, WorkBookName, CompareMethod.Text) = 0 And
                                                StrComp(StrategyVBComponentName, ComponentName, CompareMethod.Text) = 0 And
                                                StrComp(StrategyStrategyCodeName, StrategyCodeName, CompareMethod.Text) = 0 Then CreateRecord = True

                                            'создаём новую строку в (View).
                                            'устанвалваем значение отметки (usemI)
                                            .Rows.Add(CreateRecord)

                                            If CreateRecord = True Then CreateRecord = False

                                            .Item("Column5", .Rows.Count - 1).Value = GetStrategyName(VBComponent, StrategyCodeName)
                                            .Item("Column6", .Rows.Count - 1).Value = StrategyCodeName
                                            .Item("Column9", .Rows.Count - 1).Value = ComponentName
                                            .Item("Column7", .Rows.Count - 1).Value = WorkBookName

                                        End If

                                        'Конец проверки 
                                    End If

                                    StrategyNumber += 1

                                Loop

                            End If

                        End If

                        'конец цикла VBComponent As Microsoft.Vbe.Interop.VBComponent In WB.VBProject.VBComponents
                    Next VBComponent

                Next WB

            End With

            SelectedFirst = Nothing
            SelectedSecond = Nothing
            SelectedThird = Nothing

            'Проверяем наличие отмеченых тикеров.
            If CheckFieldsDataSeries(SelectedFirst, SelectedSecond, SelectedThird) = False AndAlso DataGridViewAllDataSeries.RowCount > 0 Then
                'устанавливаем первой строкой тикер
                DataGridViewAllDataSeries.Item("Column1", 0).Value = True
            End If

            'Проверяем наличие отмеченой стратегии.
            If CheckFieldsStrategy(SelectedFirst, SelectedSecond, SelectedThird) = False AndAlso DataGridViewStrategy.RowCount > 0 Then
                'устанавливаем первой строкой стартегия.
                DataGridViewStrategy.Item("Column4", 0).Value = True
            End If

            'Проверяем наличие стратегии, если она есть, то активируем кнопку.
            EnableButtonEditStrategy()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub SaveAppSettings()

        With My.Settings

            'Узнаем масштаб формы.
            .CreateDetailedReportForm = Me.Size

            'Узнаем информацию о позиции формы.
            .CreateDetailedReportPosition = Me.Location

            .Column1Width = DataGridViewAllDataSeries.Columns("Column1").Width
            .Column2Width = DataGridViewAllDataSeries.Columns("Column2").Width
            .Column3Width = DataGridViewAllDataSeries.Columns("Column3").Width
            .Column8Width = DataGridViewAllDataSeries.Columns("Column8").Width

            .Column4Width = DataGridViewStrategy.Columns("Column4").Width
            .Column5Width = DataGridViewStrategy.Columns("Column5").Width
            .Column6Width = DataGridViewStrategy.Columns("Column6").Width
            .Column9Width = DataGridViewStrategy.Columns("Column9").Width
            .Column7Width = DataGridViewStrategy.Columns("Column7").Width

            'DataGridViewAllDataSeries
            .String_DataGridViewAllDataSeries = DataBookWSName & ";" & DataBookWBName & ";" & DataBookAddressHeaderDate & ";"

            'DataGridViewStrategy
            .String_DataGridViewStrategy = StrategyWBName & ";" & StrategyVBComponentName & ";" &
                                             StrategyStrategyCodeName & ";"

            'Сохраняем в Uzer variable
            .Save()

        End With

    End Sub

    Private Sub EnableButtonEditStrategy()

        'Активизируем кнопку ReportConSet, только при наличии записи.

        'Активируем кнопку: 
        Dim Enable As Boolean = False

        With DataGridViewStrategy

            'Если в таблице выбора стратегий есть хотя бы одна строка.
            If .RowCount > 0 Then
                Enable = True
            End If

        End With

        'Делаем активной или не активной кнопку "Изменить Стратегию"
        ButtonEditStrategy.Enabled = Enable

    End Sub

#End Region

#Region "Работа с кодом VBA.(StrategyBook)"

    Function GetStrategyName(ByRef currentVBComponent As Microsoft.Vbe.Interop.VBComponent, ByRef StrategyCodeName As String) As String
        'Назначение: изымаем информацию по номеру стратегии 
        'Входные переменные:
        ' currentVBComponent  - - Ссылка на Модуль
        ' StrategyCodeName As String - Наименование переменной к переменной с наименованием стратегии.
        'Выводимые значения: Возвращает наименование созданой переменной StrategyName
        Dim ResultFunction As String = Nothing

        Try
            Dim Line As String = Nothing
            Dim ResultText As String = Nothing

            With currentVBComponent.CodeModule

                'Узнаем номер первой строки процедуры.
                Dim StartCycle As Integer = .ProcStartLine(StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)
                'Узнаем номер последней строки процедуры.
                Dim EndCycle As Integer = .ProcStartLine(StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc) + .ProcCountLines(StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)

                'Проходимся по всем строкам процедуры.
                For IndexRowStrategy As Integer = StartCycle To EndCycle

                    ' Checks one line at a time, ignoring case. The first line in the range that
                    ' contains "StrategyName" wins.
                    If .Find("StrategyName", IndexRowStrategy, 1, IndexRowStrategy, 9999, False, False, False) Then

                        'Выписываем номер строки где находиться значение выбора стратегии
                        Line = .Lines(IndexRowStrategy, 1)
                        Exit For

                    End If

                Next IndexRowStrategy

                'Проверяем поиск объекта.
                If Len(Line) > Len("StrategyName") Then
                    ' Takes the text between the first two double quotes on the line. For the line
                    ' StrategyName = "Trend", the quotes are at positions 16 and 22, so Mid(Line,
                    ' 17, 5) gives "Trend". A line with no quotes gives a negative length, Mid
                    ' throws, and the function returns Nothing.
                    ResultText = Mid(Line, InStr(1, Line, Chr(34)) + 1, InStr(InStr(1, Line, Chr(34)) + 1, Line, Chr(34)) - InStr(1, Line, Chr(34)) - 1)
                End If

                ' An empty quoted name, as in StrategyName = "", falls back to the code name, for
                ' example "Strategy07".
                If Len(ResultText) = 0 Then
                    ResultText = StrategyCodeName
                End If

                ResultFunction = ResultText

            End With

        Catch ex As Exception

            ResultFunction = Nothing

        End Try

        Return ResultFunction

    End Function

    ''' <summary>
    ''' Only the existence check matters. ProcStartLine and ProcCountLines throw when no Sub or
    ''' Function has this name, so True means the procedure exists. The computed line numbers are
    ''' not used.
    ''' </summary>
    Function GetProcStartLine(ByRef currentVBComponent As Microsoft.Vbe.Interop.VBComponent, ByRef StrategyCodeName As String) As Boolean
        'Назначение: Проверяем наличие процедуры стратегии, если она не найдена, то выводим ошибку.
        'Выводимые значения: Булево значение.

        Dim ResultFunction As Boolean = False

        Try
            With currentVBComponent.CodeModule

                'Узнаем номер первой строки процедуры.
                Dim StartCycle As Integer = .ProcStartLine(StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)

                'Узнаем номер последней строки процедуры.
                Dim EndCycle As Integer = .ProcStartLine(StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc) + .ProcCountLines(StrategyCodeName, Microsoft.Vbe.Interop.vbext_ProcKind.vbext_pk_Proc)

                ResultFunction = True

            End With

        Catch ex As Exception

            ResultFunction = False

        End Try

        Return ResultFunction

    End Function

    Private Sub DataGridViewAllDataSeries_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewAllDataSeries.CellContentClick

        Try

            'Устанавливаем что нет выбраного тикера (FieldDataSeries = False)
            With DataGridViewAllDataSeries

                Dim FieldDataSeries As Boolean = False

                'Перебираем все строки
                If e.ColumnIndex = 0 Then

                    'выбираем строку.
                    .CommitEdit(DataGridViewDataErrorContexts.Commit)
                    Dim row As DataGridViewRow = .Rows(e.RowIndex)

                    ' Makes the check column act like radio buttons. Checking a row clears every
                    ' other row, while unchecking the only checked row leaves none checked, and
                    ' Start is then disabled.
                    If CType(row.Cells("Column1").Value, Boolean) = True Then

                        For Each rowDataGridViewAllDataSeries As DataGridViewRow In .Rows

                            'проверяем, чтобы в пряме в выделяемой строки не убрать галку.
                            If rowDataGridViewAllDataSeries.Index <> e.RowIndex Then
                                rowDataGridViewAllDataSeries.Cells("Column1").Value = False
                            Else
                                'Указываем что был выбран тикет
                                FieldDataSeries = CType(.Item("Column1", rowDataGridViewAllDataSeries.Index).Value, Boolean)
                            End If

                        Next

                    End If

                End If

                .Rows(e.RowIndex).Selected = True

            End With

            'Активируем кнопку Старт.
            EnableStart()

        Catch ex As Exception

        End Try

    End Sub
    Private Sub DataGridViewAllDataSeries_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridViewAllDataSeries.CurrentCellDirtyStateChanged

        ' Commits the checkbox value as soon as it changes. Without this, CellContentClick and
        ' EnableStart would still read the old value until the cell lost focus.
        DataGridViewAllDataSeries.CommitEdit(DataGridViewDataErrorContexts.Commit)

        EnableStart()

    End Sub

    Private Sub DataGridViewStrategy_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewStrategy.CellContentClick
        'Назанчение: Если выбираем первую колонку (Колонку с чек боксами), то делаем проверку более одного выбора стратегии.
        Try

            'Устанавливаем что нет выбраного тикера (FieldDataSeries = False)
            With DataGridViewStrategy

                'Перебираем все строки
                If e.ColumnIndex = 0 Then

                    'запоминаем выделяемую строку.
                    .CommitEdit(DataGridViewDataErrorContexts.Commit)
                    Dim row As DataGridViewRow = .Rows(e.RowIndex)

                    'проверяем, что выделяется чекбоке (т.к. если выделяется ссылка, то она возращает false, то и по
                    '                                   логики в данной ситуации выполнения процедура не нужено (LvL)).
                    If CType(row.Cells("Column4").Value, Boolean) = True Then

                        'проверяем, чтобы в пряме в выделяемой строки не убрать галку.
                        For Each rowGridView As DataGridViewRow In .Rows
                            'проверяем, чтобы в пряме в выделяемой строки не убрать галку.
                            If rowGridView.Index <> e.RowIndex Then
                                rowGridView.Cells("Column4").Value = False
                            End If
                        Next
                    End If

                    'Переводи строку в список.
                    .Rows(e.RowIndex).Selected = True

                End If

            End With

            'Активируем кнопку Старт.
            EnableStart()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub DataGridViewStrategy_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridViewStrategy.CurrentCellDirtyStateChanged

        'Процедура переводит (принудительно (Force)) список выбраных ячеек в переменные текущего пула.
        DataGridViewStrategy.CommitEdit(DataGridViewDataErrorContexts.Commit)

        'Активируем кнопку Старт.
        EnableStart()

    End Sub

    ''' <summary>
    ''' Start is enabled only when both tables have a checked row. Every handler that can change a
    ''' check calls this afterwards.
    ''' </summary>
    Private Sub EnableStart()

        Dim TickersOk As Boolean = False

        Dim StrategyOk As Boolean = False

        With DataGridViewAllDataSeries

            'Перебираем все строки (тикеров)
            For IndexDataGridViewAllDataSeries As Integer = 1 To .Rows.Count

                If .Item("Column1", IndexDataGridViewAllDataSeries - 1).Value = True Then
                    TickersOk = True
                    Exit For
                End If

            Next
        End With

        With DataGridViewStrategy

            'Перебираем все строки (Стратегии)
            For IndexDataGridViewStrategy As Integer = 1 To .Rows.Count

                If .Item("Column4", IndexDataGridViewStrategy - 1).Value = True Then
                    StrategyOk = True
                    Exit For
                End If
            Next
        End With

        If TickersOk And StrategyOk Then

            ButtonStart.Enabled = True

        Else

            ButtonStart.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Returns the first checked data-series row through the ByRef arguments as workbook, sheet and
    ''' address. With none checked it returns False and leaves the arguments untouched.
    ''' </summary>
    Private Function CheckFieldsDataSeries(ByRef DataBookNameA As String, ByRef DataSheetNameA As String, ByRef DataStartCellA As String) As Boolean

        'Назанчение: Проверяем и запоминаем переменные
        'Переменные: 
        'A - является
        'возращаемые значения: TRUE - значения выбраные и тикеры запоминаются.
        ' False - тикеры не заполнены.

        Dim ResultFunction As Boolean = False

        Try

            With DataGridViewAllDataSeries

                'перебираем все строки (Тикеров)
                For IndexDataGridViewAllDataSeries As Integer = 1 To .Rows.Count

                    'Проверяем выбрана ли строка.
                    If .Item("Column1", IndexDataGridViewAllDataSeries - 1).Value = True Then

                        DataSheetNameA = .Item("Column2", IndexDataGridViewAllDataSeries - 1).Value
                        DataBookNameA = .Item("Column3", IndexDataGridViewAllDataSeries - 1).Value
                        DataStartCellA = .Item("Column8", IndexDataGridViewAllDataSeries - 1).Value

                        ResultFunction = True

                        'Выходим из цикла.
                        Exit For

                    End If

                Next

            End With

        Catch ex As Exception

        End Try

        Return ResultFunction

    End Function
    ''' <summary>
    ''' Returns the first checked strategy row through the ByRef arguments. With none checked it
    ''' returns False and leaves the arguments untouched.
    ''' </summary>
    Private Function CheckFieldsStrategy(ByRef StrategyCodeName As String, ByRef StrategyBookName As String, ByRef VBComponentName As String) As Boolean

        'Действие: Проверяем и запоминаем переменные
        'Переменные: 
        'A - является
        'возращаемые значения: TRUE - значения выбраные и стратегия запоминается.
        ' False - стратегия не выбрана.

        Dim ResultFunction As Boolean = False

        Try

            With DataGridViewStrategy

                'перебираем все строки (Стратегий)
                For IndexDataGridViewStrategy As Integer = 1 To .Rows.Count

                    'Проверяем выбрана ли строка.
                    If .Item("Column4", IndexDataGridViewStrategy - 1).Value = True Then

                        StrategyCodeName = .Item("Column6", IndexDataGridViewStrategy - 1).Value
                        StrategyBookName = .Item("Column7", IndexDataGridViewStrategy - 1).Value
                        VBComponentName = .Item("Column9", IndexDataGridViewStrategy - 1).Value

                        ResultFunction = True

                        Exit For

                    End If
                Next
            End With

        Catch ex As Exception

        End Try

        Return ResultFunction

    End Function

    Private Sub SaveCheckFieldsStrategy()

        'Назначение: Проверяем и запоминаем переменные

        Try

            ' Fills the saved data-series fields from the checked row. The workbook goes into
            ' DataBookWBName and the sheet into DataBookWSName, so the argument order differs from
            ' the order in the settings string. When no row is checked, the ByRef targets are
            ' never assigned and keep their earlier values, so the last valid choice is still what
            ' gets saved.
            CheckFieldsDataSeries(DataBookWBName, DataBookWSName, DataBookAddressHeaderDate)
            ' Same rule for the strategy: code name, workbook and module come from Column6,
            ' Column7 and Column9. If nothing is checked, the previously remembered strategy is
            ' kept.
            CheckFieldsStrategy(StrategyStrategyCodeName, StrategyWBName, StrategyVBComponentName)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ButtonEditStrategy_Click(sender As Object, e As EventArgs) Handles ButtonEditStrategy.Click

        'Назначение: Запускаем форму "EditManagerForm" с предварительным заполнением текста стратегии (через функцию 
        '            (ReadTextStrategy) объекта "EditingVBE")

        Try

            Dim StrategyWorkBook As String = Nothing
            Dim StrategyCodeName As String = Nothing
            Dim VBComponentName As String = Nothing
            Dim StrategyText As String = Nothing

            ' Does nothing when no strategy row is checked. The editor needs a workbook, module
            ' and code name.
            If CheckFieldsStrategy(StrategyCodeName, StrategyWorkBook, VBComponentName) = True Then

                'Создаём объект классе (EditingVBE)
                Dim EditingVBE As New EditingVBE

                With EditingVBE

                    .StrategyWorkBook = StrategyWorkBook
                    .VBComponentName = VBComponentName
                    .StrategyCodeName = StrategyCodeName
                    .TextStrategy = Nothing

                    StrategyText = .ReadTextStrategy

                End With

                EditingVBE = Nothing

                'Вызываем форму для редактирования кода стратегии.
                Dim EditManagerForm As New EditManagerForm

                With EditManagerForm

                    'настривоаем внешний вид формы.
                    .FormLocationValue = New Drawing.Point(Me.Location.X + 20, Me.Location.Y + 120)

                    .textStrategy = StrategyText
                    .VBComponentName = VBComponentName
                    .StrategyBookName = StrategyWorkBook
                    .StrategyCodeName = StrategyCodeName
                    ' Opens the editor in edit mode for the existing procedure, preloaded with the
                    ' text read through EditingVBE.
                    .TypeRecordStrategy = backEnum.IndexTypeRocord.IndexEditStrategy

                    .ShowDialog()

                End With

                EditManagerForm = Nothing

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ButtonAddNewSrtategy_Click(sender As Object, e As EventArgs) Handles ButtonAddNewSrtategy.Click

        'Назначение: Открываем форму для формирования новой стратегии.

        Try

            'Добаляем тектовую часть стратегии в папку стратегий.
            BacktestingXLManager.TemplateStrategy()

            'делаем доступной кнопку "EditStrategyButton"
            EnableButtonEditStrategy()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ButtonAutoFind_Click(sender As Object, e As EventArgs) Handles ButtonAutoFind.Click
        'Назанчение: Запускаем автопоиск.

        'Запоминаем введеные изменения.
        SaveCheckFieldsStrategy()

        'Обновляем поля.
        LoadFields()

        EnableStart()

    End Sub

#End Region

    Private Sub ButtonVBAEditor_Click(sender As Object, e As EventArgs) Handles ButtonVBAEditor.Click
        'Назначение: Выводим на передний план книгу с модулем Strategies.

        Try
            Dim StrategyCodeName As String = Nothing
            Dim StrategyWBName As String = Nothing
            Dim VBComponentName As String = Nothing

            Dim FindStrategy As Boolean = CheckFieldsStrategy(StrategyCodeName, StrategyWBName, VBComponentName)

            If FindStrategy = True Then
                'если выбрана строка в таблице с стратегиями, то используем её книгу и модуль.

            Else
                'еси не выбрана строка в таблице стратегий
                StrategyWBName = MyExcelProperties.MyExcel.ActiveWorkbook.Name
                ' With no strategy checked, falls back to the active workbook and the module name
                ' given by ml_string(152, "Strategies").
                VBComponentName = ml_string(152, "Strategies")

            End If

            Dim EditingVBE As New EditingVBE

            With EditingVBE
                'Устанавливаем поля.
                .StrategyWorkBook = StrategyWBName
                .VBComponentName = VBComponentName

                'Выводим на передний план (WorkBook)
                .ActivateStrategyWindowsBook()

            End With

            EditingVBE = Nothing

            Me.Close()

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ButtonSettings_Click(sender As Object, e As EventArgs) Handles ButtonSettings.Click

        'Назначение: Вызываем форму настроек (содержит три закладки "Настройки таймона, настройки 
        '                                              настройки тестирования, основные настройки")

        Dim Setting As New SettingsForm

        With Setting
            ' Opens the settings dialog on its testing tab.
            .ParameretShowTabForm = backEnum.IndexShowSettingsForm.IndexTesting
            .ShowDialog()
        End With

    End Sub

#Region "Multilanguage"

    Protected Overridable Sub ml_UpdateControls()
        ' This method will be called when re-translation is necessary,
        ' for example because of a language change.
        Me.Text = ml_string(35, "Generate performance report")
        ButtonAddNewSrtategy.Text = ml_string(43, "New srtategy")
        ButtonAutoFind.Text = ml_string(48, "Auto find")
        ButtonEditStrategy.Text = ml_string(42, "Edit strategy")
        ButtonSettings.Text = ml_string(50, "Settings")
        ButtonStart.Text = ml_string(49, "Start")
        ButtonVBAEditor.Text = ml_string(41, "VBA Editor")
        Column2.HeaderText = ml_string(37, "Data series name")
        Column3.HeaderText = ml_string(38, "Workbook")
        Column5.HeaderText = ml_string(44, "Strategy name")
        Column6.HeaderText = ml_string(45, "Strategy code name")
        Column7.HeaderText = ml_string(47, "Location")
        Column8.HeaderText = ml_string(39, "Address")
        TabPage1.Text = ml_string(36, "All Data Series")
        TabPage2.Text = ml_string(40, "Strategy")
    End Sub

    Public Sub New()
        InitializeComponent()
        ' LanguageChanged is reached through the type, so the subscription holds a reference to
        ' this form. The Disposed handler removes it.
        AddHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

    Private Sub CreateDetailedReportForm_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Removing the handler here stops language changes from updating controls of a disposed
        ' form.
        RemoveHandler MlRuntime.MlRuntime.LanguageChanged, AddressOf ml_UpdateControls
    End Sub

#End Region

    ''' <summary>
    ''' Recomputes the Start button whenever the tab changes, including the switches made by
    ''' ButtonStart_Click.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        'Активируем условно тикеры (действий не требуется
        'Заполняем условно стратегии.
        EnableStart()

    End Sub
End Class
