' Holds one log entry as three values fixed in the constructor and exposed through read-only
' properties; Log creates these in AddRecord and returns them from its lookup and copy methods.
Imports ObviLin.Enums

''' <summary>
''' Represents a single logged request event for a ticker.
''' </summary>
Public Class LogInfo

    Private ReadOnly _recordDate As DateTime
    Private ReadOnly _tickerName As String
    Private ReadOnly _logEvent As Enums.LogEvent


    ''' <summary>
    ''' The parameters are only read; since the fields hold a DateTime, a string and an enum, the
    ''' record cannot change afterwards.
    ''' </summary>
    Public Sub New(ByRef logDate As DateTime, ByRef tickerName As String, ByRef logEvent As Enums.LogEvent)
        _recordDate = logDate
        _tickerName = tickerName
        _logEvent = logEvent
    End Sub

    Public ReadOnly Property RecordDate As DateTime
        Get
            Return _recordDate
        End Get
    End Property

    Public ReadOnly Property TickerName As String
        Get
            Return _tickerName
        End Get
    End Property

    Public ReadOnly Property LogEvent As Enums.LogEvent
        Get
            Return _logEvent
        End Get
    End Property

End Class
