' Switches the Excel VBA editor into a strategy-editing layout and back again. SetMyVBECommandBars
' records which VBE command bars and windows were visible, but only while the persisted VBIsMine
' setting is False. It then hides them, shows only windows whose caption contains "Strategies",
' and rebuilds two custom bars through AddNewControl. RestoreVBECommandBars puts the recorded
' visibility back, deletes the custom bars and clears the tables and the flag, so it relies on
' state left by a prior SetMyVBECommandBars call.
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports Vbe = Microsoft.Vbe.Interop
Public Class EditingStrategy
    Const c_BacktestingXL As String = "BacktestingXL"
    Const c_BacktestingXLCmds As String = "BacktestingXLCmds"

    Private Shared _StrategyWorkBook As String
    ''' <summary>
    ''' Both routines empty this collection before the custom bars are rebuilt or deleted.
    ''' </summary>
    Public Shared EvtHandlers As New Collection

    Public Shared Property StrategyWorkBook() As String
        Get
            Return _StrategyWorkBook
        End Get
        Set(ByVal value As String)
            _StrategyWorkBook = value
        End Set
    End Property

    ''' <summary>
    ''' Creates one control on the named bar through a new VBECmdHandler, which is also passed to
    ''' AddControl as the handler. On an exception the message is shown and Nothing is returned.
    ''' </summary>
    Private Shared Function AddNewControl(ByRef cmdCtrl As String,
                                          ByRef CtrlCaption As String,
                                          ByRef CtrlFaceID As Integer,
                                          ByRef CtrlOnAction As String,
                                          Optional ByRef CtrlType As MsoControlType = MsoControlType.msoControlButton,
                                          Optional ByRef CtrlBeginGroup As Boolean = False,
                                          Optional ByRef CtrlStyle As MsoButtonStyle = MsoButtonStyle.msoButtonIconAndCaption) As CommandBarControl

        Dim Ctrl As CommandBarControl = Nothing

        Try

            Dim poHandler As New VBECmdHandler 'this can go out of scope because it's protected/controlled by the collection
            Ctrl = poHandler.AddControl(cmdCtrl, CtrlCaption, CtrlFaceID, CtrlOnAction, poHandler, CtrlType, CtrlBeginGroup, CtrlStyle)
            poHandler = Nothing

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "BacktestingXL Pro")
        End Try

        Return Ctrl
    End Function

    ''' <summary>
    ''' Maps each VBE command bar name to its visibility before the editor layout; filled only while
    ''' VBIsMine is False and read back by RestoreVBECommandBars.
    ''' </summary>
    Private Shared CmdBarNameVisible As New Hashtable
    ''' <summary>
    ''' Looked up by bar name to set visibility in the editor layout; a name with no entry gives
    ''' Nothing, which converts to False and hides the bar.
    ''' </summary>
    Private Shared CmdBarVBStrategyInterface As New Hashtable
    ''' <summary>
    ''' Maps VBE window captions to their prior visibility, recorded the same way as
    ''' CmdBarNameVisible.
    ''' </summary>
    Private Shared VBWindows As New Hashtable


    Public Shared Sub SetMyVBECommandBars()
        On Error GoTo L0

        Dim myCmd As Object
        Dim mysStr As String
        Dim astr As String
        Dim bvis, mystBool As Boolean
        Dim i, bookIndex, bookCount As Integer

        bookIndex = 1
        Dim cmbx As CommandBarComboBox
        Dim cmBxCtrl As Object
        Dim VBIsMine As Boolean = My.Settings.VBIsMine
        Dim myWin As Object
        ' Errors are ignored while deleting, since the custom bars may not exist yet; trapping
        ' returns to L0 once the handler collection is emptied.
        On Error Resume Next
        Dim oExcel As Excel.Application = MyExcelProperties.MyExcel.Application
        Dim VbeWindow As Vbe.VBE = oExcel.VBE
        VbeWindow.CommandBars(c_BacktestingXL).Delete()
        VbeWindow.CommandBars(c_BacktestingXLCmds).Delete()
        ' The count is captured first because it shrinks during the loop; removing index 1 each
        ' time empties the collection as the remaining items shift down.
        Dim n As Integer = EvtHandlers.Count
        For i = 1 To n
            EvtHandlers.Remove(1)
        Next
        On Error GoTo L0
        For Each myCmd In VbeWindow.CommandBars
            If Not VBIsMine Then
                If Not myCmd Is Nothing Then
                    mysStr = myCmd.Name
                    bvis = myCmd.Visible
                    If mysStr.Length > 0 Then
                        ' A name already recorded is kept, so a repeated bar name keeps the first
                        ' visibility seen.
                        If CmdBarNameVisible(mysStr) Is Nothing Then
                            CmdBarNameVisible.Add(mysStr, bvis)
                        End If
                    End If
                End If
            End If
            If Not myCmd Is Nothing Then
                If myCmd.Protection < 3 Then
                    mystBool = CmdBarVBStrategyInterface(myCmd.Name)
                    myCmd.Visible = mystBool
                End If
            End If
        Next
        For Each myWin In VbeWindow.Windows
            If Not myWin Is Nothing Then
                If myWin.Caption <> "" Then
                    If Not VBIsMine Then
                        ' Hashtable.Add throws on a repeated caption; that error goes to L0, which
                        ' reports it and resumes with the next statement.
                        VBWindows.Add(myWin.Caption, myWin.Visible)
                    End If
                    If Not (myWin.Caption Like "*Strategies*") Then
                        myWin.Visible = False
                    Else
                        myWin.Visible = True
                    End If
                End If
            End If
        Next
        VbeWindow = Nothing

        Call AddNewControl(c_BacktestingXLCmds, MLString.ml_string(156, "Add new strategy"), 598, "AddStrategy", CtrlBeginGroup:=True)
        Call AddNewControl(c_BacktestingXLCmds, MLString.ml_string(157, "Save workbook"), 3, "SaveBook", CtrlBeginGroup:=True)
        Call AddNewControl(c_BacktestingXL, MLString.ml_string(158, "Strategy report"), 956, "CreateDetailedReport", CtrlBeginGroup:=True)
        Call AddNewControl(c_BacktestingXL, MLString.ml_string(1, "Settings"), 222, "EditSettings", CtrlBeginGroup:=True)
        Call AddNewControl(c_BacktestingXL, MLString.ml_string(159, "Close strategy editor"), 1786, "CloseStrategyEditor", CtrlBeginGroup:=True)
        ' This dropdown runs ChangeBook; the Tag set below identifies it.
        cmBxCtrl = AddNewControl(c_BacktestingXLCmds, MLString.ml_string(160, "Workbook:"), 0, "ChangeBook", CtrlType:=MsoControlType.msoControlDropdown, CtrlBeginGroup:=True, CtrlStyle:=MsoButtonStyle.msoButtonIcon)
        cmbx = DirectCast(cmBxCtrl, CommandBarComboBox)
        cmbx.Tag = "ChangeBook"
        bookCount = oExcel.Workbooks.Count
        ' Add-ins are skipped and each name gets a leading space. For example, with an add-in,
        ' then B, then C, and StrategyWorkBook set to C, the list is " B", " C" and bookIndex is
        ' 2. With no match, bookIndex stays 1.
        For i = 1 To bookCount
            If Not oExcel.Workbooks(i).IsAddin() Then
                astr = " " & oExcel.Workbooks(i).Name
                cmbx.AddItem(astr)
                If oExcel.Workbooks(i).Name = EditingStrategy.StrategyWorkBook Then
                    bookIndex = cmbx.ListCount
                End If
            End If
        Next i
        cmbx.ListIndex = bookIndex
        cmbx.Width = 200

        oExcel = Nothing
        ' Marks the VBE as taken over, so later calls do not overwrite the recorded visibility
        ' with the hidden state.
        My.Settings.VBIsMine = True

        Exit Sub
L0:
        MsgBox(Err.Description & vbCrLf & "in BacktestingXL.EditingStrategy.SetMyVBECommandBars at line " & Erl)
        ' Resume Next continues after the failing statement, so one failure does not stop the rest
        ' of the layout.
        Resume Next
    End Sub
    ''' <summary>
    ''' Undoes SetMyVBECommandBars with every error ignored. Bars or windows missing from the
    ''' recorded tables get Nothing, which converts to False, so they end up hidden.
    ''' </summary>
    Public Shared Sub RestoreVBECommandBars()

        On Error Resume Next

        Dim VbeWindow As Vbe.VBE = MyExcelProperties.MyExcel.Application.VBE
        Dim ttCmd As Object
        Dim ttwin As Object
        Dim mytbool As Boolean
        ' Resets the Tools menu on the VBE menu bar to its built-in controls.
        VbeWindow.CommandBars("Menu Bar").Controls("Tools").Reset()
        For Each ttCmd In VbeWindow.CommandBars
            Dim mysStr As String = ttCmd.Name
            If mysStr.Length > 0 Then
                mytbool = CmdBarNameVisible(mysStr)
                ttCmd.Visible = mytbool
            End If
        Next
        For Each ttwin In VbeWindow.Windows
            Dim mysStr As String = ttwin.Caption
            If mysStr.Length > 0 Then
                mytbool = VBWindows(mysStr)
                ttwin.Visible = mytbool
            End If
        Next
        Dim n As Integer = EvtHandlers.Count
        For i As Integer = 1 To n
            EvtHandlers.Remove(1)
        Next
        VbeWindow.CommandBars(c_BacktestingXL).Delete()
        VbeWindow.CommandBars(c_BacktestingXLCmds).Delete()

        ' Clearing the flag and the tables lets the next SetMyVBECommandBars call record the
        ' current visibility afresh.
        My.Settings.VBIsMine = False

        CmdBarNameVisible.Clear()
        VBWindows.Clear()

        VbeWindow = Nothing
    End Sub

    Public Shared Sub NewStrategiesWorkbook()

    End Sub

    Public Shared Function NewStrategiesModule() As Boolean

    End Function

End Class
