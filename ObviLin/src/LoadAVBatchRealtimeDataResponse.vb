''' <summary>
''' Reads the response text line by line, skips the first line, and strips double quotes from each
''' later line. It parses each of those lines into an AVBatchQuote and adds it to RealTimeData. Any
''' exception ends parsing without being rethrown, so RealTimeData keeps only the quotes read before
''' the failure. The stream is closed in every case.
''' </summary>
Public Class LoadAVBatchRealtimeDataResponse
    Inherits Api.Responses.IxdeliaWebResponse

    Dim _symbolList As String

    Private _realTimeData As AVBatchRealTimeData
    Public ReadOnly Property RealTimeData As AVBatchRealTimeData
        Get
            Return _realTimeData
        End Get
    End Property

    Sub New(manager As Manager, ByRef symbolList As String)
        MyBase.New(manager)
        _symbolList = symbolList
    End Sub

    Public Overrides Sub Parse(ByRef dataStream As System.IO.StreamReader)
        Try
            _realTimeData = New AVBatchRealTimeData

            Dim count As Integer = 0
            While Not dataStream.EndOfStream
                Dim line As String = dataStream.ReadLine

                line = Replace(line, Chr(34), "")  'removing funk marks in data
                line = Replace(line, vbCrLf, "") 'removing funk marks in data

                ' The first line has count 0 and is skipped as a header, so a response with only
                ' one line yields an empty Stocks list.
                If count > 0 Then
                    Dim item As New AVBatchQuote
                    item.Parse(line)
                    _realTimeData.Stocks.Add(item)
                End If
                count += 1

            End While

        Catch ex As Exception
        Finally
            If dataStream IsNot Nothing Then dataStream.Close()
        End Try
    End Sub

End Class
