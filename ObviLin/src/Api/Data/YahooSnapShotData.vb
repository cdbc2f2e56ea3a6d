' Wraps a snapshot quote for one ticker behind IData. The symbol is fixed at construction and
' upper-cased on read. Quote stays Nothing until code in the same assembly calls SetQuote.
Imports ObviLin.Api.Requests

Namespace Api.Data

    Public Class YahooSnapShotData
        Implements IData

        Public ReadOnly Property TickerName As String
            Get
                Return symbolNameValue.ToUpper()
            End Get
        End Property

        ''' <summary>
        ''' A plain auto-property with no checks; it holds the enum's zero value until set.
        ''' </summary>
        Public Property QuoteType As Enums.QuoteType

        Public ReadOnly Property Description As String Implements IData.Description
            Get
                Return Constants.YAHOO_HTML_SNAPSHOT_DESCRIPTION
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IData.Name
            Get
                Return Constants.YAHOO_HTML_SNAPSHOT_NAME
            End Get
        End Property

        Public ReadOnly Property Quote As SnapShotQuote
            Get
                Return quoteValue
            End Get
        End Property

        Friend Sub SetQuote(ByVal s As SnapShotQuote)
            quoteValue = s
        End Sub
        Private quoteValue As SnapShotQuote

        Private ReadOnly symbolNameValue As String = String.Empty

        Public Sub New(ByRef symbol As String)
            symbolNameValue = symbol
        End Sub

    End Class

End Namespace
