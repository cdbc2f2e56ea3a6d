' Runs the add-in's user commands inside Excel: the registration check and dialog, the settings
' window, the strategy template chooser and editor, the detailed report with its trial check, and
' the update check. Every user command calls LoadAllConstantLanguage first, because the
' registration texts, error messages and colour names live in shared fields that stay Nothing
' until it runs. New strategies are built in one path: GetTemplateStrategys finds the INI path in
' the registry, checks the file exists and loads each template group into a Hashtable.
' TemplateStrategy then shows the chooser, renames the template's Strategy01 procedure to the next
' free name and opens the editor. The remaining shared functions scan a sheet's first rows for
' configured header captions, using GotoLastCell to bound the search.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports Microsoft.Office.Interop

''' <summary>
''' Instance members hold per-call state such as GroupProduct and the settings and report forms.
''' Shared members such as the texts, GroupNameProduct and the chooser form are seen by every
''' instance and by the shared helpers.
''' </summary>
Public Class BacktestingXLManager
    ''' <summary>
    ''' Passed to every cReg object and to both registration forms along with appIDstring, so the
    ''' check and the dialogs use the same pair.
    ''' </summary>
    Private secredIDstring As String = "YOUR_SECRET_ID"
    Private Shared appIDstring As String = "YOUR_APP_ID"
    ''' <summary>
    ''' Backing store for GlobalLanguage; the constructor that takes a culture writes it, and the
    ''' change is seen by all instances because it is shared.
    ''' </summary>
    Private Shared globalLanguageValue As CultureInfo
    Public Const TitleProject As String = "BacktestingXL Pro" 'TextTitleProject
    Private Shared GroupNameProductValue As String
    ''' <summary>
    ''' Per instance, unlike GroupNameProduct, so each manager must have GroupProduct set before
    ''' RunRegistration copies it to cReg and the forms.
    ''' </summary>
    Private GroupProductValue As Long

    ' Declaration of constant language
    '   Procedure Registration in BacktestingXLManager
    Public Shared TextErrorField As String = Nothing           'TextErrorField
    Public Shared TextRegistrationsuccessfull As String = Nothing  'TextRegistrationSuccessfull
    Public Shared TextRegistrationError As String = Nothing    'TextRegistrationError
    Public Shared TextRegisteredTo As String = Nothing         'TextRegisteredTo
    Public Shared TextRegisteredEMail As String = Nothing      'TextRegisteredEMail
    '   Procedure LoadAllConstantLanguage in RunRegistration
    Public Shared TextTrialExpired As String = Nothing
    Public Shared TextTrialPeriod As String = Nothing
    Public Shared TextCount As String = Nothing                'Total:
    ''' <summary>
    ''' Fixed English lists filled at declaration, unlike the colour names below, which are rebuilt
    ''' on each language load.
    ''' </summary>
    Public Shared ArrayTradePrice() As String = {"Open", "High", "Low", "Close"}
    Public Shared ArrayChartType() As String = {"Bars", "Candlesticks", "Line(Close)", "Line(Open)"}
    Public Shared ArrayChartPalette() As String = {"Blue", "Grey", "None"}
    '   Module CreateDetailedReportForm
    Public Shared TextErrorCheckedAllDataSeries As String = Nothing
    Public Shared TextErrorCheckedStrategy As String = Nothing
    Public Shared TextErrorNoTrades As String = Nothing        'TextErrorNoTrades
    Public Shared TextErrorCompileProject As String = Nothing
    '   Subroutine EditingVBE in EditingManagerForm
    '   Subroutine saveNewStrategy in EditManagerForm
    Public Shared TextErrorRezervField As String = Nothing     'TextErrorRezervField
    '   Subroutine InsertProgramm in EditManagerForm
    Public Shared TextErrorPozitionCursor As String = Nothing  'TextErrorPozitionCursor
    Public Shared TextErrorSaveStrategy As String = Nothing    'TextErrorSaveStrategy
    Public Shared TextErrorSaveModule As String = Nothing      'TextErrorSaveModule
    Public Shared TextErrorCompileMacros As String = Nothing   'TextErrorCompileMacros
    Public Shared TextErrorReferenceModule As String = Nothing 'TextErrorReferenceModule
    Public Shared TextMSGSaveModule As String = Nothing        'TextMSGSaveModule
    Private Shared TextFileNotFound As String = Nothing        'File not found:
    Private Shared TextNotStategyTemplate As String = Nothing  'There are no strategy templates available!
    Private Shared TextErrorParameterModule As String = Nothing
    '   RunColorizeCode
    Public Shared TableStillBlue = Nothing                     'Blue
    Public Shared TableStillGreen = Nothing                    'Green
    Public Shared TableStillYellow = Nothing                   'Yellow
    Public Shared TableStillNone = Nothing                     'None
    ''' <summary>
    ''' Rebuilt from the four colour fields by LoadAllConstantLanguage; a combo box index into it
    ''' follows Blue, Green, Yellow, None order.
    ''' </summary>
    Public Shared ArrayTableStill() As String

    ''' <summary>
    ''' Kept between calls so RunSettings reuses an open settings window and builds a new one only
    ''' when none exists or the old one was disposed.
    ''' </summary>
    Dim _SettingsForm As SettingsForm
    Dim _CreateDetailedReportForm As CreateDetailedReportForm
    ''' <summary>
    ''' Shared so the shared TemplateStrategy can use it; it is disposed after each dialog and reset
    ''' to Nothing so the next run builds a new one.
    ''' </summary>
    Private Shared _ChoiceNewStrategyForm As ChoiceNewStrategyForm

    ''' <summary>
    ''' Filled by LoadFileName from the registry and read by OpenFileName and
    ''' LoadStrategyToHashtable through FileNameIni.
    ''' </summary>
    Private Shared _FileNameIni As String

    Public Shared Property GlobalLanguage() As CultureInfo
        Get
            GlobalLanguage = globalLanguageValue
        End Get
        Set(ByVal Value As CultureInfo)
            globalLanguageValue = Value
        End Set
    End Property
    Public Shared Property GroupNameProduct() As String
        Get
            GroupNameProduct = GroupNameProductValue
        End Get
        Set(ByVal Value As String)
            GroupNameProductValue = Value
        End Set
    End Property
    Public Property GroupProduct() As Long
        Get
            GroupProduct = GroupProductValue
        End Get
        Set(ByVal Value As Long)
            GroupProductValue = Value
        End Set
    End Property

    Public Sub New()
        'не перегружать в BacktestingXL не помогает.      
    End Sub

    ''' <summary>
    ''' Sets the shared language, so creating one instance this way changes GlobalLanguage for every
    ''' instance.
    ''' </summary>
    Public Sub New(ByRef globalLanguage As CultureInfo)
        'для перегрузки в BacktestingXL (не помогает)
        globalLanguageValue = globalLanguage
    End Sub
    ''' <summary>
    ''' Loads the texts, asks cReg whether the product is registered and shows a modal dialog: the
    ''' registration form when not registered, otherwise the info form with the registered name,
    ''' email and included modules.
    ''' </summary>
    Public Sub RunRegistration() 'Вызов регистрации
        LoadAllConstantLanguage()
        ' GroupNameProduct is shared and must be set before this call, since cReg is built from it
        ' and the two IDs.
        Dim reg As New EncryptData.cReg(GroupNameProduct, secredIDstring, appIDstring) 'Создание регис
        reg.GroupProduct = GroupProduct
        Dim tmpRegistered As Boolean = reg.IsRegistered(appIDstring) 'Установка что регис-но
        If Not tmpRegistered Then
            With New RegistrationForm.RegistrationForm
                .GroupNameProduct = GroupNameProduct 'Вызов формы регистрации
                .GroupProduct = GroupProduct
                .secredIDstring = secredIDstring   'Передача параметров (секретного ключа 1)
                .AppId = appIDstring    'Передача параметров (секретного ключа 3)
                .TextErrorField = TextErrorField
                .TextRegistrationError = TextRegistrationError
                .TextRegistrationSuccessfull = TextRegistrationsuccessfull
                .TextTitleProject = TitleProject
                .ShowDialog()
            End With
        Else
            With New RegistrationForm.RegistrationInfoForm 'Вызов информационной формы
                '- переменные класса объекта формы RegistrationForm
                .GroupNameProduct = GroupNameProduct
                .GroupProduct = GroupProduct
                .secredIDstring = secredIDstring   'Передача параметров (секретного ключа 1)
                .AppId = appIDstring    'Передача параметров (секретного ключа 3)
                .TextErrorField = TextErrorField
                .TextRegistrationError = TextRegistrationError
                .TextRegistrationSuccessfull = TextRegistrationsuccessfull
                .TextTitleProject = TitleProject
                '- переменные формы UserInfoForm
                .TextRegisteredTo = TextRegisteredTo & " " & reg.RegisteredName
                .TextEmail = TextRegisteredEMail & " " & reg.RegisteredEmail
                .TextIncludedModules = reg.ShowRegistrationInformationGroupProduct() 'Передача информации
                .ShowDialog()
            End With
        End If
        reg = Nothing
    End Sub
    ''' <summary>
    ''' Each text comes from MLString.ml_string with a numeric id and an English text. Several
    ''' messages are built from up to three such parts joined by vbNewLine, and some keep tokens
    ''' such as 'TEXTREPLICATE' that this class never replaces.
    ''' </summary>
    Public Shared Sub LoadAllConstantLanguage()
        ' Load of constant language
        TextErrorField = MLString.ml_string(117, "'TEXTREPLICATE' field is mandatory ")
        TextErrorRezervField = MLString.ml_string(118, "The registered name 'TEXTREPLICATE is restricted'.")
        TextErrorPozitionCursor = MLString.ml_string(119, "Please put the mouse pointer to the place where the command should be added")
        ' Id 120 supplies the same "Attention!" first line for this and the next three messages.
        TextErrorSaveStrategy = MLString.ml_string(120, "Attention!") & vbNewLine & MLString.ml_string(121, "You have not saved the strategy!") & vbNewLine & MLString.ml_string(122, "Do you wish to return to editing the strategy?")
        TextErrorSaveModule = MLString.ml_string(120, "Attention!") & vbNewLine & MLString.ml_string(124, "An error occurred while saving the strategy to workbook!   ") & vbNewLine & MLString.ml_string(125, "Please change Trust Center settings of Excel!")
        TextErrorParameterModule = MLString.ml_string(120, "Attention!") & vbNewLine & MLString.ml_string(126, "It is not possible to determine the name and parameters of the strategy for saving it in the current workbook!") & vbNewLine & MLString.ml_string(125, "Please change Trust Center settings of Excel!")
        TextErrorCompileMacros = MLString.ml_string(120, "Attention!") & vbNewLine & MLString.ml_string(128, "An error occurred while compiling 'TEXTREPLICATE' strategy with VBA!") & vbNewLine & MLString.ml_string(129, "Please fix the error through VBA -> Debug- > Compile VBAProject!")
        TextErrorReferenceModule = MLString.ml_string(130, "An error occurred while setting reference to BacktestingXlpro.xlam!")
        TextMSGSaveModule = MLString.ml_string(131, "'TEXTREPLICATE1' strategy") & vbNewLine & MLString.ml_string(132, "Saving in: 'TEXTREPLICATE2' workbook") & vbNewLine & "VBComponent : 'TEXTREPLICATE3'"
        'Loading of registration
        TextRegistrationsuccessfull = MLString.ml_string(134, "Thank you for registering our software!")
        TextRegistrationError = MLString.ml_string(135, "Sorry, your registration information is not valid!")
        TextRegisteredTo = MLString.ml_string(136, "Registered to:")
        ' Not passed through ml_string, so this label stays the same in every language.
        TextRegisteredEMail = "EMail:"
        TextFileNotFound = MLString.ml_string(138, "File not found:")
        TextNotStategyTemplate = MLString.ml_string(145, "There are no strategy templates available! ")
        'Loading of trial information
        TextTrialExpired = MLString.ml_string(139, "Your trial period is expired! Please, register your copy product.")
        TextTrialPeriod = MLString.ml_string(140, "The application is running in trial mode. Days remaining:")
        'Loading of information about count of trades
        TextCount = MLString.ml_string(141, "Total: ")
        TextErrorCheckedAllDataSeries = MLString.ml_string(142, "Please select the data for calculation!")
        TextErrorCheckedStrategy = MLString.ml_string(143, "Please select the strategy for calculation!")
        TextErrorNoTrades = MLString.ml_string(144, "No trades.")
        TextErrorCompileProject = MLString.ml_string(146, "An error occurred while performing the strategy!") & vbNewLine & MLString.ml_string(147, "Please check the strategy macro and run compile module of the strategy!") & vbNewLine & "Alt + F11 => Microsoft Visual Basic for Application => Debug => Compile VBAProject"
        'Page ColorizeCode
        TableStillBlue = MLString.ml_string(151, "Blue")
        TableStillGreen = MLString.ml_string(148, "Green")
        TableStillYellow = MLString.ml_string(149, "Yellow")
        TableStillNone = MLString.ml_string(150, "None")
        ' Built after the four colour names so it holds the localized strings and not the Nothing
        ' values they had before.
        ArrayTableStill = {TableStillBlue, TableStillGreen, TableStillYellow, TableStillNone}
    End Sub
    ''' <summary>
    ''' Fills the combo box with the non-empty strings and shows the item at myIndexPozition. The
    ''' index counts the filtered items, not the array: {"Open", "", "High"} with index 1 shows
    ''' "High". Index -1 or 5 falls back to the first item.
    ''' </summary>
    Public Shared Sub LoadComboBox(ByRef myComboBox As ComboBox, ByRef myArray As String(), ByRef myIndexPozition As Integer)
        With myComboBox
            .Items.Clear()
            ' A Nothing array leaves the box empty; with no items its Text is left unchanged.
            If Not myArray Is Nothing Then
                Dim item As String
                For Each item In myArray
                    If Not String.IsNullOrEmpty(item) Then .Items.Add(item)
                Next
            End If
            If myIndexPozition > -1 And myIndexPozition <= .Items.Count - 1 Then
                .Text = .Items(myIndexPozition).ToString()
            Else
                If .Items.Count > 0 Then
                    .Text = .Items(0).ToString()
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Same filtering as LoadComboBox, but always shows the first item; myList must not be Nothing,
    ''' since Count is read without a check.
    ''' </summary>
    Public Shared Sub LoadComboBoxOfList(ByRef myComboBox As ComboBox, ByRef myList As List(Of String))
        With myComboBox
            .Items.Clear()
            If myList.Count > 0 Then
                Dim item As String
                For Each item In myList
                    If Not String.IsNullOrEmpty(item) Then .Items.Add(item)
                Next
            End If
            If .Items.Count > 0 Then
                .Text = .Items(0).ToString()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shows the settings window without a modal loop, so Excel stays usable while it is open.
    ''' </summary>
    Public Sub RunSettings()
        LoadAllConstantLanguage()
        If _SettingsForm Is Nothing Then
            _SettingsForm = New SettingsForm
        Else
            If _SettingsForm.IsDisposed Then _SettingsForm = New SettingsForm
        End If
        _SettingsForm.Show()
    End Sub

    ''' <summary>
    ''' Runs the update check first, with Show False, then the template flow; any exception from
    ''' either is reported in a message box instead of reaching Excel.
    ''' </summary>
    Public Sub RunStrategyEditor()
        Try
            LoadAllConstantLanguage()
            Dim Show As Boolean = False
            RunAutoupdate(Show)
            TemplateStrategy()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, TitleProject)
        End Try
    End Sub

    ''' <summary>
    ''' Needs an active workbook, because the new strategy is saved into it. Ends silently when
    ''' there is none, with a message when no templates load, and without opening the editor when
    ''' the chooser returns no text.
    ''' </summary>
    Public Shared Sub TemplateStrategy()
        Try
            Dim StrategyBookName As String = Nothing
            Dim VBComponentName As String = Nothing
            Dim StrategyCodeName As String = Nothing
            Dim textStrategy As String = Nothing
            Dim FormLocationValue As Point

            With MyExcelProperties.MyExcel.Application
                If .ActiveWorkbook Is Nothing Then Exit Sub
                StrategyBookName = .ActiveWorkbook.Name
            End With

            If _ChoiceNewStrategyForm Is Nothing Then
                _ChoiceNewStrategyForm = New ChoiceNewStrategyForm
            Else
                If _ChoiceNewStrategyForm.IsDisposed Then _ChoiceNewStrategyForm = New ChoiceNewStrategyForm
            End If

            Dim StrategyTable As New Hashtable
            ' When the INI file is missing, OpenFileName has already shown its file-not-found
            ' message, so the user sees two messages in a row.
            If Not GetTemplateStrategys(StrategyTable) Then
                MsgBox(TextNotStategyTemplate, MsgBoxStyle.Critical, TitleProject)
                Exit Sub
            End If

            'start
            With _ChoiceNewStrategyForm
                '-входные переменные
                .TextNewStrategy = Nothing
                ' The form gets the template table and a load method before ShowDialog and returns
                ' its results after it closes.
                .MethodLoadForm = backEnum.IndexMethodLoad.IndexFromProject
                .StrategyTable = StrategyTable
                'стартуем форму  
                .ShowDialog()
                '-выходные переменные
                textStrategy = .TextNewStrategy
                FormLocationValue = .FormLocationValue
                .Dispose()
            End With

            ' TextNewStrategy was set to Nothing before the dialog, so Nothing here means the
            ' chooser gave back no template text.
            If Not textStrategy Is Nothing Then
                'здесь определяем строку vb с номером следующей стратегии
                'и  переменную VBComponentName (название VBComponent)
                'по ним сохраняем strategy01
                Dim _EditingVBE As New EditingVBE
                With _EditingVBE
                    ' The check below needs the workbook name, component name and code name all
                    ' set after this call; if any is Nothing the save target is unknown and the
                    ' flow stops.
                    .ReadNextStrategyNumber(StrategyBookName, VBComponentName, StrategyCodeName)
                End With
                'проверка стратегии
                If Not StrategyBookName Is Nothing And Not VBComponentName Is Nothing And Not StrategyCodeName Is Nothing Then
                    ' Start 1 and count -1 replace every occurrence, and CompareMethod.Text
                    ' ignores case, so "sub strategy01()" becomes "Sub " plus StrategyCodeName
                    ' plus "()". Text that calls Strategy01 any other way is left as is.
                    textStrategy = Replace(textStrategy, "Sub Strategy01()", "Sub " & StrategyCodeName & "()", 1, -1, CompareMethod.Text)
                Else
                    _ChoiceNewStrategyForm = Nothing
                    MsgBox(TextErrorParameterModule, MsgBoxStyle.Critical, TitleProject)
                    Exit Sub
                End If

                Dim _EditManagerForm As New EditManagerForm
                With _EditManagerForm
                    ' The editor opens where the chooser was last placed, so the user's window
                    ' position is kept from one dialog to the next.
                    .FormLocationValue = New Point(FormLocationValue.X, FormLocationValue.Y)
                    .textStrategy = textStrategy
                    .VBComponentName = VBComponentName
                    .StrategyBookName = StrategyBookName
                    .StrategyCodeName = StrategyCodeName
                    'стартуем форму
                    .ShowDialog()
                    .Dispose()
                End With
            End If
            ' The chooser, disposed once closed, is dropped after each run, so the next call creates a fresh one.
            _ChoiceNewStrategyForm = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, TitleProject)
        End Try
    End Sub
    Public Sub RunStrategyEditorOld()
        Try
            With MyExcelProperties.MyExcel.Application
                If .ActiveWorkbook Is Nothing Then Exit Sub
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, TitleProject)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Before the report form opens, it checks the license. A trial with days left shows the
    ''' remaining count. An expired trial shows the expiry text, opens registration and stops
    ''' without the report.
    ''' </summary>
    Public Sub RunDetailedReport()
        LoadAllConstantLanguage()
        Dim TRegError As New EncryptData.cReg(GroupNameProduct, secredIDstring, appIDstring)
        'если пробный период, то проверяем количество дней 
        If TRegError.IsTrial = True Then
            If TRegError.RestDays > 0 Then
                ' The day count is appended to the text, e.g. 5 days left shows the trial text
                ' followed by 5.
                MsgBox(TextTrialPeriod & TRegError.RestDays, MsgBoxStyle.Information, "")
                ' остаток дней пробного периода
            Else
                MsgBox(TextTrialExpired, MsgBoxStyle.Information, "")
                RunRegistration()
                Exit Sub
            End If
        Else
            ' When AllowedOptions equals 64 or 68, no message is shown and the report opens. Any
            ' other value gets the same remaining-days check as a trial.
            If (TRegError.AllowedOptions = 64 Or TRegError.AllowedOptions = 68) Then
            Else
                If TRegError.RestDays > 0 Then
                    MsgBox(TextTrialPeriod & TRegError.RestDays, MsgBoxStyle.Information, "")
                    ' остаток дней пробного периода
                Else
                    MsgBox(TextTrialExpired, MsgBoxStyle.Information, "")
                    RunRegistration()
                    Exit Sub
                End If
            End If

        End If

        Dim Show As Boolean = False
        RunAutoupdate(Show)
        'start
        If _CreateDetailedReportForm Is Nothing Then
            _CreateDetailedReportForm = New CreateDetailedReportForm
        Else
            If _CreateDetailedReportForm.IsDisposed Then _CreateDetailedReportForm = New CreateDetailedReportForm
        End If
        ' Shown without a modal loop, so this method returns while the report form is still open.
        _CreateDetailedReportForm.Show()
        _CreateDetailedReportForm = Nothing
    End Sub
    ''' <summary>
    ''' Reads the automatic-check setting, passes it ByRef to AutoUpdate, and saves whatever value
    ''' comes back. Every exception is caught and dropped, so a failed update check never stops the
    ''' command that called it.
    ''' </summary>
    Public Sub RunAutoupdate(Optional ByRef Shown As Boolean = False)
        'запуск автообновления
        Try
            Dim _CheckBoxAutomatically As Boolean = My.Settings.CheckBoxAutomatically
            With New AboutLibrary.AutoUpdate
                '-входные переменные
                .URLHomeVersion = "http://www.vendor.example/upload/files/" & GroupNameProduct & ".version"
                .URLHomeDownload = "http://www.vendor.example/products"
                .URLHomeNews = "http://www.vendor.example/news/"
                .NameProduct = GroupNameProduct
                ' The version key is kept under a per-product branch of the current user's
                ' registry, so each GroupNameProduct keeps its own version record.
                .HKEYCU = "Software\BRAREREL\" & GroupNameProduct & "\AutoUpdate\"
                .KeyReestr = "CurrentVersion"
                'старт формы
                .RunAutoupdate(_CheckBoxAutomatically, Shown)
                '-выходные переменные
            End With
            ' Saving after the call keeps any change AutoUpdate made to the automatic-check flag.
            With My.Settings
                .CheckBoxAutomatically = _CheckBoxAutomatically
                .Save()
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the cells whose text matches the configured header captions and returns their relative
    ''' addresses, such as "B1", through the ByRef arguments. All eight are reset to Nothing first,
    ''' so a missing header comes back as Nothing. Returns True only when the sheet was found and
    ''' scanned.
    ''' </summary>
    Public Shared Function ObrabotkaWorkBookHeaderSheet(ByRef WorkbookName As String, ByRef WorkSheetName As String, ByRef AddressHeaderDate As String, ByRef AddressHeaderOpen As String, ByRef AddressHeaderHigh As String, ByRef AddressHeaderLow As String, ByRef AddressHeaderClose As String, ByRef AddressHeaderVolume As String, ByRef AddressHeaderAdjClose As String, ByRef AddressHeaderOpenInt As String) As Boolean
        'синхронизация выбора рабочей книги и рабочего листа 08.10.14
        Dim result As Boolean = False
        Try
            'обновление выбора рабочего листа
            Dim tmpWorkbook As Microsoft.Office.Interop.Excel.Workbook
            Dim tmpWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
            Dim fullCellRange As String
            Dim LastRowNumber As Int32
            Dim LastColumnNumber As Int32
            Dim cellcontent As String
            ' The exit test runs after a row is scanned and checks for i greater than this value,
            ' so up to five rows are read: with 100 used rows, rows 1 to 5 are scanned; with 3
            ' used rows, rows 1 to 3.
            Dim numberOfHeadersRows As Int32 = 4
            'Номера Колонок
            AddressHeaderDate = Nothing
            AddressHeaderOpen = Nothing
            AddressHeaderHigh = Nothing
            AddressHeaderLow = Nothing
            AddressHeaderClose = Nothing
            AddressHeaderVolume = Nothing
            AddressHeaderAdjClose = Nothing
            AddressHeaderOpenInt = Nothing

            ' A workbook or sheet name that does not exist raises an error here, which the empty
            ' Catch turns into a False result.
            tmpWorkbook = MyExcelProperties.MyExcel.Workbooks(WorkbookName)
            tmpWorkSheet = tmpWorkbook.Worksheets(WorkSheetName)
            If Not tmpWorkSheet Is Nothing Then
                With tmpWorkSheet
                    'Определение последней заполненной строки
                    fullCellRange = GotoLastCell(tmpWorkSheet, "A1")
                    'Номера последней заполненной строки и колонки
                    LastRowNumber = .Range(fullCellRange).Row
                    LastColumnNumber = .Range(fullCellRange).Column
                    For i = 1 To LastRowNumber
                        For j = 1 To LastColumnNumber
                            ' Both sides of each Case are upper-cased, so "close" in the sheet
                            ' matches a "Close" setting.
                            cellcontent = UCase(tmpWorkSheet.Range("A1").Cells.Item(i, j).value)
                            ' Select Case takes the first matching Case only, and the scan runs
                            ' row by row, left to right, so a caption found twice keeps the
                            ' address of the later cell.
                            Select Case cellcontent
                                Case UCase(My.Settings.HeadersDate)
                                    AddressHeaderDate = (tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False))
                                Case UCase(My.Settings.HeadersOpen)
                                    AddressHeaderOpen = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                                Case UCase(My.Settings.HeadersHigh)
                                    AddressHeaderHigh = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                                Case UCase(My.Settings.HeadersLow)
                                    AddressHeaderLow = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                                Case UCase(My.Settings.HeadersClose)
                                    AddressHeaderClose = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                                Case UCase(My.Settings.HeadersVolume)
                                    AddressHeaderVolume = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                                Case UCase(My.Settings.HeadersAdjClose)
                                    AddressHeaderAdjClose = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                                Case UCase(My.Settings.HeadersOpenInterest)
                                    AddressHeaderOpenInt = tmpWorkSheet.Range("A1").Cells(i, j).Address(False, False)
                            End Select
                        Next
                        If i > numberOfHeadersRows Then Exit For
                    Next
                End With
                tmpWorkbook = Nothing
                tmpWorkSheet = Nothing
                ' True means the sheet was scanned, not that any header was found; callers must
                ' test each address for Nothing.
                result = True
            End If
        Catch
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns the relative address of the bottom-right cell of the real data. When Excel's last
    ''' cell is A1 or holds text, that cell is used. When it is blank or a single space, Find
    ''' searches backwards for the last row and the last column holding anything. The row and the
    ''' column come from two searches, so the combined cell itself can be empty.
    ''' </summary>
    Private Shared Function GotoLastCell(ByVal tmpSheet As Excel.Worksheet, ByVal startAddress As String) _
            As String
        GotoLastCell = startAddress
        ' Any error in the lookups jumps to badCell and returns startAddress. This includes Find
        ' returning Nothing on a sheet with formatting but no content, where reading .Row fails.
        On Error GoTo badCell
        GotoLastCell = startAddress
        ' xlCellTypeLastCell is the bottom-right corner of the used range. That corner
        ' can lie beyond the real data after cells are cleared or only formatted.
        Dim searchByRows As Integer
        ' These are the Excel values for xlByRows, xlByColumns and xlPrevious; late binding under
        ' Option Strict Off accepts them as plain integers.
        searchByRows = 1
        Dim searchByColumns As Integer
        searchByColumns = 2
        Dim XlSearchDirection As Integer
        XlSearchDirection = 2
        Dim lastcellcontent As String
        With tmpSheet
            GotoLastCell = .Range(startAddress).SpecialCells(Excel.XlCellType.xlCellTypeLastCell).Address(False, False)
            ' The cell value is turned into a String under Option Strict Off, so a number in the
            ' last cell counts as content and skips the Find searches.
            lastcellcontent = .Range(GotoLastCell).value
            If .Range(GotoLastCell).Address(False, False) = "A1" Then
                GotoLastCell = .Range(GotoLastCell).Address(False, False)
            Else
                If (lastcellcontent = "" Or lastcellcontent = " ") Then
                    Dim lastCellRowNumber As Integer
                    Dim lastCellColumnNumber As Integer
                    ' Find the last real row
                    lastCellRowNumber = .Cells.Find("*", .Cells.SpecialCells(Excel.XlCellType.xlCellTypeLastCell),
                    System.Reflection.Missing.Value, System.Reflection.Missing.Value, searchByRows,
                    XlSearchDirection, System.Reflection.Missing.Value, System.Reflection.Missing.Value).Row
                    ' Find the last real column
                    lastCellColumnNumber = .Cells.Find("*", .Cells.SpecialCells(Excel.XlCellType.xlCellTypeLastCell),
                    System.Reflection.Missing.Value, System.Reflection.Missing.Value, searchByColumns,
                    XlSearchDirection, System.Reflection.Missing.Value, System.Reflection.Missing.Value).Column
                    GotoLastCell = .Cells(lastCellRowNumber, lastCellColumnNumber).Address(False, False)
                Else
                    GotoLastCell = .Range(startAddress).SpecialCells(Excel.XlCellType.xlCellTypeLastCell).Address(False, False)
                End If
            End If
        End With
        Exit Function
badCell:
        ' An error here probably means that there are no filled cells.
        Err.Clear()
        GotoLastCell = startAddress
    End Function


    Public Shared Property FileNameIni() As String
        Get
            Return _FileNameIni
        End Get
        Set(ByVal value As String)
            _FileNameIni = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the "Path" value from the current user's registry key and sets FileNameIni to the
    ''' Strategys.INI file in that folder. A missing key makes OpenSubKey return Nothing, and the
    ''' call on it throws, which is caught and gives False. An empty path returns True but leaves
    ''' FileNameIni unchanged.
    ''' </summary>
    Private Shared Function LoadFileName() As Boolean
        LoadFileName = False
        Try
            Dim tRegKey As Microsoft.Win32.RegistryKey
            tRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\BRAREREL\BacktestingXLPro\")
            Dim Value_Path As String = CStr(tRegKey.GetValue("Path"))
            tRegKey.Close()
            If Not String.IsNullOrEmpty(Value_Path) Then FileNameIni = System.IO.Path.Combine(Value_Path, "Strategys.INI")
            LoadFileName = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Dir returns an empty string when nothing matches, and in Visual Basic string comparison an
    ''' empty string equals Nothing, so that case shows the file-not-found message and returns
    ''' False.
    ''' </summary>
    Private Shared Function OpenFileName(ByVal FileName) As Boolean
        Dim result As Boolean = False
        Try
            Dim FindFile As String
            FindFile = Dir(FileName)
            If FindFile <> Nothing Then
                result = True
            Else
                MsgBox(TextFileNotFound & FileName, MsgBoxStyle.OkOnly, TitleProject)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, TitleProject)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Gets the INI path, checks that the file exists, then loads the templates. The result of
    ''' LoadFileName is not checked, so a bad path is only caught by OpenFileName.
    ''' </summary>
    Private Shared Function GetTemplateStrategys(ByRef StrategyTable As Hashtable) As Boolean
        GetTemplateStrategys = False
        Try
            'получаем название ini файла
            LoadFileName()
            'проверяем наличие ini файла
            If Not OpenFileName(FileNameIni) Then Exit Function
            'загружаем стратегии в Hashtable
            If Not LoadStrategyToHashtable(StrategyTable) Then Exit Function
            GetTemplateStrategys = True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' The "macrogroups" section lists group names as key values. Each group has its own section,
    ''' whose key values are joined in order, one per line, into a single template text stored under
    ''' the group name. StrategyTable is replaced only when the whole load succeeds; on an error a
    ''' message is shown and the caller's table is left as it was.
    ''' </summary>
    Private Shared Function LoadStrategyToHashtable(ByRef StrategyTable As Hashtable) As Boolean
        LoadStrategyToHashtable = False
        Try
            'конструктор ini файла
            Dim IniFile As New IniFile(FileNameIni)
            'чтение списка групп
            Dim listGroupsArray As String() = Split(IniFile.INIRead("macrogroups"), vbNullChar)
            'запись списка групп Listgroups
            Dim listGroups As New List(Of String)
            listGroups.Clear()
            Dim item As String
            For Each item In listGroupsArray
                Dim groupName As String = Nothing
                If Not String.IsNullOrEmpty(item) Then groupName = IniFile.INIRead("macrogroups", item, "")
                If Not String.IsNullOrEmpty(groupName) Then listGroups.Add(groupName)
            Next

            'добавление в hashtabale
            Dim Table As New Hashtable 'создаем новый экземпляр
            Table.Clear()
            For Each group In listGroups
                ' Trailing null characters are trimmed first; otherwise each empty trailing piece
                ' would add a " " line to the template.
                Dim keyNames As String() = Split(IniFile.INIRead(group).TrimEnd(ChrW(0)), vbNullChar)
                Dim templateText As String = Nothing
                For Each keyName In keyNames
                    Dim keyValue As String = Nothing
                    If Not String.IsNullOrEmpty(keyName) Then keyValue = IniFile.INIRead(group, keyName, "")
                    ' A key whose read gives Nothing still adds a line holding a single space, so
                    ' line order is kept. Keys Line1 = "Sub Strategy01()" and Line2 = "End Sub"
                    ' give "Sub Strategy01()" and "End Sub", each followed by a newline.
                    If Not keyValue Is Nothing Then templateText = templateText & keyValue & vbNewLine Else templateText = templateText & " " & vbNewLine
                Next
                If Not String.IsNullOrEmpty(group) Then
                    ' When two keys name the same group, the first one loaded stays and the later
                    ' one is ignored.
                    If Not Table.ContainsKey(group) Then
                        Table.Add(group, templateText)
                    End If
                End If
            Next
            'назначение результирующей таблицы
            StrategyTable = Table
            LoadStrategyToHashtable = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, TitleProject)
        End Try
    End Function

End Class
