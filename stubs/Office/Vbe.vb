' Stand-in for Excel's VBA editor (Microsoft.Vbe.Interop): a VBA project per workbook whose code
' modules hold real lines (searched, inserted, deleted, procedures found by their Sub/Function
' lines as the editor does), its references, editor windows and command bars, only the members
' the code calls. Nothing here runs VBA.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Namespace Global.Microsoft.Vbe.Interop

    Public Enum vbext_ComponentType
        vbext_ct_StdModule = 1
    End Enum

    Public Enum vbext_ProcKind
        vbext_pk_Proc = 0
    End Enum

    Public Enum vbext_WindowState
        vbext_ws_Normal = 0
    End Enum

    Public Class VBE
        Private ReadOnly _CommandBars As New CommandBars()
        Private ReadOnly _Windows As New Windows()
        Private ReadOnly _MainWindow As New Window(Function() "Microsoft Visual Basic for Applications")
        Private ReadOnly _Events As New Events()

        Friend Sub New()
            _Windows.Add(New Window(Function() "Project - VBAProject"))
            _Windows.Add(New Window(Function() "Immediate"))
        End Sub

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return _CommandBars
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return _Windows
            End Get
        End Property

        Public ReadOnly Property MainWindow As Window
            Get
                Return _MainWindow
            End Get
        End Property

        Public ReadOnly Property Events As Events
            Get
                Return _Events
            End Get
        End Property
    End Class

    Public Class Windows
        Inherits OfficeCollection(Of Window)

        Default Public ReadOnly Property Item(Index As Object) As Window
            Get
                Return Find(Index, Function(w) w.Caption)
            End Get
        End Property

        Friend Sub Add(window As Window)
            Items.Add(window)
        End Sub
    End Class

    Public Class Window
        Private ReadOnly captionOf As Func(Of String)

        Public Property Visible As Boolean = True
        Public Property WindowState As vbext_WindowState

        Friend Sub New(caption As Func(Of String))
            captionOf = caption
        End Sub

        Public ReadOnly Property Caption As String
            Get
                Return captionOf()
            End Get
        End Property

        ''' <summary>Nothing here reads which window has the focus.</summary>
        Public Sub SetFocus()
        End Sub
    End Class

    ''' <summary>Hands out the event source of a command bar control: VBE.Events(control).</summary>
    Public Class Events
        Public ReadOnly Property CommandBarEvents(CommandBarControl As Object) As CommandBarEvents
            Get
                Dim source As New CommandBarEvents()
                DirectCast(CommandBarControl, CommandBarControl).ClickSources.Add(source)
                Return source
            End Get
        End Property
    End Class

    Public Class CommandBarEvents
        Public Event Click(CommandBarControl As Object, ByRef handled As Boolean, ByRef CancelDefault As Boolean)

        Friend Sub OnClick(control As Object, ByRef handled As Boolean, ByRef cancelDefault As Boolean)
            RaiseEvent Click(control, handled, cancelDefault)
        End Sub
    End Class

    Public Class VBProject
        Private ReadOnly _VBComponents As VBComponents
        Private ReadOnly _References As New References()

        Friend ReadOnly Workbook As Workbook

        Friend Sub New(book As Workbook)
            Workbook = book
            _VBComponents = New VBComponents(Me)
            ' A new project here holds only the ThisWorkbook document module, whereas Excel also
            ' gives a workbook's project one document module per worksheet.
            _VBComponents.AddDocument("ThisWorkbook")
        End Sub

        Public ReadOnly Property VBComponents As VBComponents
            Get
                Return _VBComponents
            End Get
        End Property

        Public ReadOnly Property References As References
            Get
                Return _References
            End Get
        End Property
    End Class

    Public Class VBComponents
        Inherits OfficeCollection(Of VBComponent)
        Private ReadOnly project As VBProject

        Friend Sub New(owner As VBProject)
            project = owner
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As VBComponent
            Get
                Return Find(Index, Function(c) c.Name)
            End Get
        End Property

        ''' <summary>A new empty module named as the editor names it (Module1, Module2...).</summary>
        Public Function Add(ComponentType As vbext_ComponentType) As VBComponent
            ' ComponentType is ignored here, so every call makes a standard module named ModuleN,
            ' whereas the real VBComponents.Add makes a class module or user form for those types.
            ' With Module1 and Module3 present, the loop stops at n = 2 and the new module is
            ' Module2.
            Dim n = 1
            While Items.Any(Function(c) String.Equals(c.Name, "Module" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Dim component As New VBComponent(project, "Module" & n)
            Items.Add(component)
            Return component
        End Function

        Friend Sub AddDocument(name As String)
            Items.Add(New VBComponent(project, name))
        End Sub
    End Class

    Public Class VBComponent
        Private ReadOnly _CodeModule As CodeModule

        Public Property Name As String
        Friend ReadOnly Project As VBProject

        Friend Sub New(owner As VBProject, componentName As String)
            Project = owner
            Name = componentName
            _CodeModule = New CodeModule(Me)
        End Sub

        Public ReadOnly Property CodeModule As CodeModule
            Get
                Return _CodeModule
            End Get
        End Property
    End Class

    Public Class CodeModule
        Private ReadOnly codeLines As New List(Of String)
        Private ReadOnly _CodePane As CodePane
        Private Shared ReadOnly EndOfProc As New Regex("^\s*End\s+(Sub|Function|Property)\b", RegexOptions.IgnoreCase)
        Private Const ProcHead As String = "^\s*((Public|Private|Friend|Static)\s+)*"

        Friend Sub New(owner As VBComponent)
            _CodePane = New CodePane(owner)
        End Sub

        Public ReadOnly Property CodePane As CodePane
            Get
                Return _CodePane
            End Get
        End Property

        Public ReadOnly Property CountOfLines As Integer
            Get
                Return codeLines.Count
            End Get
        End Property

        ''' <summary>Count codeLines from StartLine, joined by line breaks.</summary>
        Default Public ReadOnly Property Lines(StartLine As Integer, Count As Integer) As String
            Get
                Return String.Join(vbCrLf, codeLines.Skip(StartLine - 1).Take(Count))
            End Get
        End Property

        ''' <summary>Code (one or more codeLines) goes in before line Line; past the end it is appended.</summary>
        Public Sub InsertLines(Line As Integer, Code As String)
            codeLines.InsertRange(Math.Min(Math.Max(Line, 1) - 1, codeLines.Count), Regex.Split(Code, "\r\n|\r|\n"))
        End Sub

        Public Sub DeleteLines(StartLine As Integer, Optional Count As Integer = 1)
            codeLines.RemoveRange(StartLine - 1, Count)
        End Sub

        ''' <summary>Plain text search from (StartLine, StartColumn) to (EndLine, EndColumn); when found
        ''' the four bounds are set to the match.</summary>
        Public Function Find(Target As String, ByRef StartLine As Integer, ByRef StartColumn As Integer, ByRef EndLine As Integer,
                             ByRef EndColumn As Integer, Optional WholeWord As Boolean = False, Optional MatchCase As Boolean = False,
                             Optional PatternSearch As Boolean = False) As Boolean
            ' WholeWord and PatternSearch are ignored, so this is always a plain substring search,
            ' whereas the real CodeModule.Find honours both. A match must lie within one line, and
            ' on line EndLine its last character must fall at or before column EndColumn.
            Dim comparison = If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            For ln = Math.Max(StartLine, 1) To Math.Min(EndLine, codeLines.Count)
                Dim text = codeLines(ln - 1)
                Dim col = If(ln = StartLine, Math.Max(StartColumn, 1), 1)
                Dim lastCol = If(ln = EndLine, EndColumn, Integer.MaxValue)
                Dim at = If(col <= text.Length, text.IndexOf(Target, col - 1, comparison), -1)
                If at >= 0 AndAlso at + Target.Length <= lastCol Then
                    StartLine = ln : EndLine = ln : StartColumn = at + 1 : EndColumn = at + 1 + Target.Length
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>The first line of the procedure: comments and blank codeLines above its Sub/Function line
        ''' belong to it. Throws when the module has no such procedure.</summary>
        Public Function ProcStartLine(ProcName As String, ProcKind As vbext_ProcKind) As Integer
            ' ProcKind is ignored and only Sub or Function lines are matched, so property
            ' procedures are never found here, whereas the real ProcStartLine looks them up by
            ' their Get, Let or Set kind.
            Return ProcSpan(ProcName, ProcKind)(0)
        End Function

        ''' <summary>Lines from ProcStartLine through its End Sub/Function line.</summary>
        Public Function ProcCountLines(ProcName As String, ProcKind As vbext_ProcKind) As Integer
            Return ProcSpan(ProcName, ProcKind)(1)
        End Function

        Friend Function HasProc(procName As String) As Boolean
            Return FindProcLine(procName, vbext_ProcKind.vbext_pk_Proc) >= 0
        End Function

        Private Function FindProcLine(procName As String, kind As vbext_ProcKind) As Integer
            Dim head As New Regex(ProcHead & "(Sub|Function)\s+" & Regex.Escape(procName) & "\b", RegexOptions.IgnoreCase)
            Return codeLines.FindIndex(Function(l) head.IsMatch(l))
        End Function

        Private Function ProcSpan(procName As String, kind As vbext_ProcKind) As Integer()
            Dim head = FindProcLine(procName, kind)
            If head < 0 Then Throw New COMException("Sub or Function not defined: " & procName, &H800A0023)
            Dim last = head
            While last < codeLines.Count - 1 AndAlso Not EndOfProc.IsMatch(codeLines(last))
                last += 1
            End While
            Dim first = head
            While first > 0 AndAlso (codeLines(first - 1).Trim() = "" OrElse codeLines(first - 1).TrimStart().StartsWith("'"))
                first -= 1
            End While
            Return {first + 1, last - first + 1}
        End Function
    End Class

    Public Class CodePane
        Private ReadOnly component As VBComponent
        Private _Window As Window

        Friend Sub New(owner As VBComponent)
            component = owner
        End Sub

        ''' <summary>Opens the code window "Book - Module (Code)", made on first Show.</summary>
        Public Sub Show()
            Dim editor = component.Project.Workbook.Application.VBE
            If _Window Is Nothing Then
                _Window = New Window(Function() component.Project.Workbook.Name & " - " & component.Name & " (Code)")
                editor.Windows.Add(_Window)
            End If
            _Window.Visible = True
            _Window.SetFocus()
        End Sub
    End Class

    Public Class References
        Inherits OfficeCollection(Of Reference)

        ''' <summary>A new project's references: the VBA, Excel, OLE and Office libraries.</summary>
        Friend Sub New()
            For Each name In {"VBA", "Excel", "stdole", "Office"}
                Items.Add(New Reference(name))
            Next
        End Sub

        ''' <summary>
        ''' Item is a plain method here, not the default member it is on the real References
        ''' collection, so it must be called by name.
        ''' </summary>
        Public Function Item(Index As Object) As Reference
            Return Find(Index, Function(r) r.Name)
        End Function

        ''' <summary>A reference to a workbook or library file, named as its project (the file's name
        ''' without extension); a name already referenced is refused.</summary>
        Public Function AddFromFile(FileName As String) As Reference
            ' No file is opened or checked here, so any path gives a reference named after its
            ' file name, whereas the real AddFromFile raises an error when it cannot load the
            ' file.
            Dim name = IO.Path.GetFileNameWithoutExtension(FileName)
            If Items.Any(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New COMException("Name conflicts with existing module, project, or object library", &H800A802D)
            End If
            Dim reference As New Reference(name)
            Items.Add(reference)
            Return reference
        End Function
    End Class

    Public Class Reference
        Public ReadOnly Property Name As String

        Friend Sub New(projectName As String)
            Name = projectName
        End Sub
    End Class

End Namespace
