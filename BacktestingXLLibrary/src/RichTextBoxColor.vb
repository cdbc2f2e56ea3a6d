Imports System.Text

''' <summary>
''' Colours the VBA text of a strategy for a RichTextBox and knows the names a strategy may not
''' use as its own: VBA keywords and the names the strategy API reserves.
''' </summary>
Module RichTextBoxColor

    ''' <summary>VBA reserved words (statements, declarations, types and operators).</summary>
    Private ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "And", "As", "Boolean", "ByRef", "Byte", "ByVal", "Call", "Case", "Const", "Currency",
        "Date", "Decimal", "Declare", "Dim", "Do", "Double", "Each", "Else", "ElseIf", "End",
        "Enum", "Eqv", "Erase", "Exit", "Explicit", "Friend", "For", "Function", "Get", "GoSub",
        "GoTo", "If", "Imp", "In", "Integer", "Is", "Let", "Like", "Long", "Loop", "Me", "Mod",
        "New", "Next", "Not", "Object", "On", "Option", "Optional", "Or", "ParamArray", "Preserve",
        "Private", "Property", "Public", "ReDim", "Resume", "Return", "Select", "Set", "Single",
        "Static", "Step", "Stop", "String", "Sub", "Then", "To", "Type", "Until", "Variant", "Wend",
        "While", "With", "Xor"}

    ''' <summary>Keywords that are values, so they may stand as an operand.</summary>
    Private ReadOnly Literals As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "True", "False", "Nothing", "Empty", "Null"}

    ''' <summary>The strategy API's own names: its commands and the strategy's name variable.</summary>
    Private ReadOnly Commands As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "Buy", "Sell", "Short", "Cover", "StrategyName"}

    ''' <summary>True for a VBA keyword that is not a value (If, Then, And, Dim ...).</summary>
    Public Function RezervFields(ByVal text As String) As Boolean
        Return Keywords.Contains(Trim(text))
    End Function

    ''' <summary>True for a name of the strategy API (a command, StrategyName, a StrategyNN procedure).</summary>
    Public Function RezervFieldsCommand(ByVal text As String) As Boolean
        Dim name As String = Trim(text)
        Return Commands.Contains(name) OrElse name Like "[Ss]trategy##"
    End Function

    ''' <summary>
    ''' True for what cannot stand on a side of "a = b": a keyword, or text holding "=", ":" or a
    ''' comment mark, which would turn the line into another statement.
    ''' </summary>
    Public Function RezervFieldsOperatorAssign(ByVal text As String) As Boolean
        Return RezervFields(text) OrElse (text IsNot Nothing AndAlso text.IndexOfAny({"="c, ":"c, "'"c}) >= 0)
    End Function

    ''' <summary>
    ''' The names the strategy text uses as operands, in order of first use, each once: identifiers
    ''' (with their argument list, e.g. Rng("G2")) that are no keyword, value or API name, outside
    ''' strings and comments; the procedure's own name is left out.
    ''' </summary>
    Public Function ReturnOperandList(ByVal text As String) As List(Of String)
        Dim result As New List(Of String)
        If text Is Nothing Then Return result
        For Each line As String In Split(Replace(text, vbCr, ""), vbLf)
            Dim i As Integer = 0
            Dim previous As String = ""
            While i < line.Length
                Dim c As Char = line(i)
                If c = "'"c Then
                    Exit While
                ElseIf c = """"c Then
                    i = line.IndexOf(""""c, i + 1)
                    If i < 0 Then Exit While
                    i += 1
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim start As Integer = i
                    While i < line.Length AndAlso (Char.IsLetterOrDigit(line(i)) OrElse line(i) = "_"c)
                        i += 1
                    End While
                    Dim name As String = line.Substring(start, i - start)
                    If i < line.Length AndAlso line(i) = "("c Then
                        Dim close As Integer = line.IndexOf(")"c, i)
                        If close > i + 1 Then
                            i = close + 1
                            name = line.Substring(start, i - start)
                        End If
                    End If
                    Dim bare As String = name.Split("("c)(0)
                    If Not (Keywords.Contains(bare) OrElse Literals.Contains(bare) OrElse RezervFieldsCommand(bare) OrElse
                            previous.Equals("Sub", StringComparison.OrdinalIgnoreCase) OrElse
                            result.Contains(name, StringComparer.OrdinalIgnoreCase)) Then result.Add(name)
                    previous = bare
                Else
                    i += 1
                End If
            End While
        Next
        Return result
    End Function

    ''' <summary>
    ''' RTF of the VBA text: keywords blue, comments green, strings dark red, in a fixed-width font
    ''' of the given character set.
    ''' </summary>
    Public Function MakeRTF(ByVal text As String, ByVal charSet As Byte) As String
        Dim rtf As New StringBuilder
        rtf.Append("{\rtf1\ansi\deff0{\fonttbl{\f0\fmodern\fcharset" & charSet & " Courier New;}}")
        rtf.Append("{\colortbl ;\red0\green0\blue255;\red0\green128\blue0;\red163\green21\blue21;}")
        rtf.Append("\f0\fs20 ")
        Dim lines As String() = Split(Replace(If(text, ""), vbCr, ""), vbLf)
        Dim current As Integer = 0
        For n As Integer = 0 To lines.Length - 1
            Dim line As String = lines(n)
            Dim i As Integer = 0
            While i < line.Length
                Dim c As Char = line(i)
                If c = "'"c Then
                    AppendRun(rtf, line.Substring(i), 2, current)
                    i = line.Length
                ElseIf c = """"c Then
                    Dim close As Integer = line.IndexOf(""""c, i + 1)
                    If close < 0 Then close = line.Length - 1
                    AppendRun(rtf, line.Substring(i, close - i + 1), 3, current)
                    i = close + 1
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim start As Integer = i
                    While i < line.Length AndAlso (Char.IsLetterOrDigit(line(i)) OrElse line(i) = "_"c)
                        i += 1
                    End While
                    Dim word As String = line.Substring(start, i - start)
                    If Keywords.Contains(word) OrElse Literals.Contains(word) Then
                        AppendRun(rtf, word, 1, current)
                    Else
                        AppendRun(rtf, word, 0, current)
                    End If
                Else
                    AppendRun(rtf, c.ToString(), 0, current)
                    i += 1
                End If
            End While
            If n < lines.Length - 1 Then rtf.Append("\par" & vbCrLf)
        Next
        rtf.Append("}")
        Return rtf.ToString()
    End Function

    ''' <summary>
    ''' Appends a run in a colour, switching colour only before text, so no empty coloured run is
    ''' left (Mono's RichTextBox fails on those).
    ''' </summary>
    Private Sub AppendRun(ByVal rtf As StringBuilder, ByVal part As String, ByVal colour As Integer, ByRef current As Integer)
        If colour <> current Then
            rtf.Append("\cf" & colour & " ")
            current = colour
        End If
        AppendEscaped(rtf, part)
    End Sub

    Private Sub AppendEscaped(ByVal rtf As StringBuilder, ByVal part As String)
        For Each c As Char In part
            Select Case c
                Case "\"c, "{"c, "}"c
                    rtf.Append("\" & c)
                Case ChrW(9)
                    rtf.Append("\tab ")
                Case Else
                    If AscW(c) < 128 Then
                        rtf.Append(c)
                    Else
                        rtf.Append("\u" & CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0)) & "?")
                    End If
            End Select
        Next
    End Sub

End Module
