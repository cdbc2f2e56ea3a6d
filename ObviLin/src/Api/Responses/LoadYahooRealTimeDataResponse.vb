' Turns a line-based text response into a YahooRealTimeData holding one RealTimeQuote per line, in
' stream order.
Imports System.IO
Imports ObviLin.Api.Data

Namespace Api.Responses
    Public Class LoadYahooRealTimeDataResponse
        Inherits IxdeliaWebResponse

        Private _symbolList As String
        Private _realTimeData As YahooRealTimeData

        Public Sub New(ByVal manager As Manager, ByRef symbolList As String)
            MyBase.New(manager)
            _symbolList = symbolList
        End Sub

        Public ReadOnly Property RealTimeData() As YahooRealTimeData
            Get
                Return _realTimeData
            End Get
        End Property

        Public Overrides Sub Parse(ByRef dataStream As StreamReader)
            Try
                ' A new container is made on every Parse, so RealTimeData is Nothing before the
                ' first call and, after an exception, holds the quotes parsed up to that point.
                _realTimeData = New YahooRealTimeData
                While Not dataStream.EndOfStream
                    Dim line = dataStream.ReadLine
                    ' Carriage returns and double quotes are stripped so RealTimeQuote.Parse
                    ' receives the line without them; no line is skipped, blank ones included.
                    line = Replace(line, ControlChars.Cr, String.Empty)
                    line = Replace(line, ControlChars.Quote, String.Empty)
                    Dim quote As RealTimeQuote = New RealTimeQuote
                    quote.Parse(line)
                    _realTimeData.Stocks.Add(quote)
                End While
            Catch ex As Exception
            Finally
                If dataStream IsNot Nothing Then
                    dataStream.Close()
                End If
            End Try
        End Sub

    End Class
End Namespace
