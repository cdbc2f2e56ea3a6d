''' <summary>
''' Reformats Visual Basic source text: RunFormatText joins ' _' continued lines, splits the text
''' into lines, and FormatTextComponent walks them one by one, separating any trailing comment and
''' splitting the code on statement colons. Each resulting statement goes through CheckTextInKey,
''' which reads its leading keywords to update a current and a next indentation level that the
''' caller threads from statement to statement. CheckTextInKey also adds line breaks from the
''' keyword table built in the constructor and hands the indented line to RunLineWrapping. The
''' public properties control indentation, blank lines and wrapping and are read throughout a run,
''' and KEYDeclare is reset to False at the start of each run.
''' </summary>
Public Class EditingText


    Private Const const_KEYDeclare As String = "'errMarker: "


    ''' <summary>
    ''' Receives the blank-line count of a procedure header while KEYDeclare is set, in place of
    ''' emitting those blank lines.
    ''' </summary>
    Public Property BeforeFunctionSub As Integer
    ''' <summary>
    ''' Cleared at the start of each FormatTextComponent run and at every End Function, End Sub or
    ''' End Property; while True, procedure headers store their blank-line count in
    ''' BeforeFunctionSub instead of emitting it.
    ''' </summary>
    Public Property KEYDeclare As Boolean

    ''' <summary>
    ''' Each indentation level becomes QuantityCharacters spaces; with the default of 4, level 2
    ''' gives 8 spaces.
    ''' </summary>
    Public Property SpaceCharacters As Boolean
    Public Property QuantityCharacters As Integer
    ''' <summary>
    ''' Gates every lookup in the keyword table: while False, ReturnBeforeAfter always fails, so no
    ''' blank lines are added and CheckTextInKey leaves both indentation levels as passed in.
    ''' </summary>
    Public Property InsertBlank As Boolean
    ''' <summary>
    ''' Makes Select Case open two levels instead of one, so Case lines sit one level deeper than
    ''' Select Case and their bodies two deeper; End Select closes the same amount.
    ''' </summary>
    Public Property IndentCase As Boolean
    ''' <summary>
    ''' When True, code inside a procedure starts at level 1 instead of level 0.
    ''' </summary>
    Public Property IndentEntire As Boolean
    Public Property TabCharacters As Boolean
    ''' <summary>
    ''' Number of tab characters put after the indentation on each continuation line produced by
    ''' RunLineWrapping.
    ''' </summary>
    Public Property AdditionalTabs As Integer
    ''' <summary>
    ''' RunLineWrapping returns the line unchanged unless EnabledLineWrapping is True and
    ''' CompactWrappedLines is False.
    ''' </summary>
    Public Property EnabledLineWrapping As Boolean
    Public Property CompactWrappedLines As Boolean
    ''' <summary>
    ''' Target line length for RunLineWrapping; a line shorter than this, counting its indentation,
    ''' is left whole.
    ''' </summary>
    Public Property LimitCharacrer As Integer
    ''' <summary>
    ''' Drops lines that are empty after trimming, and blank statement segments, before any
    ''' indenting.
    ''' </summary>
    Public Property RemoveEmptyLines As Boolean


    ''' <summary>
    ''' One keyword-table entry: Before is the number of line breaks put ahead of a matching line
    ''' and After the number put behind it, as CheckTextInKey ends up using them.
    ''' </summary>
    Private Structure record_FormatText
        Dim enabled As Boolean
        Dim KeyWords As String
        Dim Before As Integer
        Dim After As Integer
    End Structure


    ''' <summary>
    ''' Keyword table, grown by one slot per AddToRecordMas call; indexRecordFormatText is the next
    ''' free slot and so equals the entry count.
    ''' </summary>
    Private mRecord_FormatText() As record_FormatText
    Private indexRecordFormatText As Integer = 0

    ''' <summary>
    ''' Fills the keyword table from the constructor. Arguments are enabled, keyword, after-count,
    ''' before-count: IF with 1,1 puts one line break before and one after an If line, each Sub,
    ''' Function or Property form with 0,1 puts one before, and ElseIf and Case likewise get one
    ''' before. Lookups take the first case-insensitive match, so the second With entry is never
    ''' reached.
    ''' </summary>
    Private Sub Add_To_mRecord_FormatText()
        AddToRecordMas(True, "IF", 1, 1)
        AddToRecordMas(True, "Else", 0, 0)
        AddToRecordMas(True, "ElseIf", 0, 1)
        AddToRecordMas(True, "End If", 0, 0)
        AddToRecordMas(True, "Sub", 0, 1)
        AddToRecordMas(True, "Function", 0, 1)
        AddToRecordMas(True, "Property", 0, 1)
        AddToRecordMas(True, "Private Sub", 0, 1)
        AddToRecordMas(True, "Private Function", 0, 1)
        AddToRecordMas(True, "Private Property", 0, 1)
        AddToRecordMas(True, "Public Sub", 0, 1)
        AddToRecordMas(True, "Public Function", 0, 1)
        AddToRecordMas(True, "Public Property", 0, 1)
        AddToRecordMas(True, "Friend Sub", 0, 1)
        AddToRecordMas(True, "Friend Function", 0, 1)
        AddToRecordMas(True, "Friend Property", 0, 1)
        AddToRecordMas(True, "Static Sub", 0, 1)
        AddToRecordMas(True, "Static Function", 0, 1)
        AddToRecordMas(True, "Static Property", 0, 1)
        AddToRecordMas(True, "Do", 0, 1)
        AddToRecordMas(True, "With", 0, 1)
        AddToRecordMas(True, "For", 0, 1)
        AddToRecordMas(True, "Case", 0, 1)
        AddToRecordMas(True, "Select Case", 0, 0)
        AddToRecordMas(True, "End Select", 0, 0)
        AddToRecordMas(True, "Next", 0, 0)
        AddToRecordMas(True, "Loop", 0, 0)
        AddToRecordMas(True, "End Function", 0, 0)
        AddToRecordMas(True, "End Sub", 0, 0)
        AddToRecordMas(True, "End Property", 0, 0)
        AddToRecordMas(True, "With", 0, 1)
        AddToRecordMas(True, "End with", 0, 0)
    End Sub

    ''' <summary>
    ''' Appends one entry with ReDim Preserve; the parameter order puts parAfter ahead of parBefore,
    ''' matching the calls above.
    ''' </summary>
    Private Sub AddToRecordMas(ByVal parEnabled As Boolean, ByVal parKeyWords As String, ByVal parAfter As Integer, parBefore As Integer)
        ReDim Preserve mRecord_FormatText(indexRecordFormatText)
        mRecord_FormatText(indexRecordFormatText).enabled = parEnabled
        mRecord_FormatText(indexRecordFormatText).KeyWords = parKeyWords
        mRecord_FormatText(indexRecordFormatText).After = parAfter
        mRecord_FormatText(indexRecordFormatText).Before = parBefore
        indexRecordFormatText += 1

    End Sub


    ''' <summary>
    ''' Returns the 1-based position of the first apostrophe outside double quotes, or 0 when there
    ''' is none. Each quote toggles the in-string flag, so a doubled quote inside a string toggles
    ''' twice and leaves it unchanged; for x = "it's" ' note, the apostrophe in it's is skipped and
    ''' the later one is returned.
    ''' </summary>
    Private Function ProcessingCommentary(ByRef vText As Object) As Integer
        Dim pointComment As Integer = 0
        Dim index As Integer
        Dim signQuotes As Boolean
        Dim oneChar As String

        Try
            pointComment = 0

            ' The InStr check skips the character scan for lines with no apostrophe at all.
            If InStr(1, vText, "'") > 0 Then
                signQuotes = False
                index = 1
                Do
                    oneChar = Mid(vText, index, 1)
                    If oneChar = """" Then
                        signQuotes = IIf(Not signQuotes, True, False)
                        index += 1
                    ElseIf oneChar = "'" Then
                        If Not signQuotes Then
                            pointComment = index
                            Exit Do
                        Else
                            index += 1
                        End If
                    Else
                        index += 1
                    End If
                    If index > Len(vText) Then
                        Exit Do
                    End If
                Loop
            Else
                pointComment = 0
            End If
        Catch e As Exception
        End Try
        Return pointComment
    End Function


    ''' <summary>
    ''' Indents one statement and adds its line breaks. sCurrent and sNext are the caller's levels
    ''' for this line and for the following one, updated in place; the caller copies sNext into its
    ''' current level after each call. Example with IndentEntire and 4 spaces: Sub A() gives 0 then
    ''' 1, If x Then gives 1 then 2, the body line gets 8 spaces, and End If and End Sub bring the
    ''' levels back to 1 and then 0.
    ''' </summary>
    Private Function CheckTextInKey(ByRef sStr As String, ByRef sCurrent As Integer, ByRef sNext As Integer) As String
        Dim retVal As String = Nothing
        Dim strLinesBefore As String = Nothing
        Dim iBefore As Integer
        Dim iAfter As Integer
        Dim strBefore As String = Nothing
        Dim strAfter As String = Nothing
        Dim wordCmd As String = Nothing
        Dim wordKey As String = Nothing
        Dim locBefore As Integer
        Dim locAfter As Integer
        Dim lenKey As Integer
        Const tabWidth As Integer = 4
        Dim vLabel As String = Nothing


        ' Lines starting with a space or # are trimmed and never treated as labelled; other lines
        ' may begin with a line number or a word ending in a colon, which is held in vLabel and
        ' stripped before the keyword is read.
        If (Mid(sStr, 1, 1) = " " Or Mid(sStr, 1, 1) = "#") Then
            sStr = Trim(sStr)
            locBefore = InStr(1, sStr, " ")
            If (locBefore > 0) Then
                wordCmd = Mid(sStr, 1, locBefore - 1)
            Else
                wordCmd = sStr
            End If
        Else
            locBefore = InStr(1, sStr, " ")
            If (locBefore > 0) Then
                wordCmd = Mid(sStr, 1, locBefore - 1)
            Else
                wordCmd = sStr
            End If

            If IsNumeric(wordCmd) Then
                vLabel = wordCmd
            ElseIf Right(wordCmd, 1) = ":" Then
                vLabel = wordCmd
            Else
                ' continue
            End If

            If Len(vLabel) > 0 Then
                sStr = Mid(sStr, Len(vLabel) + 1)
                sStr = Trim(sStr)
                locBefore = InStr(1, sStr, " ")
                If (locBefore > 0) Then
                    wordCmd = Mid(sStr, 1, locBefore - 1)
                Else
                    wordCmd = sStr
                End If
            End If

        End If

        ' wordCmd is the first word, upper-cased, and decides block openers and Else-like lines; a
        ' one-word line gives the same text for wordCmd and wordKey.
        wordCmd = wordCmd.ToUpper

        ' Searching from just after the first space finds the second one, so wordKey spans the
        ' first two words: Private Sub Foo() gives PRIVATE SUB and End If gives END IF.
        locAfter = InStr(locBefore + 1, sStr, " ", CompareMethod.Text)
        If locAfter > 0 Then
            wordKey = Mid(sStr, 1, locAfter - 1)
        Else
            wordKey = sStr
        End If

        wordKey = wordKey.ToUpper

        ' Level changes and line-break counts come only from a successful ReturnBeforeAfter
        ' lookup, which needs InsertBlank and an enabled entry; a line whose keywords match
        ' nothing keeps sCurrent as the caller passed it.
        Select Case wordCmd
            ' A procedure header is placed at level 0 and opens its body at level 1 when
            ' IndentEntire is set.
            Case "FUNCTION", "SUB", "PROPERTY"
                If ReturnBeforeAfter(wordCmd, iAfter, iBefore) Then
                    sCurrent = 0
                    sNext = IIf(IndentEntire, 1, 0)
                    ' While KEYDeclare is set the header's leading line breaks are recorded in
                    ' BeforeFunctionSub and none are emitted.
                    If KEYDeclare Then
                        BeforeFunctionSub = iAfter
                        iAfter = 0
                    End If
                End If

            Case "WITH", "FOR", "DO"
                If ReturnBeforeAfter(wordCmd, iAfter, iBefore) Then
                    sCurrent = sNext
                    sNext = sNext + 1
                End If

            ' Only an If line ending in Then, compared case-insensitively, opens a block; a
            ' single-line If is placed at the current level and changes nothing else.
            Case "IF"
                If ReturnBeforeAfter(wordCmd, iAfter, iBefore) Then
                    If (StrComp(Right(sStr, 5), " THEN", CompareMethod.Text) = 0) Then
                        sCurrent = sNext
                        sNext = sNext + 1
                    Else
                        sCurrent = sNext
                    End If
                End If

            ' Else, ElseIf and Case lines are drawn back one level for this line only; sNext is
            ' untouched so the following lines stay inside the block.
            Case "ELSE", "ELSEIF", "CASE"
                If ReturnBeforeAfter(wordCmd, iAfter, iBefore) Then
                    sCurrent = sNext - 1
                End If

            ' Closers lower the level first and then place this line at the new level, aligning it
            ' with its opener.
            Case "NEXT", "LOOP"
                If ReturnBeforeAfter(wordCmd, iAfter, iBefore) Then
                    sNext = sNext - 1
                    sCurrent = sNext
                End If

        End Select

        Select Case wordKey
            ' End of a procedure resets both levels to 0 and clears KEYDeclare even when the
            ' lookup fails.
            Case "END FUNCTION", "END SUB", "END PROPERTY"
                If ReturnBeforeAfter(wordKey, iAfter, iBefore) Then
                    sCurrent = 0
                    sNext = 0
                End If
                KEYDeclare = False

            Case "END IF", "END WITH"
                If ReturnBeforeAfter(wordKey, iAfter, iBefore) Then
                    sNext = sNext - 1
                    sCurrent = sNext
                End If

            Case "END SELECT"
                If ReturnBeforeAfter(wordKey, iAfter, iBefore) Then
                    sNext = sNext - IIf(IndentCase, 2, 1)
                    sCurrent = sNext
                End If

            ' Select Case opens 2 levels with IndentCase and 1 without; since Case lines are drawn
            ' back one, they then sit one level inside Select Case or level with it, and End
            ' Select removes the same amount.
            Case "SELECT CASE"
                If ReturnBeforeAfter(wordKey, iAfter, iBefore) Then
                    sCurrent = sNext
                    sNext = sNext + IIf(IndentCase, 2, 1)
                End If

            ' Modifier-prefixed headers behave like the bare headers above; the lookup uses both
            ' words, so a pair missing from the table, such as PRIVATE STATIC, changes nothing.
            Case "PRIVATE FUNCTION", "PUBLIC FUNCTION", "FRIEND FUNCTION", "STATIC FUNCTION",
                    "PRIVATE SUB", "PUBLIC SUB", "FRIEND SUB", "STATIC SUB",
                    "PRIVATE STATIC", "PUBLIC STATIC", "FRIEND STATIC",
                    "PRIVATE PROPERTY", "PUBLIC PROPERTY", "FRIEND PROPERTY", "STATIC PROPERTY"
                If ReturnBeforeAfter(wordKey, iAfter, iBefore) Then
                    sCurrent = 0
                    sNext = IIf(IndentEntire, 1, 0)
                    If KEYDeclare Then
                        BeforeFunctionSub = iAfter
                        iAfter = 0
                    End If
                End If
        End Select

        ' A negative current level from unbalanced closers is clamped to 0 before the indentation
        ' is built.
        If sStr.Length > 0 Then
            sCurrent = IIf(sCurrent > 0, sCurrent, 0)
            ' TabCharacters indents by tabWidth (4) spaces per level, not by tab characters.
            ' When both flags are set, SpaceCharacters wins because it is assigned last.
            If Me.TabCharacters Then
                strBefore = Space(sCurrent * tabWidth)
            End If

            If Me.SpaceCharacters Then
                strBefore = Space(sCurrent * Me.QuantityCharacters)
            End If

            ' iAfter holds the table's Before count, giving line breaks put ahead of the line, and
            ' iBefore the After count put behind it; with the IF entry an If line gets one break
            ' on each side, which together with the caller's own line endings yields a blank line
            ' above and below.
            strLinesBefore = Replace(Space(iAfter), " ", vbCrLf) ' utilisé pour la valeur before

            strAfter = Replace(Space(iBefore), " ", vbCrLf)

            ' A label takes the start of the indentation so the statement keeps its column: with 8
            ' spaces of indentation, label 10 becomes 10 plus 6 spaces; a label as long as or
            ' longer than the indentation gets a single space after it.
            If Len(vLabel) > 0 Then ' Add local label to begain block
                If Len(vLabel) > Len(strBefore) Then
                    strBefore = vLabel & " "
                Else
                    lenKey = Len(strBefore) - Len(vLabel)
                    lenKey = IIf(lenKey > 0, lenKey, 1)
                    strBefore = vLabel & Space(lenKey)
                End If
            End If

            retVal = strLinesBefore & RunLineWrapping(strBefore, sStr) & strAfter

        Else

            ' An empty statement returns just the indentation, with no line breaks and no
            ' wrapping.
            If Me.TabCharacters Then
                strBefore = Space(sCurrent * tabWidth)
            End If

            If Me.SpaceCharacters Then
                strBefore = Space(sCurrent * Me.QuantityCharacters)
            End If

            retVal = strBefore
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Splits one indented line at unquoted spaces so each piece stays under LimitCharacrer, ending
    ''' every piece but the last with a continuation marker and a line break. Continuation pieces
    ''' are indented with spaces as wide as strSpace, which also blanks out a label, followed by
    ''' AdditionalTabs tab characters. Returns strSpace &amp; sLine when wrapping is off or the
    ''' whole line already fits.
    ''' </summary>
    Private Function RunLineWrapping(ByRef strSpace As String, ByRef sLine As String) As String
        RunLineWrapping = strSpace & sLine
        Try
            Dim minSpace As String = Space(Len(strSpace))
            Dim point1 As Integer, point2 As Integer
            Dim sText As String
            Dim fNext As Boolean
            If Not EnabledLineWrapping Then
                RunLineWrapping = strSpace & sLine
                Exit Function
            End If
            If CompactWrappedLines = True Then
                RunLineWrapping = strSpace & sLine
                Exit Function
            End If
            sText = sLine
            RunLineWrapping = Nothing
            If Len(strSpace) > Me.LimitCharacrer Then
                fNext = False
                Do
                    point1 = 1
                    point2 = ProcessingSpace(sText, point1)
                    RunLineWrapping &= IIf(fNext, minSpace, strSpace) &
                        IIf(fNext, StrDup(Me.AdditionalTabs, vbTab), Nothing) &
                        Mid(sText, 1, point2) & "_" & vbCrLf
                    sText = Mid(sText, point2)
                    fNext = True
                Loop While Len(sText) > 0
            Else
                If Len(strSpace) + Len(sText) < Me.LimitCharacrer Then
                    RunLineWrapping = strSpace & sLine
                    Exit Function
                Else
                    fNext = False
                    Do
                        point1 = 1
                        point2 = 0
                        ' Walks from space to space: point1 ends one past the last space that
                        ' still fits and point2 at the first that does not, or 0 when no unquoted
                        ' space remains. With 8 spaces of indentation, limit 80 and spaces at 30,
                        ' 60 and 75, the scan stops at 75 because 8 + 75 + 1 is not below 80,
                        ' leaving point1 at 61, so the first piece is the first 60 characters plus
                        ' _.
                        Do
                            point1 = point2 + 1
                            point2 = ProcessingSpace(sText, point1)
                            If point2 = 0 Then Exit Do
                        Loop While Len(strSpace) + point2 + 1 < Me.LimitCharacrer
                        ' point1 = 1 means even the first space is past the limit, or there is
                        ' none: the text up to that space is emitted with ' _' as one overlong
                        ' piece, or the whole rest is emitted and the loop ends.
                        If point1 = 1 Then
                            If point2 = 0 Then
                                RunLineWrapping &= IIf(fNext, minSpace, strSpace) &
                       IIf(fNext, StrDup(Me.AdditionalTabs, vbTab), Nothing) &
                       Mid(sText, 1) & vbCrLf
                                sText = Nothing
                            Else
                                RunLineWrapping &= IIf(fNext, minSpace, strSpace) &
                        IIf(fNext, StrDup(Me.AdditionalTabs, vbTab), Nothing) &
                        Mid(sText, 1, point2 - 1) & " _" &
                        vbCrLf
                                sText = Mid(sText, point2 + 1)
                            End If
                        Else
                            ' The piece already ends with the space it broke at, so only _ is
                            ' appended, and only while Len(sText) is greater than point1.
                            RunLineWrapping &= IIf(fNext, minSpace, strSpace) &
                           IIf(fNext, StrDup(Me.AdditionalTabs, vbTab), Nothing) &
                           Mid(sText, 1, point1 - 1) &
                           IIf(Len(sText) > point1, "_", Nothing) &
                           vbCrLf
                            sText = Mid(sText, point1)
                        End If
                        fNext = True
                    Loop While Len(sText) > 0
                End If
            End If
        Catch e As Exception
        End Try
    End Function

    ''' <summary>
    ''' Public entry point. FormatTextComponent catches its own exceptions and then returns Nothing,
    ''' so a failure during formatting reaches the caller as Nothing; the input is returned only if
    ''' an exception escapes that call.
    ''' </summary>
    Public Function RunFormatText(inputText As String) As String
        RunFormatText = inputText
        Try
            RunFormatText = FormatTextComponent(inputText)
        Catch e As Exception
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the whole text statement by statement, threading currentLevel and nextLevel through
    ''' every CheckTextInKey call so nesting carries across lines. Each output row ends with a line
    ''' break. Text with no lines left after blank removal is returned with only continuation
    ''' joining applied.
    ''' </summary>
    Private Function FormatTextComponent(vText As String) As String
        FormatTextComponent = Nothing
        Dim point1 As Integer, currentLevel As Integer, nextLevel As Integer
        Dim retVal As String
        Dim signColon As Boolean
        Dim signUnderline As Boolean
        Dim Count As Integer
        Dim myRowsColon As List(Of String)
        Dim commentStart As Integer
        Dim textLines() As String
        Dim newText As List(Of String)
        Dim Item As String
        Const tabWidth As Integer = 4


        Try

            point1 = 1
            retVal = Nothing
            signUnderline = False
            Count = 0
            KEYDeclare = False


            ' Continuation lines are joined first so each logical statement is indented and
            ' wrapped as one line.
            vText = DeleteUnderline(vText)


            myRowsColon = New List(Of String)
            myRowsColon.Clear()

            newText = New List(Of String)
            textLines = Split(vText, vbCrLf)
            newText.Clear()
            For Each Item In textLines
                newText.Add(Item)
            Next

            If Me.RemoveEmptyLines Then
                newText = DeleteNullLines(newText)
            End If

            If newText.Count > 0 Then

                For Each vRow As String In newText

                    ' Only the code before the comment is split on colons, so colons inside a
                    ' comment never start new statements.
                    commentStart = ProcessingCommentary(vRow)

                    signUnderline = False

                    ' ProcessingColon

                    If commentStart > 0 Then
                        myRowsColon = ProcessingColon(Mid(vRow, 1, commentStart - 1))

                    Else
                        myRowsColon = ProcessingColon(vRow)
                    End If

                    ' An empty list means the code part was blank and removed, so only the level
                    ' is carried forward.
                    If myRowsColon.Count > 0 Then
                        ' An empty first segment, from an empty code part kept when
                        ' RemoveEmptyLines is False, emits no statement; the line ending or
                        ' comment below is still written, so a kept empty line comes out empty.
                        If Len(myRowsColon(0)) = 0 Then
                        Else
                            ' The first segment is written as a label when it is a single
                            ' non-keyword word that the line starts with followed by a colon, as
                            ' Retry in Retry: x = 1; it is copied with its colon and not indented.
                            signColon = CheckTextLabel(myRowsColon(0)) AndAlso LTrim(vRow).StartsWith(myRowsColon(0) & ":")

                            Count = 1
                            ' Colon-joined statements are written one per line, each indented by
                            ' CheckTextInKey, with line breaks between them and the last one added
                            ' below.
                            For Each vRowColon As String In myRowsColon
                                If signColon Then
                                    retVal &= vRowColon & ":"
                                    signColon = False
                                Else
                                    retVal &= CheckTextInKey(vRowColon, currentLevel, nextLevel)


                                    ' The next statement starts at the level this one opened.
                                    currentLevel = nextLevel
                                End If
                                If Count <> myRowsColon.Count Then retVal &= vbCrLf
                                Count += 1
                            Next
                        End If

                        ' A trailing comment is appended right after the last statement, and
                        ' signUnderline marks it as written so the block below does not write it
                        ' again.
                        If commentStart > 0 Then
                            retVal &= Mid(vRow, commentStart) & vbCrLf
                            signUnderline = True
                        Else
                            retVal &= vbCrLf
                        End If
                    Else
                        currentLevel = nextLevel
                    End If



                    ' Reached only when the code part produced no segments, as on a comment-only
                    ' line with RemoveEmptyLines set: the comment is indented to the current level
                    ' using the same width rules as CheckTextInKey.
                    If commentStart > 0 And signUnderline = False Then

                        If TabCharacters Then
                            retVal &= Space(currentLevel * tabWidth)
                        End If

                        If SpaceCharacters Then
                            retVal &= Space(currentLevel * Me.QuantityCharacters)
                        End If

                        retVal &= Mid(vRow, commentStart) & vbCrLf
                    End If

                    point1 += 1
                Next

            Else
                retVal = vText
            End If

            FormatTextComponent = retVal

        Catch e As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for a single word with no space or dot that is not in the reserved-word
    ''' list, compared upper-cased: Retry gives True, Else or x.y give False. FormatTextComponent
    ''' uses it to tell a line label from a keyword before a colon.
    ''' </summary>
    Private Function CheckTextLabel(ByRef myStr As String) As Boolean
        Dim retVal As Boolean
        Dim point1 As Integer, point2 As Integer
        Dim sText As String
        Try
            point1 = InStr(1, myStr, " ")
            point2 = InStr(1, myStr, ".")
            retVal = False
            ' Both early exits return False.
            If point1 > 0 Then Exit Function
            If point2 > 0 Then Exit Function

            sText = UCase(myStr)
            Select Case sText
                Case "AND", "ARRAY", "BOOLEAN", "BYTE", "CASE", "CALL", "CHARACTERS", "CURRENCY"
                    'case ok
                Case "DATE", "DECIMAL", "DIM", "DO", "DOUBLE"
                    'case ok
                Case "ELSE", "ELSEIF", "END", "EQV", "EXIT"
                    'case ok
                Case "FALSE", "FRIEND", "FUNCTION", "FOR"
                    'case ok
                Case "GOTO"
                    'case ok
                Case "IF", "INTEGER", "IS", "IN", "IMP"
                    'case ok
                Case "LONG", "LOOP"
                    'case ok
                Case "MOD"
                    'case ok
                Case "NEXT", "NOT", "NULL"
                    'case ok
                Case "OBJECT", "OR"
                    'case ok
                Case "PRESERVE", "PRIVATE", "PROPERTY", "PUBLIC"
                    'case ok
                Case "REDIM"
                    'case ok
                Case "SELECT", "SINGLE", "STATIC", "STOP", "STRING", "SUB"
                    'case ok
                Case "TRUE", "TYPE"
                    'case ok
                Case "VARIANT"
                    'case ok
                Case "WITH"
                    'case ok
                Case "XOR"
                    'case ok
                Case Else
                    retVal = True
            End Select
        Catch e As Exception
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Joins continued lines: each ' _' plus line break becomes one space, and the rest is trimmed
    ''' so the continuation's indentation disappears. For a = 1 + _ followed by a line holding 2
    ''' indented by four spaces, the result is a = 1 + 2.
    ''' </summary>
    Private Function DeleteUnderline(sLine As String) As String
        Dim retVal As String = sLine
        Dim point1 As Integer
        Dim cText As String
        Dim newText As String
        Try
            point1 = 1
            cText = sLine
            newText = Nothing

            Do
                point1 = InStr(1, cText, " _" & vbCrLf, CompareMethod.Text)
                If point1 > 0 Then
                    newText = newText & Mid(cText, 1, point1 - 1) & " "

                    ' Skipping 4 characters passes the space, the underscore and the
                    ' carriage-return/line-feed pair.
                    cText = Mid(cText, point1 + 4)
                    cText = Trim(cText)

                Else
                    newText = newText & cText
                    Exit Do
                End If
            Loop While Len(cText) > 0
            retVal = newText
        Catch e As Exception
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Returns a new list holding, in order, the entries that are non-empty after trimming, each
    ''' kept untrimmed; the input list is not changed.
    ''' </summary>
    Private Function DeleteNullLines(vArray As List(Of String)) As List(Of String)
        DeleteNullLines = Nothing
        Dim retVal As New List(Of String)
        Dim oneString As String
        retVal.Clear()
        DeleteNullLines = retVal
        Try
            For Each str As String In vArray
                oneString = Trim(str)
                If oneString.Length > 0 Then retVal.Add(str)
            Next
            DeleteNullLines = retVal
        Catch e As Exception

        End Try
    End Function

    ''' <summary>
    ''' Linear, case-insensitive search for the first table entry equal to sKeyWord. Both outputs
    ''' are zeroed first; True comes back only when InsertBlank is set and that first match is
    ''' enabled, and a disabled first match ends the search with False. Callers pass their iAfter as
    ''' Before and their iBefore as After.
    ''' </summary>
    Private Function ReturnBeforeAfter(sKeyWord As String, ByRef Before As Integer, ByRef After As Integer) As Boolean
        Dim iMin As Integer, iMax As Integer
        Dim i As Integer
        ReturnBeforeAfter = False
        Before = 0
        After = 0
        If InsertBlank Then
            iMin = LBound(mRecord_FormatText)
            iMax = UBound(mRecord_FormatText)
            For i = iMin To iMax
                If StrComp(mRecord_FormatText(i).KeyWords, sKeyWord, CompareMethod.Text) = 0 Then
                    If mRecord_FormatText(i).enabled Then
                        Before = mRecord_FormatText(i).Before
                        After = mRecord_FormatText(i).After
                        ReturnBeforeAfter = True
                    End If
                    Exit For
                End If
            Next

        End If
    End Function


    ''' <summary>
    ''' Returns the 1-based position of the first space at or after Start that lies outside double
    ''' quotes, or 0 when there is none, including when every remaining space is inside a string.
    ''' Quote state is counted from Start, so Start must not fall inside a string literal;
    ''' RunLineWrapping always starts just past an unquoted space.
    ''' </summary>
    Private Function ProcessingSpace(ByRef vText As String, Optional Start As Integer = 1) As Integer
        Dim pointSpace As Integer
        Dim signQuotes As Boolean
        Dim oneChar As String

        Try
            pointSpace = Start

            signQuotes = False
            If InStr(Start, vText, " ", CompareMethod.Text) > 0 Then
                Do
                    oneChar = Mid(vText, pointSpace, 1)

                    If oneChar = """" Then
                        signQuotes = IIf(Not signQuotes, True, False)
                        pointSpace += 1
                    ElseIf oneChar = " " Then
                        If Not signQuotes Then
                            Return pointSpace
                        Else
                            pointSpace += 1
                        End If
                    Else
                        pointSpace += 1
                    End If
                    If pointSpace > Len(vText) Then
                        Exit Do
                    End If
                Loop
            Else
                Return 0
            End If

        Catch e As Exception

        End Try
    End Function

    Private Function ProcessingColon(ByRef vText As String) As List(Of String)
        Dim point1 As Integer
        Dim oneChar As String
        Dim newText As String
        Dim twoChar As String
        Dim strText() As String
        Dim myColon As New List(Of String)
        Dim signQuotes As Boolean
        Dim signBracket As Boolean
        myColon.Clear()
        ProcessingColon = myColon

        Try
            If InStr(1, vText, ":", CompareMethod.Binary) > 0 Then
                signQuotes = False
                newText = Nothing
                point1 = 1
                Do
                    oneChar = Mid(vText, point1, 1)
                    twoChar = Mid(vText, point1, 2)
                    If oneChar = """" Then
                        signQuotes = IIf(Not signQuotes, True, False)
                        newText &= oneChar
                        point1 += 1
                    ElseIf oneChar = "[" Then
                        signBracket = True
                        newText &= oneChar
                        point1 += 1
                    ElseIf oneChar = "]" Then
                        signBracket = False
                        newText &= oneChar
                        point1 += 1
                    Else
                        ' := is tested regardless of quote state, so it is kept whole inside
                        ' strings too, and both characters are consumed at once.
                        If twoChar = ":=" Then
                            newText &= vbCrLf
                            point1 += 2
                        Else
                            If oneChar = ":" Then
                                If signQuotes = True Then oneChar = vbCr
                                If signBracket = True Then oneChar = vbCr
                                newText &= oneChar
                                point1 += 1

                            Else
                                newText &= oneChar
                                point1 += 1
                            End If
                        End If
                    End If
                    If point1 > vText.Length Then
                        Exit Do
                    End If

                Loop
                strText = Split(Trim(newText), ":")
                For Each vStr As String In strText
                    vStr = vStr.Trim
                    If vStr.Length > 0 Then myColon.Add(vStr)
                Next

                If myColon.Count > 0 Then
                    Dim oneText As String
                    For ind As Integer = 0 To myColon.Count - 1
                        oneText = myColon(ind)
                        oneText = Replace(oneText, vbCrLf, ":=")
                        oneText = Replace(oneText, vbCr, ":")
                        myColon(ind) = oneText
                    Next
                    ProcessingColon = DeleteNullLines(myColon)
                End If
            Else
                myColon.Clear()
                myColon.Add(vText)
                If Me.RemoveEmptyLines Then
                    ProcessingColon = DeleteNullLines(myColon)
                Else
                    ProcessingColon = myColon
                End If

            End If
        Catch e As Exception

        End Try
    End Function


    ''' <summary>
    ''' Defaults: four-space levels, procedure bodies indented one level, no extra Case level, line
    ''' breaks from the keyword table, wrapping at 80 with one extra tab on continuation lines. The
    ''' keyword table is filled here so it exists before any ReturnBeforeAfter lookup.
    ''' </summary>
    Public Sub New()
        Me.IndentEntire = True
        Me.IndentCase = False
        Me.InsertBlank = True
        Me.QuantityCharacters = 4
        Me.SpaceCharacters = True
        Me.TabCharacters = False
        Me.BeforeFunctionSub = 0
        Me.KEYDeclare = False
        Me.AdditionalTabs = 1
        Me.EnabledLineWrapping = True
        Me.CompactWrappedLines = False
        Me.LimitCharacrer = 80
        Add_To_mRecord_FormatText()
    End Sub

End Class
