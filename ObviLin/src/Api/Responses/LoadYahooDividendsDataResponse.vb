Imports ObviLin.Api.Data
Imports System.IO

Namespace Api.Responses
''' <summary>
''' Parses a Yahoo dividend CSV reply into a YahooDividendData holding one YahooDividend per data
''' line.
''' </summary>
Public Class LoadYahooDividendsDataResponse
    Inherits IxdeliaWebResponse

#Region "Members"

    ''' <summary>
    ''' Given to YahooDividendData so the result is tagged with the requested ticker.
    ''' </summary>
    Private ReadOnly _tickerName As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Each call to Parse replaces it, even when that parse later fails.
    ''' </summary>
    Private _yahooDividendData As YahooDividendData

    Public ReadOnly Property YahooDividendData() As YahooDividendData
        Get
            Return _yahooDividendData
        End Get
    End Property

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef tickerName As String)
        MyBase.New(manager)

        _tickerName = tickerName
    End Sub

#End Region

#Region "Overrides of IxdeliaWebResponse"

    ''' <summary>
    ''' The inner Try swallows any line error, and the outer Finally always closes the reader.
    ''' </summary>
    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        Try
            Try
                Dim i As Integer = 0

                ' Created before reading. If a line fails, YahooDividendData still holds the
                ' dividends parsed up to that point.
                _yahooDividendData = New YahooDividendData(_tickerName)

                While dataStream.EndOfStream = False

                    Dim s As String = dataStream.ReadLine()

                    If i > 0 Then
                        Dim dividend As New YahooDividend(s)

                        _yahooDividendData.Dividends.Add(dividend)
                    End If

                    i += 1
                End While
            Catch ex As Exception
            End Try
        Finally
            ' Closes the reader on every path.
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region
End Class
End Namespace
