' Pairs one ticker with its list of historical price rows, one YahooHistoricalParameter per date,
' and exposes them through IData with a constant name and description.
Imports System.Collections.Generic

Namespace Api.Data

    Public Class YahooHistoricalData
        Implements IData

        Public ReadOnly Property TickerName As String
            Get
                Return tickerNameValue.ToUpper()
            End Get
        End Property

        Public ReadOnly Property ParameterList As List(Of YahooHistoricalParameter)
            Get
                Return parameterListValue
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IData.Description
            Get
                Return Constants.YAHOO_HISTORICAL_DATA_DESCRIPTION
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IData.Name
            Get
                Return Constants.YAHOO_HISTORICAL_DATA_NAME
            End Get
        End Property

        Private ReadOnly tickerNameValue As String = String.Empty
        ''' <summary>
        ''' This empty list is replaced in the constructor, which stores the caller's list reference
        ''' itself, so later changes the caller makes to that list show through ParameterList.
        ''' </summary>
        Private ReadOnly parameterListValue As New List(Of YahooHistoricalParameter)

        Public Sub New(ByRef parameters As List(Of YahooHistoricalParameter), ByRef tickerName As String)
            tickerNameValue = tickerName
            parameterListValue = parameters
        End Sub

    End Class

End Namespace
