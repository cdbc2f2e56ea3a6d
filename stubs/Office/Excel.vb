' Stand-in for Excel (Microsoft.Office.Interop.Excel), the host program the add-in and the RefEdit
' control talk to: plain in-memory workbooks, sheets and cells, only the members the code calls.
' Workbooks.Open reads a CSV file into a workbook of one sheet; Range.Select raises the sheet's
' SelectionChange and the application's SheetSelectionChange as a mouse selection would;
' Application.Run looks a macro up in the host's AddInMacros table or in a workbook's VBA code.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core
Imports Microsoft.Vbe.Interop

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlLineStyle
        xlLineStyleNone = -4142
    End Enum

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum Constants
        xlAutomatic = -4105
    End Enum

    Public Enum XlCellType
        xlCellTypeLastCell = 11
    End Enum

    Public Delegate Sub DocEvents_SelectionChangeEventHandler(Target As Range)

    Public Interface DocEvents_Event
        Event SelectionChange As DocEvents_SelectionChangeEventHandler
    End Interface

    Public Class Application
        Private ReadOnly _Workbooks As Workbooks
        Private _VBE As Global.Microsoft.Vbe.Interop.VBE
        Private _ActiveWorkbook As Workbook

        ''' <summary>Add-in macros by full name as Run is given it (e.g.
        ''' "BacktestingXLpro.xlam!BacktestingProcedures.LoadData"); the host registers them.</summary>
        Public ReadOnly Property AddInMacros As New Dictionary(Of String, Func(Of Object(), Object))(StringComparer.OrdinalIgnoreCase)
        Public Property ScreenUpdating As Boolean = True

        Public Event SheetSelectionChange(Sh As Object, Target As Excel.Range)

        Public Sub New()
            _Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _Workbooks
            End Get
        End Property

        Public Property ActiveWorkbook As Workbook
            Get
                Return _ActiveWorkbook
            End Get
            Friend Set(value As Workbook)
                _ActiveWorkbook = value
            End Set
        End Property

        Public ReadOnly Property VBE As Global.Microsoft.Vbe.Interop.VBE
            Get
                If _VBE Is Nothing Then _VBE = New Global.Microsoft.Vbe.Interop.VBE()
                Return _VBE
            End Get
        End Property

        ''' <summary>An address on the active sheet, or on a sheet of the active workbook it names.</summary>
        Public ReadOnly Property Range(Cell1 As Object) As Excel.Range
            Get
                If _ActiveWorkbook Is Nothing Then Throw New COMException("No active workbook", Errors.AppError)
                Return _ActiveWorkbook.ActiveSheet.Range(Cell1)
            End Get
        End Property

        ''' <summary>Runs "'Book'!Proc", "Book!Module.Proc" or "Proc": an add-in macro from AddInMacros
        ''' gets the arguments (Missing ones left out) and its answer is returned; a procedure found in an
        ''' open workbook's VBA code is not interpreted (Nothing is returned); anything else throws.</summary>
        Public Function Run(Macro As Object, ParamArray Args() As Object) As Object
            Dim name As String = CStr(Macro)
            Dim given = Args.Where(Function(a) Not TypeOf a Is System.Reflection.Missing).ToArray()
            Dim found As Func(Of Object(), Object) = Nothing
            If AddInMacros.TryGetValue(name, found) Then Return found(given)
            Dim m = Regex.Match(name, "^(?:'((?:[^']|'')+)'!|([^'!]+)!)?(?:([^.!]+)\.)?([^.!]+)$")
            If m.Success Then
                Dim bookName = If(m.Groups(1).Success, m.Groups(1).Value.Replace("''", "'"), m.Groups(2).Value)
                For Each book As Workbook In _Workbooks
                    If bookName = "" OrElse String.Equals(book.Name, bookName, StringComparison.OrdinalIgnoreCase) Then
                        For Each component As VBComponent In book.VBProject.VBComponents
                            If Not m.Groups(3).Success OrElse String.Equals(component.Name, m.Groups(3).Value, StringComparison.OrdinalIgnoreCase) Then
                                If component.CodeModule.HasProc(m.Groups(4).Value) Then Return Nothing
                            End If
                        Next
                    End If
                Next
            End If
            Throw New COMException("Cannot run the macro '" & name & "'. The macro may not be available in this workbook or all macros may be disabled.", Errors.AppError)
        End Function

        Friend Sub OnSelect(target As Excel.Range)
            _ActiveWorkbook = target.Worksheet.Parent
            target.Worksheet.Parent.ActiveSheet = target.Worksheet
            target.Worksheet.OnSelectionChange(target)
            RaiseEvent SheetSelectionChange(target.Worksheet, target)
        End Sub
    End Class

    Friend Module Errors
        ' The HRESULT Excel answers with: its own application error.
        Public Const AppError As Integer = &H800A03EC
    End Module

    Public Class Workbooks
        Inherits OfficeCollection(Of Workbook)
        Private ReadOnly _Application As Application
        Private added As Integer

        Friend Sub New(app As Application)
            _Application = app
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                Return Find(Index, Function(b) b.Name)
            End Get
        End Property

        ''' <summary>Opens a CSV file: a workbook named as the file, one sheet named as the file without
        ''' its extension, numbers and dates converted as Excel does.</summary>
        Public Function Open(Filename As String) As Workbook
            Dim book As New Workbook(_Application, Path.GetFileName(Filename))
            Dim sheet = book.Worksheets.Add()
            sheet.Name = Path.GetFileNameWithoutExtension(Filename)
            Dim row = 0
            ' Each line of the file becomes one row, so a quoted field that holds a line break is
            ' split across rows here, while Excel keeps it in one cell.
            For Each line In File.ReadAllLines(Filename)
                row += 1
                Dim fields = SplitCsv(line)
                For col = 1 To fields.Count
                    If fields(col - 1) <> "" Then sheet.SetCell(row, col, Convert(fields(col - 1)))
                Next
            Next
            Return AddBook(book)
        End Function

        ''' <summary>A new workbook BookN with one sheet, Sheet1.</summary>
        Public Function Add() As Workbook
            added += 1
            Dim book As New Workbook(_Application, "Book" & added)
            book.Worksheets.Add()
            Return AddBook(book)
        End Function

        Private Function AddBook(book As Workbook) As Workbook
            Items.Add(book)
            _Application.ActiveWorkbook = book
            Return book
        End Function

        Private Shared Function Convert(text As String) As Object
            Dim number As Double, day As Date
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            If Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, day) Then Return day
            Return text
        End Function

        Private Shared Function SplitCsv(line As String) As List(Of String)
            Dim fields As New List(Of String), field As New System.Text.StringBuilder(), quoted = False
            For i = 0 To line.Length - 1
                Dim c = line(i)
                If c = """"c AndAlso quoted AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                    field.Append(c) : i += 1
                ElseIf c = """"c Then
                    quoted = Not quoted
                ElseIf c = ","c AndAlso Not quoted Then
                    fields.Add(field.ToString()) : field.Clear()
                Else
                    field.Append(c)
                End If
            Next
            fields.Add(field.ToString())
            Return fields
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _Application As Application
        Private ReadOnly _Worksheets As Sheets
        Private ReadOnly _VBProject As VBProject

        Public Property Name As String
        Public Property IsAddin As Boolean
        Friend Property ActiveSheet As Worksheet

        Friend Sub New(app As Application, bookName As String)
            _Application = app
            Name = bookName
            _Worksheets = New Sheets(Me)
            _VBProject = New VBProject(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _Application
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return _Worksheets
            End Get
        End Property

        Public ReadOnly Property VBProject As VBProject
            Get
                Return _VBProject
            End Get
        End Property
    End Class

    Public Class Sheets
        Inherits OfficeCollection(Of Worksheet)
        Private ReadOnly _Parent As Workbook

        Friend Sub New(book As Workbook)
            _Parent = book
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Return Find(Index, Function(s) s.Name)
            End Get
        End Property

        ''' <summary>A new sheet SheetN after the others, made the active one; its document module
        ''' joins the workbook's VBA project.</summary>
        Public Function Add() As Worksheet
            ' The new sheet is always added after the last sheet; in Excel, Sheets.Add with no
            ' Before or After argument inserts the sheet ahead of the active sheet.
            Dim n = Items.Count + 1
            While Items.Any(Function(s) String.Equals(s.Name, "Sheet" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Dim sheet As New Worksheet(_Parent, "Sheet" & n)
            Items.Add(sheet)
            _Parent.ActiveSheet = sheet
            _Parent.VBProject.VBComponents.AddDocument("Sheet" & Items.Count)
            Return sheet
        End Function
    End Class

    Public Class Worksheet
        Implements DocEvents_Event
        Private ReadOnly _Parent As Workbook
        Private ReadOnly cellValues As New Dictionary(Of Long, Object)
        ' The used range only grows, as in Excel until the workbook is saved.
        Friend LastRow, LastColumn As Integer

        Public Property Name As String
        Public Event SelectionChange As DocEvents_SelectionChangeEventHandler Implements DocEvents_Event.SelectionChange

        Friend Sub New(book As Workbook, sheetName As String)
            _Parent = book
            Name = sheetName
        End Sub

        Public ReadOnly Property Parent As Workbook
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _Parent.Application
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Excel.Range(Me, 1, 1, Excel.Range.MaxRow, Excel.Range.MaxColumn)
            End Get
        End Property

        ''' <summary>"B2", "$B$2:$C$4", or with a sheet of this workbook in front ("'Data'!B2").</summary>
        Public ReadOnly Property Range(Cell1 As Object) As Excel.Range
            Get
                Dim address = CStr(Cell1)
                Dim m = Regex.Match(address, "^(?:'((?:[^']|'')+)'|([^'!]+))!(.*)$")
                If Not m.Success Then Return Excel.Range.Parse(Me, address)
                Dim sheetName = If(m.Groups(1).Success, m.Groups(1).Value.Replace("''", "'"), m.Groups(2).Value)
                Return Excel.Range.Parse(_Parent.Worksheets(sheetName), m.Groups(3).Value)
            End Get
        End Property

        Friend Function GetCell(row As Integer, column As Integer) As Object
            Dim value As Object = Nothing
            cellValues.TryGetValue(CLng(row) << 16 Or column, value)
            Return value
        End Function

        Friend Sub SetCell(row As Integer, column As Integer, value As Object)
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                cellValues.Remove(CLng(row) << 16 Or column)
            Else
                cellValues(CLng(row) << 16 Or column) = value
            End If
            LastRow = Math.Max(LastRow, row)
            LastColumn = Math.Max(LastColumn, column)
        End Sub

        ''' <summary>The filled cells as (row, column), in no order.</summary>
        Friend Iterator Function FilledCells() As IEnumerable(Of Integer())
            For Each key In cellValues.Keys
                Yield {CInt(key >> 16), CInt(key And &HFFFF)}
            Next
        End Function

        Friend Sub OnSelectionChange(target As Excel.Range)
            RaiseEvent SelectionChange(target)
        End Sub
    End Class

    Public Class Range
        Friend Const MaxRow As Integer = 1048576, MaxColumn As Integer = 16384
        Private ReadOnly _Worksheet As Worksheet
        Private ReadOnly row1, col1, row2, col2 As Integer

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            _Worksheet = sheet
            row1 = r1 : col1 = c1 : row2 = r2 : col2 = c2
        End Sub

        Friend Shared Function Parse(sheet As Worksheet, address As String) As Range
            ' Only A1-style cells and rectangles are accepted; whole columns ("A:A"), whole rows
            ' ("1:3"), comma-joined areas and defined names, which Excel accepts, throw here.
            Dim m = Regex.Match(address.Trim(), "^\$?([A-Za-z]{1,3})\$?(\d+)(?::\$?([A-Za-z]{1,3})\$?(\d+))?$")
            If m.Success Then
                Dim c1 = ColumnNumber(m.Groups(1).Value), r1 = CInt(m.Groups(2).Value)
                Dim c2 = If(m.Groups(3).Success, ColumnNumber(m.Groups(3).Value), c1)
                Dim r2 = If(m.Groups(4).Success, CInt(m.Groups(4).Value), r1)
                If Math.Min(r1, r2) >= 1 AndAlso Math.Max(r1, r2) <= MaxRow AndAlso Math.Max(c1, c2) <= MaxColumn Then
                    Return New Range(sheet, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
                End If
            End If
            Throw New COMException("Exception from HRESULT: 0x800A03EC (no such range: " & address & ")", Errors.AppError)
        End Function

        Private Shared Function ColumnNumber(letters As String) As Integer
            For Each c In letters.ToUpperInvariant()
                ColumnNumber = ColumnNumber * 26 + (AscW(c) - AscW("A"c) + 1)
            Next
        End Function

        Private Shared Function ColumnLetters(column As Integer) As String
            Dim letters = ""
            While column > 0
                letters = ChrW(AscW("A"c) + (column - 1) Mod 26) & letters
                column = (column - 1) \ 26
            End While
            Return letters
        End Function

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return _Worksheet
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return row1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return col1
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>A cell counted from this range's top-left corner.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, ColumnIndex As Object) As Range
            Get
                ' Both indexes go through CInt, so a column given as letters (Cells(2, "B")),
                ' which Excel accepts, throws here instead.
                Dim r = row1 + CInt(RowIndex) - 1, c = col1 + CInt(ColumnIndex) - 1
                Return New Range(_Worksheet, r, c, r, c)
            End Get
        End Property

        ''' <summary>As Excel writes it: "B2", "$B$2", "B2:C4"; one cell's address for a single cell.</summary>
        Public ReadOnly Property Address(Optional RowAbsolute As Boolean = True, Optional ColumnAbsolute As Boolean = True) As String
            Get
                Dim first = CellAddress(row1, col1, RowAbsolute, ColumnAbsolute)
                If row1 = row2 AndAlso col1 = col2 Then Return first
                Return first & ":" & CellAddress(row2, col2, RowAbsolute, ColumnAbsolute)
            End Get
        End Property

        Private Shared Function CellAddress(r As Integer, c As Integer, rowAbs As Boolean, colAbs As Boolean) As String
            Return If(colAbs, "$", "") & ColumnLetters(c) & If(rowAbs, "$", "") & r
        End Function

        ''' <summary>The (top-left) cell's value. Setting fills every cell with the value.</summary>
        Public Property Value As Object
            Get
                ' Only the top-left cell is read, even for a range of several cells, for which
                ' Excel returns a 2-D array of all the values.
                Return _Worksheet.GetCell(row1, col1)
            End Get
            Set(value As Object)
                For r = row1 To row2
                    For c = col1 To col2
                        _Worksheet.SetCell(r, c, value)
                    Next
                Next
            End Set
        End Property

        ''' <summary>Only xlCellTypeLastCell: the bottom-right corner of the sheet's used range.</summary>
        Public Function SpecialCells(Type As XlCellType, Optional Value As Object = Nothing) As Range
            If Type <> XlCellType.xlCellTypeLastCell Then Throw New COMException("No cells were found.", Errors.AppError)
            Return New Range(_Worksheet, Math.Max(1, _Worksheet.LastRow), Math.Max(1, _Worksheet.LastColumn), Math.Max(1, _Worksheet.LastRow), Math.Max(1, _Worksheet.LastColumn))
        End Function

        ''' <summary>The first filled cell of this range after After (wrapping round) whose text
        ''' holds What (* and ? wildcards, any case); by rows (SearchOrder 1) or columns (2), forwards
        ''' (1) or backwards (2, xlPrevious). Nothing when none matches.</summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing,
                             Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing,
                             Optional SearchDirection As Object = Nothing, Optional MatchCase As Object = Nothing,
                             Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
            ' LookIn, LookAt, MatchCase, MatchByte and SearchFormat are ignored, so What is always
            ' matched anywhere in the cell's text and in any case; Excel honours LookAt:=xlWhole
            ' and MatchCase:=True and also keeps these settings from one Find to the next.
            Dim byColumns = IsGiven(SearchOrder) AndAlso CInt(SearchOrder) = 2
            Dim backwards = IsGiven(SearchDirection) AndAlso CInt(SearchDirection) = 2
            Dim pattern = ("*" & WildcardPattern(CStr(What)) & "*").ToUpperInvariant()
            Dim start = If(IsGiven(After), DirectCast(After, Range), New Range(_Worksheet, row1, col1, row1, col1))
            Dim keyOf = Function(r As Integer, c As Integer) If(byColumns, CLng(c) << 21 Or r, CLng(r) << 21 Or c)
            Dim startKey = keyOf(start.Row, start.Column)
            Dim hits = _Worksheet.FilledCells().Where(
                Function(rc) rc(0) >= row1 AndAlso rc(0) <= row2 AndAlso rc(1) >= col1 AndAlso rc(1) <= col2 AndAlso
                    CStr(_Worksheet.GetCell(rc(0), rc(1))).ToUpperInvariant() Like pattern).
                OrderBy(Function(rc) keyOf(rc(0), rc(1))).ToList()
            If hits.Count = 0 Then Return Nothing
            Dim hit = If(backwards,
                If(hits.LastOrDefault(Function(rc) keyOf(rc(0), rc(1)) < startKey), hits.Last()),
                If(hits.FirstOrDefault(Function(rc) keyOf(rc(0), rc(1)) > startKey), hits.First()))
            Return New Range(_Worksheet, hit(0), hit(1), hit(0), hit(1))
        End Function

        Private Shared Function IsGiven(value As Object) As Boolean
            Return value IsNot Nothing AndAlso Not TypeOf value Is System.Reflection.Missing
        End Function

        ' Excel's wildcards (* ?) as a VB Like pattern.
        Private Shared Function WildcardPattern(what As String) As String
            Dim pattern As New System.Text.StringBuilder()
            ' The tilde gets no special treatment, so "~*" is read as a tilde followed by a
            ' wildcard; in Excel, "~*" and "~?" match a literal asterisk or question mark.
            For Each c In what
                If c = "["c OrElse c = "#"c Then
                    pattern.Append("[" & c & "]")
                Else
                    pattern.Append(c)
                End If
            Next
            Return pattern.ToString()
        End Function

        ''' <summary>Makes this range the selection, as a mouse selection in the sheet would.</summary>
        Public Function [Select]() As Object
            ' The range's workbook and sheet are made active first, so Select works on any sheet
            ' here; in Excel, selecting a range on a sheet that is not active raises a run-time
            ' error.
            _Worksheet.Application.OnSelect(Me)
            Return True
        End Function

        ''' <summary>Only what the RefEdit control's BordersRange names; borders are not kept.</summary>
        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders()
            End Get
        End Property
    End Class

    Public Class Borders
        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Return New Border()
            End Get
        End Property
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property ColorIndex As Object
    End Class

End Namespace
