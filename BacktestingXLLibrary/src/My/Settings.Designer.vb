Option Strict On
Option Explicit On

Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "Функциональные возможности автоматического сохранения My.Settings"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("en")>  _
        Public Property Language() As Global.System.Globalization.CultureInfo
            Get
                Return CType(Me("Language"),Global.System.Globalization.CultureInfo)
            End Get
            Set
                Me("Language") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("423, 400")>  _
        Public Property SettingsForm() As Global.System.Drawing.Size
            Get
                Return CType(Me("SettingsForm"),Global.System.Drawing.Size)
            End Get
            Set
                Me("SettingsForm") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property SettingsPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("SettingsPosition"),Global.System.Drawing.Point)
            End Get
            Set
                Me("SettingsPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxOneDayDelay() As Boolean
            Get
                Return CType(Me("CheckBoxOneDayDelay"),Boolean)
            End Get
            Set
                Me("CheckBoxOneDayDelay") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property BuyIndex() As Integer
            Get
                Return CType(Me("BuyIndex"),Integer)
            End Get
            Set
                Me("BuyIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property SellIndex() As Integer
            Get
                Return CType(Me("SellIndex"),Integer)
            End Get
            Set
                Me("SellIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9.95")>  _
        Public Property TextBoxCommissions() As Decimal
            Get
                Return CType(Me("TextBoxCommissions"),Decimal)
            End Get
            Set
                Me("TextBoxCommissions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property RadioButtonPrice() As Boolean
            Get
                Return CType(Me("RadioButtonPrice"),Boolean)
            End Get
            Set
                Me("RadioButtonPrice") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property RadioButtonPercent() As Boolean
            Get
                Return CType(Me("RadioButtonPercent"),Boolean)
            End Get
            Set
                Me("RadioButtonPercent") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5000")>  _
        Public Property TextBoxInitialCapital() As Decimal
            Get
                Return CType(Me("TextBoxInitialCapital"),Decimal)
            End Get
            Set
                Me("TextBoxInitialCapital") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowZoomSortWindow() As Boolean
            Get
                Return CType(Me("CheckBoxShowZoomSortWindow"),Boolean)
            End Get
            Set
                Me("CheckBoxShowZoomSortWindow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowStrategyName() As Boolean
            Get
                Return CType(Me("CheckBoxShowStrategyName"),Boolean)
            End Get
            Set
                Me("CheckBoxShowStrategyName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowNetProfit() As Boolean
            Get
                Return CType(Me("CheckBoxShowNetProfit"),Boolean)
            End Get
            Set
                Me("CheckBoxShowNetProfit") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowTotalNumberOfTrades() As Boolean
            Get
                Return CType(Me("CheckBoxShowTotalNumberOfTrades"),Boolean)
            End Get
            Set
                Me("CheckBoxShowTotalNumberOfTrades") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowNumberOfWinningTrades() As Boolean
            Get
                Return CType(Me("CheckBoxShowNumberOfWinningTrades"),Boolean)
            End Get
            Set
                Me("CheckBoxShowNumberOfWinningTrades") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowNumberOfLosingTrades() As Boolean
            Get
                Return CType(Me("CheckBoxShowNumberOfLosingTrades"),Boolean)
            End Get
            Set
                Me("CheckBoxShowNumberOfLosingTrades") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShowAverageWinLoss() As Boolean
            Get
                Return CType(Me("CheckBoxShowAverageWinLoss"),Boolean)
            End Get
            Set
                Me("CheckBoxShowAverageWinLoss") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxTrackEquity() As Boolean
            Get
                Return CType(Me("CheckBoxTrackEquity"),Boolean)
            End Get
            Set
                Me("CheckBoxTrackEquity") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxLongs() As Boolean
            Get
                Return CType(Me("CheckBoxLongs"),Boolean)
            End Get
            Set
                Me("CheckBoxLongs") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxShorts() As Boolean
            Get
                Return CType(Me("CheckBoxShorts"),Boolean)
            End Get
            Set
                Me("CheckBoxShorts") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxDoNotLimitLongPositions() As Boolean
            Get
                Return CType(Me("CheckBoxDoNotLimitLongPositions"),Boolean)
            End Get
            Set
                Me("CheckBoxDoNotLimitLongPositions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxDoNotLimitShortPositions() As Boolean
            Get
                Return CType(Me("CheckBoxDoNotLimitShortPositions"),Boolean)
            End Get
            Set
                Me("CheckBoxDoNotLimitShortPositions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property StrategyBookName() As String
            Get
                Return CType(Me("StrategyBookName"),String)
            End Get
            Set
                Me("StrategyBookName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property VBIsMine() As Boolean
            Get
                Return CType(Me("VBIsMine"),Boolean)
            End Get
            Set
                Me("VBIsMine") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("530, 340")>  _
        Public Property CreateDetailedReportForm() As Global.System.Drawing.Size
            Get
                Return CType(Me("CreateDetailedReportForm"),Global.System.Drawing.Size)
            End Get
            Set
                Me("CreateDetailedReportForm") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property CreateDetailedReportPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("CreateDetailedReportPosition"),Global.System.Drawing.Point)
            End Get
            Set
                Me("CreateDetailedReportPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Open")>  _
        Public Property HeadersOpen() As String
            Get
                Return CType(Me("HeadersOpen"),String)
            End Get
            Set
                Me("HeadersOpen") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("High")>  _
        Public Property HeadersHigh() As String
            Get
                Return CType(Me("HeadersHigh"),String)
            End Get
            Set
                Me("HeadersHigh") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Low")>  _
        Public Property HeadersLow() As String
            Get
                Return CType(Me("HeadersLow"),String)
            End Get
            Set
                Me("HeadersLow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Close")>  _
        Public Property HeadersClose() As String
            Get
                Return CType(Me("HeadersClose"),String)
            End Get
            Set
                Me("HeadersClose") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Volume")>  _
        Public Property HeadersVolume() As String
            Get
                Return CType(Me("HeadersVolume"),String)
            End Get
            Set
                Me("HeadersVolume") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Open Int.")>  _
        Public Property HeadersOpenInterest() As String
            Get
                Return CType(Me("HeadersOpenInterest"),String)
            End Get
            Set
                Me("HeadersOpenInterest") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Adj.Close")>  _
        Public Property HeadersAdjClose() As String
            Get
                Return CType(Me("HeadersAdjClose"),String)
            End Get
            Set
                Me("HeadersAdjClose") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Date")>  _
        Public Property HeadersDate() As String
            Get
                Return CType(Me("HeadersDate"),String)
            End Get
            Set
                Me("HeadersDate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("80")>  _
        Public Property Zoom() As Integer
            Get
                Return CType(Me("Zoom"),Integer)
            End Get
            Set
                Me("Zoom") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ChartTypeSellIndex() As Integer
            Get
                Return CType(Me("ChartTypeSellIndex"),Integer)
            End Get
            Set
                Me("ChartTypeSellIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ChartPaletteSellIndex() As Integer
            Get
                Return CType(Me("ChartPaletteSellIndex"),Integer)
            End Get
            Set
                Me("ChartPaletteSellIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property NumericUpDownDoNotLimitLongPositions() As Integer
            Get
                Return CType(Me("NumericUpDownDoNotLimitLongPositions"),Integer)
            End Get
            Set
                Me("NumericUpDownDoNotLimitLongPositions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property NumericUpDownDoNotLimitShortPositions() As Integer
            Get
                Return CType(Me("NumericUpDownDoNotLimitShortPositions"),Integer)
            End Get
            Set
                Me("NumericUpDownDoNotLimitShortPositions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("20")>  _
        Public Property Column1Width() As Integer
            Get
                Return CType(Me("Column1Width"),Integer)
            End Get
            Set
                Me("Column1Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("120")>  _
        Public Property Column2Width() As Integer
            Get
                Return CType(Me("Column2Width"),Integer)
            End Get
            Set
                Me("Column2Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("200")>  _
        Public Property Column3Width() As Integer
            Get
                Return CType(Me("Column3Width"),Integer)
            End Get
            Set
                Me("Column3Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("60")>  _
        Public Property Column8Width() As Integer
            Get
                Return CType(Me("Column8Width"),Integer)
            End Get
            Set
                Me("Column8Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("20")>  _
        Public Property Column4Width() As Integer
            Get
                Return CType(Me("Column4Width"),Integer)
            End Get
            Set
                Me("Column4Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("180")>  _
        Public Property Column5Width() As Integer
            Get
                Return CType(Me("Column5Width"),Integer)
            End Get
            Set
                Me("Column5Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("130")>  _
        Public Property Column6Width() As Integer
            Get
                Return CType(Me("Column6Width"),Integer)
            End Get
            Set
                Me("Column6Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("200")>  _
        Public Property Column7Width() As Integer
            Get
                Return CType(Me("Column7Width"),Integer)
            End Get
            Set
                Me("Column7Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("80")>  _
        Public Property Column9Width() As Integer
            Get
                Return CType(Me("Column9Width"),Integer)
            End Get
            Set
                Me("Column9Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CheckBoxElse() As Boolean
            Get
                Return CType(Me("CheckBoxElse"),Boolean)
            End Get
            Set
                Me("CheckBoxElse") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ComboBoxCondition() As Integer
            Get
                Return CType(Me("ComboBoxCondition"),Integer)
            End Get
            Set
                Me("ComboBoxCondition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxFormatText() As Boolean
            Get
                Return CType(Me("CheckBoxFormatText"),Boolean)
            End Get
            Set
                Me("CheckBoxFormatText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property QuantityCharacters() As Integer
            Get
                Return CType(Me("QuantityCharacters"),Integer)
            End Get
            Set
                Me("QuantityCharacters") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxIndent() As Boolean
            Get
                Return CType(Me("CheckBoxIndent"),Boolean)
            End Get
            Set
                Me("CheckBoxIndent") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property CheckBoxCompactWrappedLines() As Boolean
            Get
                Return CType(Me("CheckBoxCompactWrappedLines"),Boolean)
            End Get
            Set
                Me("CheckBoxCompactWrappedLines") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("60")>  _
        Public Property NumericUpDownCompactWrappedLines() As Integer
            Get
                Return CType(Me("NumericUpDownCompactWrappedLines"),Integer)
            End Get
            Set
                Me("NumericUpDownCompactWrappedLines") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("608, 328")>  _
        Public Property EditManagerForm() As Global.System.Drawing.Size
            Get
                Return CType(Me("EditManagerForm"),Global.System.Drawing.Size)
            End Get
            Set
                Me("EditManagerForm") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("504, 299")>  _
        Public Property ChoiceNewStrategyForm() As Global.System.Drawing.Point
            Get
                Return CType(Me("ChoiceNewStrategyForm"),Global.System.Drawing.Point)
            End Get
            Set
                Me("ChoiceNewStrategyForm") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property ChoiceNewStrategyFormPosition() As Global.System.Drawing.Size
            Get
                Return CType(Me("ChoiceNewStrategyFormPosition"),Global.System.Drawing.Size)
            End Get
            Set
                Me("ChoiceNewStrategyFormPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ComboBoxTemplatesStrategy() As Integer
            Get
                Return CType(Me("ComboBoxTemplatesStrategy"),Integer)
            End Get
            Set
                Me("ComboBoxTemplatesStrategy") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property String_DataGridViewAllDataSeries() As String
            Get
                Return CType(Me("String_DataGridViewAllDataSeries"),String)
            End Get
            Set
                Me("String_DataGridViewAllDataSeries") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property String_DataGridViewStrategy() As String
            Get
                Return CType(Me("String_DataGridViewStrategy"),String)
            End Get
            Set
                Me("String_DataGridViewStrategy") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CheckBoxAutomatically() As Boolean
            Get
                Return CType(Me("CheckBoxAutomatically"),Boolean)
            End Get
            Set
                Me("CheckBoxAutomatically") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.BacktestingXLLibrary.My.MySettings
            Get
                Return Global.BacktestingXLLibrary.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
