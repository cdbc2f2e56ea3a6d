' Bundles a ticker symbol with its parsed historical rows, and identifies itself through IData by
' a fixed name and description.
Namespace Api.Data
    Public Class PIFINHistoricalData
        Implements IData
        Private ReadOnly _TickerName As String = String.Empty
        Private ReadOnly _parameterList As IEnumerable(Of PIFINHistoricalParameter)
        Public Sub New(ByRef symbol As String, ByRef parameterList As IEnumerable(Of PIFINHistoricalParameter))
            _TickerName = symbol
            _parameterList = parameterList
        End Sub

        Public ReadOnly Property TickerName() As String
            Get
                ' Uppercased on every read, while the stored symbol keeps the caller's casing, so
                ' "msft" reads back as "MSFT".
                Return _TickerName.ToUpper
            End Get
        End Property

        Public ReadOnly Property Description() As String Implements IData.Description
            Get
                Return "From pifin website"
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IData.Name
            Get
                Return "PIFinancialHistoricalData"
            End Get
        End Property

        Public ReadOnly Property ParameterList() As IEnumerable(Of PIFINHistoricalParameter)
            Get
                ' Returns the same sequence reference that was handed to the constructor, so later
                ' changes to that sequence show through.
                Return _parameterList
            End Get
        End Property
    End Class
End Namespace
