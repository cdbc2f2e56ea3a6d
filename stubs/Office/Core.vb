' Stand-in for the Office command bars (Microsoft.Office.Core) of the VBA editor: toolbars and
' their controls held in memory, only the members the code calls. A control's Execute raises the
' Click of every CommandBarEvents the editor handed out for it (VBE.Events(control)).
Imports System.Runtime.InteropServices
Imports Microsoft.Vbe.Interop

Namespace Global.Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlDropdown = 3
    End Enum

    Public Enum MsoButtonStyle
        msoButtonIcon = 1
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoBarProtection
        msoBarNoChangeVisible = 8
    End Enum

    ''' <summary>The collections of this stand-in: 1-based, indexed by number or by name.</summary>
    Public MustInherit Class OfficeCollection(Of T)
        Implements IEnumerable(Of T)
        Protected ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Protected Function Find(Index As Object, nameFor As Func(Of T, String)) As T
            If TypeOf Index Is String Then
                For Each item In Items
                    If String.Equals(nameFor(item).Replace("&", ""), CStr(Index).Replace("&", ""), StringComparison.OrdinalIgnoreCase) Then Return item
                Next
            ElseIf IsNumeric(Index) AndAlso CInt(Index) >= 1 AndAlso CInt(Index) <= Items.Count Then
                Return Items(CInt(Index) - 1)
            End If
            Throw New COMException("Subscript out of range: " & CStr(Index), &H8002000B)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class CommandBars
        Inherits OfficeCollection(Of CommandBar)

        ''' <summary>The editor's own bars: the menu bar (which cannot be hidden) and its toolbars.</summary>
        Friend Sub New()
            ' The editor's real set of bars is larger, since its pop-up menus and its other
            ' toolbars are command bars too; here there are only the menu bar and four toolbars,
            ' so looking up any other bar name throws.
            Dim menu = Add("Menu Bar", MsoBarPosition.msoBarTop, True, False)
            menu.Protection = MsoBarProtection.msoBarNoChangeVisible
            For Each caption In {"&File", "&Edit", "&View", "&Insert", "&Debug", "&Run", "&Tools", "&Window", "&Help"}
                Dim control = menu.Controls.Add()
                control.Caption = caption : control.BuiltInCaption = caption
            Next
            Add("Standard", MsoBarPosition.msoBarTop, False, False)
            For Each name In {"Edit", "Debug", "UserForm"}
                Add(name, MsoBarPosition.msoBarTop, False, False).Visible = False
            Next
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                Return Find(Index, Function(b) b.Name)
            End Get
        End Property

        ''' <summary>A new visible bar; a name already in use is refused, as in Office.</summary>
        Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing,
                            Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
            ' Position, MenuBar and Temporary are ignored here; in Office, Position places the
            ' bar, and Temporary:=True makes the bar go away when the host program closes.
            Dim barName = If(TypeOf Name Is String, CStr(Name), "Custom " & (Count + 1))
            If Items.Any(Function(b) String.Equals(b.Name, barName, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("Invalid procedure call or argument: a command bar " & barName & " exists")
            End If
            Dim bar As New CommandBar(Me, barName)
            Items.Add(bar)
            Return bar
        End Function

        Friend Sub Remove(bar As CommandBar)
            Items.Remove(bar)
        End Sub
    End Class

    Public Class CommandBar
        Private ReadOnly owner As CommandBars
        Private ReadOnly _Controls As New CommandBarControls()

        Public ReadOnly Property Name As String
        ''' <summary>
        ''' Every bar starts visible here, including one made by Add; in Office a bar made by
        ''' CommandBars.Add stays hidden until Visible is set to True.
        ''' </summary>
        Public Property Visible As Boolean = True
        Public Property Protection As MsoBarProtection

        Friend Sub New(bars As CommandBars, barName As String)
            owner = bars
            Name = barName
        End Sub

        Public ReadOnly Property Controls As CommandBarControls
            Get
                Return _Controls
            End Get
        End Property

        Public Sub Delete()
            owner.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarControls
        Inherits OfficeCollection(Of CommandBarControl)

        Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                Return Find(Index, Function(c) c.Caption)
            End Get
        End Property

        ''' <summary>A button, or a combo box for the drop-down type, at the end.</summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing,
                            Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            ' Id, Parameter, Before and Temporary are ignored, so a control always goes at the end
            ' and every type except the drop-down becomes a plain button; Office inserts ahead of
            ' the control at Before, and it gives other control kinds for types such as
            ' msoControlPopup.
            Dim kind = If(Type Is Nothing OrElse TypeOf Type Is System.Reflection.Missing, MsoControlType.msoControlButton, CType(Type, MsoControlType))
            Dim control As CommandBarControl = If(kind = MsoControlType.msoControlDropdown, New CommandBarComboBox(kind), New CommandBarButton(kind))
            Items.Add(control)
            Return control
        End Function
    End Class

    Public Class CommandBarControl
        Friend ReadOnly ClickSources As New List(Of CommandBarEvents)
        Friend BuiltInCaption As String = ""

        Public ReadOnly Property Type As MsoControlType
        Public Property Caption As String = ""
        Public Property DescriptionText As String = ""
        Public Property BeginGroup As Boolean
        Public Property FaceId As Integer
        Public Property Style As MsoButtonStyle
        Public Property OnAction As String = ""
        Public Property Tag As String = ""
        Public Property Width As Integer = 23
        Public Property Visible As Boolean = True

        Friend Sub New(kind As MsoControlType)
            Type = kind
        End Sub

        ''' <summary>A click: each CommandBarEvents of this control raises Click.</summary>
        Public Sub Execute()
            Dim handled = False, cancelDefault = False
            For Each source In ClickSources.ToList()
                source.OnClick(Me, handled, cancelDefault)
            Next
        End Sub

        ''' <summary>Back to the control as Office built it.</summary>
        Public Sub Reset()
            Caption = BuiltInCaption
            OnAction = ""
            Visible = True
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Friend Sub New(kind As MsoControlType)
            MyBase.New(kind)
        End Sub
    End Class

    Public Class CommandBarComboBox
        Inherits CommandBarControl
        Private ReadOnly items As New List(Of String)

        Friend Sub New(kind As MsoControlType)
            MyBase.New(kind)
        End Sub

        ''' <summary>Adds an entry at the end, or at the 1-based Index.</summary>
        Public Sub AddItem(Text As String, Optional Index As Object = Nothing)
            If IsNumeric(Index) Then items.Insert(CInt(Index) - 1, Text) Else items.Add(Text)
        End Sub

        ''' <summary>1-based; 0 when nothing is chosen.</summary>
        Public Property ListIndex As Integer

        Public ReadOnly Property ListCount As Integer
            Get
                Return items.Count
            End Get
        End Property

        ''' <summary>
        ''' This Text is read-only and comes only from ListIndex; in Office the combo box's Text can
        ''' also be set.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                Return If(ListIndex >= 1 AndAlso ListIndex <= items.Count, items(ListIndex - 1), "")
            End Get
        End Property
    End Class

End Namespace
