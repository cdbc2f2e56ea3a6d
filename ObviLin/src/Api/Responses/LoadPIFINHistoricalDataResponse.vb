Imports ObviLin.Api.Data
Imports System.IO

Namespace Api.Responses
''' <summary>
''' Parses a PIFIN historical-price CSV reply into a PIFINHistoricalData for the symbol this
''' response was created with.
''' </summary>
Public Class LoadPIFINHistoricalDataResponse
    Inherits IxdeliaWebResponse

#Region "Members"

    Private ReadOnly _symbol As String
    ''' <summary>
    ''' Nothing until a full, successful parse. Each successful Parse replaces it.
    ''' </summary>
    Private _historicalData As PIFINHistoricalData

#End Region

#Region "Properties"

    Public ReadOnly Property PIFINHistoricalData() As PIFINHistoricalData
        Get
            Return _historicalData
        End Get
    End Property

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        _symbol = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaWebResponse"

    ''' <summary>
    ''' The inner Try swallows any row error, and the outer Finally always closes the reader.
    ''' </summary>
    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        Try
            Try
                Dim i As Integer = 0

                Dim historicalParameters As New List(Of PIFINHistoricalParameter)

                While dataStream.EndOfStream = False

                    Dim s As String = dataStream.ReadLine()

                    If i > 0 AndAlso String.IsNullOrEmpty(s) = False Then
                        Dim historicalParameter As New PIFINHistoricalParameter(s)

                        historicalParameters.Add(historicalParameter)
                    End If

                    i += 1
                End While

                ' Assigned only if every row parses. Any failure leaves PIFINHistoricalData as
                ' Nothing. The symbol comes first here, unlike the Google and Yahoo historical
                ' data.
                _historicalData = New PIFINHistoricalData(_symbol, historicalParameters)
            Catch ex As Exception
            End Try
        Finally
            ' Closes the reader whether parsing finished or failed.
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region
End Class
End Namespace
