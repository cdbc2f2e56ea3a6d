''' <summary>
''' Holds nine nested enums, each numbering its members explicitly from 0 with no gaps, so the
''' values stay fixed if members are reordered and can be stored or compared as integers.
''' </summary>
Public Class backEnum

    Public Enum IndexChartStille
        IndexChartStillBlue = 0
        IndexChartStillGreen = 1
        IndexChartStillNone = 2
    End Enum

    Public Enum IndexChartType
        IndexBars = 0
        IndexCandlesticks = 1
        IndexLineClose = 2
        IndexLineOpen = 3
    End Enum

    Public Enum IndexCodeSaveReturn
        indexErrorCode = 0
        indexErrorCodeCompile = 1
        indexErrorCodeSave = 2
        indexNotErrorCode = 3
        ''' <summary>
        ''' indexNotErrorCode takes 3, between the error codes, so a value above 0 does not by
        ''' itself mean success.
        ''' </summary>
        indexErrorReferenseXLA = 4
    End Enum

    Public Enum IndexHeaderPrice
        IndexOpen = 0
        IndexHigh = 1
        IndexLow = 2
        IndexClose = 3
    End Enum
    Public Enum IndexMethodLoad
        IndexFromProject = 0
        IndexFromForm = 1
    End Enum

    ''' <summary>
    ''' Same member names and values as IndexHeaderPrice, so converting through Integer maps each
    ''' member to its namesake.
    ''' </summary>
    Public Enum IndexPozitionTradePrice
        IndexOpen = 0
        IndexHigh = 1
        IndexLow = 2
        IndexClose = 3
    End Enum
    Public Enum IndexShowSettingsForm
        IndexAll = 0
        IndexTesting = 1
    End Enum
    Public Enum IndexTableStil
        IndexTableStillBlue = 0
        IndexTableStillGreen = 1
        IndexTableStillYellow = 2
        IndexTableStillNone = 3
    End Enum

    Public Enum IndexTypeRocord
        IndexNewStrategy = 0
        IndexEditStrategy = 1
    End Enum


End Class
