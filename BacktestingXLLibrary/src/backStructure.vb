''' <summary>
''' Groups strategy names with a data book, sheet and start cell.
''' </summary>
Public Class backStructure

    Public Structure ParameterStrategys
        Public StrategyCodeName As String
        Public StrategyBookName As String
        Public DataBookNameA As String
        Public DataSheetNameA As String
        Public DataStartCellA As String
        ''' <summary>
        ''' With no As clause, this field is typed Object.
        ''' </summary>
        Public CompoundTrades
    End Structure


End Class
