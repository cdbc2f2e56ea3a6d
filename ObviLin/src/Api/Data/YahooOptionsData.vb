' Holds the put and call option lists of one options query behind IData. Both stay Nothing until
' SetPutOptions and SetCallOptions are called. Puts are stored as a List, while calls keep
' whatever IEnumerable was passed.
Imports System.Collections.Generic

Namespace Api.Data

    Public Class YahooOptionsData
        Implements IData

        Public ReadOnly Property Description As String Implements IData.Description
            Get
                Return Constants.YAHOO_OPTION_DATA_DESCRIPTION
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IData.Name
            Get
                Return Constants.YAHOO_OPTION_DATA_NAME
            End Get
        End Property

        Public ReadOnly Property PutOptions As List(Of YahooOption)
            Get
                Return putOptionsValue
            End Get
        End Property

        Public ReadOnly Property CallOptions As IEnumerable(Of YahooOption)
            Get
                Return callOptionsValue
            End Get
        End Property

        Public Sub SetCallOptions(ByRef cCallOptions As IEnumerable(Of YahooOption))
            callOptionsValue = cCallOptions
        End Sub

        Public Sub SetPutOptions(ByRef cPutOptions As IEnumerable(Of YahooOption))
            ' DirectCast requires the argument to really be a List(Of YahooOption); any other
            ' IEnumerable, such as a LINQ query result, throws InvalidCastException.
            putOptionsValue = DirectCast(cPutOptions, List(Of YahooOption))
        End Sub

        Private putOptionsValue As List(Of YahooOption)
        Private callOptionsValue As IEnumerable(Of YahooOption)

    End Class

End Namespace
