Namespace Api.Data
    ''' <summary>
    ''' What every loaded data set tells about itself.
    ''' </summary>
    Public Interface IData
        ReadOnly Property Description As String
        ReadOnly Property Name As String
    End Interface
End Namespace
