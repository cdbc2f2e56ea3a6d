' Adds buttons to command bars in the Visual Basic Editor and runs an Excel macro when one is
' clicked. AddControl finds or creates the named bar and adds a control whose OnAction holds the
' macro name. It then binds the control's click events to the EvtHandler field of the handler
' object passed in, and stores that handler in EvtHandlers. EvtHandler_Click reads OnAction from
' the clicked control and passes it to Application.Run. Both AddControl and the click handler skip
' errors rather than raise them.
Imports Office = Microsoft.Office.Core

Public Class VBECmdHandler

    Public WithEvents EvtHandler As Microsoft.Vbe.Interop.CommandBarEvents

    ''' <summary>
    ''' Fires through the WithEvents field once AddControl has bound it; a failing macro run is
    ''' ignored, and the click is still marked handled.
    ''' </summary>
    Private Sub EvtHandler_Click( _
    ByVal CommandBarControl As Object, _
    ByRef handled As Boolean, _
    ByRef CancelDefault As Boolean) Handles EvtHandler.Click

        On Error Resume Next

        ' Every optional macro argument is passed as Missing, so Run treats it as omitted and
        ' calls the macro with no arguments.
        MyExcel.Application.Run( _
            CommandBarControl.OnAction, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value, _
            Reflection.Missing.Value )

        ' Reports the click as handled and cancels the editor's default action for the control.
        handled = True
        CancelDefault = True
    End Sub

    ''' <summary>
    ''' The handler passed in, not this instance, receives the events; its field holds one event
    ''' source, so reusing one handler for two controls rebinds it to the latest. Returns the new
    ''' control, or Nothing if adding it failed.
    ''' </summary>
    Public Function AddControl(ByRef cmdCtrlName As String, _
                                ByRef CtrlCaption As String, _
                                ByRef CtrlFaceID As Integer, _
                                ByRef CtrlOnAction As String, _
                                ByRef objVBECmdHandler As VBECmdHandler, _
                                Optional ByRef CtrlType As Office.MsoControlType = _
                                            Office.MsoControlType.msoControlButton, _
                                Optional ByRef CtrlBeginGroup As Boolean = _
                                            False, _
                                Optional ByRef CtrlStyle As Office.MsoButtonStyle = _
                                                    Office.MsoButtonStyle.msoButtonIconAndCaption _
                                                                                                        ) As Office.CommandBarControl

        AddControl = Nothing

        On Error Resume Next

        Dim objVBE As Microsoft.Vbe.Interop.VBE = MyExcel.Application.VBE
        Dim objCmdCtrlBar As Office.CommandBar
        Dim objCmdCtrlBarCtrl As Office.CommandBarControl

        If IsCommandBars(cmdCtrlName) = False Then
            ' The bar goes at the top, is not a menu bar and is not temporary.
            objCmdCtrlBar = objVBE.CommandBars.Add(cmdCtrlName, _
                                                    Office.MsoBarPosition.msoBarTop, _
                                                    False, _
                                                    False)
        Else
            objCmdCtrlBar = objVBE.CommandBars(cmdCtrlName)
        End If

        objCmdCtrlBarCtrl = objCmdCtrlBar.Controls.Add( _
                            CtrlType, _
                            Reflection.Missing.Value, _
                            Reflection.Missing.Value, _
                            Reflection.Missing.Value, _
                            Reflection.Missing.Value)

        objCmdCtrlBarCtrl.BeginGroup = CtrlBeginGroup
        objCmdCtrlBarCtrl.Caption = CtrlCaption
        objCmdCtrlBarCtrl.DescriptionText = CtrlCaption
        ' A face ID or style of zero or below keeps the control's default; for example, CtrlFaceID
        ' 0 sets no icon.
        If CtrlFaceID > 0 Then objCmdCtrlBarCtrl.FaceId = CtrlFaceID
        If CtrlStyle > 0 Then objCmdCtrlBarCtrl.Style = CtrlStyle
        objCmdCtrlBarCtrl.OnAction = CtrlOnAction

        objVBECmdHandler.EvtHandler = objVBE.Events.CommandBarEvents(objCmdCtrlBarCtrl)
        objCmdCtrlBar.Visible = True

        ' Holding the handler in the collection keeps its event binding reachable after this
        ' method returns.
        EvtHandlers.Add(objVBECmdHandler)

        AddControl = objCmdCtrlBarCtrl

        objVBE = Nothing
    End Function

    ''' <summary>
    ''' Returns True only if a bar with this name exists and has a non-empty name; the lookup throws
    ''' for an unknown name, and the empty Catch turns that into False.
    ''' </summary>
    Private Function IsCommandBars(ByRef Name As String) As Boolean

        IsCommandBars = False
        Try
            Dim s As String = MyExcel.Application.VBE.CommandBars(Name).Name
            If s.Length > 0 Then
                IsCommandBars = True
            End If
        Catch ex As Exception

        End Try
    End Function

End Class
