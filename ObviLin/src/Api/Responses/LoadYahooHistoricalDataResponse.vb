Imports ObviLin.Api.Data
Imports System.IO

Namespace Api.Responses
''' <summary>
''' Turns a Yahoo historical-price CSV reply into a YahooHistoricalData for the ticker this response
''' was created with.
''' </summary>
Public Class LoadYahooHistoricalDataResponse
    Inherits IxdeliaWebResponse

    Private _historicalData As YahooHistoricalData
    ''' <summary>
    ''' Passed to YahooHistoricalData with the parsed rows, so the result carries the requested
    ''' ticker.
    ''' </summary>
    Private ReadOnly _tickerName As String

#Region "Properties"

    Public ReadOnly Property HistoricalData() As YahooHistoricalData
        Get
            Return _historicalData
        End Get
    End Property

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByRef manager As Manager, ByRef tickerName As String)
        MyBase.New(manager)

        _tickerName = tickerName
    End Sub

#End Region

#Region "Overrides of IxdeliaWebResponse"

    ''' <summary>
    ''' Two nested Try blocks: the inner one swallows parse errors, and the outer Finally closes the
    ''' reader in every case.
    ''' </summary>
    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        Try
            Try
                Dim i As Integer = 0

                Dim historicalParameters As New List(Of YahooHistoricalParameter)

                While dataStream.EndOfStream = False

                    Dim s As String = dataStream.ReadLine()

                    If i > 0 Then
                        Dim historicalParameter As New YahooHistoricalParameter(s)

                        historicalParameters.Add(historicalParameter)
                    End If

                    i += 1
                End While

                ' Assigned only after all lines parse. Any failure leaves HistoricalData as
                ' Nothing because the inner catch is empty.
                _historicalData = New YahooHistoricalData(historicalParameters, _tickerName)
            Catch ex As Exception
            End Try
        Finally
            ' Runs after success or a swallowed failure, so the caller's reader is always closed
            ' after Parse returns.
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region


End Class
End Namespace
