''' <summary>
''' ObviLin's own names: the element name the snapshot parsers look for and the Description and
''' Name each data class reports through IData.
''' </summary>
Public Class Constants
    Public Const TD_ELEMENT_NAME As String = "td"

    Public Const YAHOO_HISTORICAL_DATA_DESCRIPTION As String = "Represents Yahoo Historical Web Data."
    Public Const YAHOO_HISTORICAL_DATA_NAME As String = "Yahoo Historical Source Data"
    Public Const YAHOO_DIVIDEND_DATA_DESCRIPTION As String = "Represents Yahoo Dividends Web Data."
    Public Const YAHOO_DIVIDEND_DATA_NAME As String = "Yahoo Dividends Source Data"
    Public Const YAHOO_REALTIME_DATA_DESCRIPTION As String = "Represents Yahoo Real Time Web Data."
    Public Const YAHOO_REALTIME_DATA_NAME As String = "Yahoo Real Time Source Data"
    Public Const YAHOO_ECN_REALTIME_DATA_DESCRIPTION As String = "Represents A Yahoo ECN Web Page"
    Public Const YAHOO_ECN_REALTIME_DATA_NAME As String = "Yahoo ECN Source Data"
    Public Const YAHOO_HTML_SNAPSHOT_DESCRIPTION As String = "Represents A Yahoo SnapShot Web Page"
    Public Const YAHOO_HTML_SNAPSHOT_NAME As String = "Yahoo SnapShot Source Data"
    Public Const YAHOO_OPTION_DATA_DESCRIPTION As String = "Represents Yahoo Options Web Data."
    Public Const YAHOO_OPTION_DATA_NAME As String = "Yahoo Options Source Data"
End Class

''' <summary>
''' Tag names and cell texts the snapshot parsers match (names are matched case-insensitively).
''' </summary>
Public Class IxdeliaConstant
    Public Const TAG_A As String = "a"
    Public Const TAG_TD As String = "td"
    Public Const TAG_TD_UPPER As String = "TD"
    ''' <summary>The cell that carries a value next to an icon is a plain td.</summary>
    Public Const TAG_TD_ICON As String = "td"
    ''' <summary>The text of a cell holding only "&amp;nbsp;" (a no-break space): no value.</summary>
    Public Const TAG_WB As String = ChrW(&HA0)
End Class
