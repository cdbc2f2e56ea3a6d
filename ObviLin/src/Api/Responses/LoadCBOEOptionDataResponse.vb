Imports ObviLin.Api.Data
Imports System.IO

Namespace Api.Responses
''' <summary>
''' Reads a CBOE option-chain text reply line by line into one CBOEStock. The first two lines are
''' quote lines, and each later line is an option row.
''' </summary>
Public Class LoadCBOEOptionDataResponse
    Inherits IxdeliaWebResponse

#Region "Members"

    Private _symbol As String
    ''' <summary>
    ''' Stays Nothing until Parse runs. Each call to Parse replaces it with a new CBOEStock.
    ''' </summary>
    Private _stock As CBOEStock

#End Region

#Region "Properties"

    Public ReadOnly Property Stock() As CBOEStock
        Get
            Return _stock
        End Get
    End Property

#End Region

#Region "Constructors and Destructors"

    Public Sub New(ByRef manager As Manager, ByRef symbol As String)
        MyBase.New(manager)

        _symbol = symbol
    End Sub

#End Region

#Region "Overrides of IxdeliaWebResponse"

    Public Overrides Sub Parse(ByRef dataStream As StreamReader)
        ' Any exception is swallowed. Stock then keeps whatever was parsed before the failure.
        Try
            ' Counts every line read, including the skipped ones, and picks what each line is used
            ' for.
            Dim i As Integer = 0

            _stock = New CBOEStock()

            While dataStream.EndOfStream = False

                Dim s As String = dataStream.ReadLine()

                If i = 0 Then
                    _stock.ParseBasicQuote(s)
                ElseIf i = 1 Then
                    _stock.ParseDetailQuote(s)
                ElseIf i > 2 Then

                    ' The same line is parsed twice: the call uses the second format and the put
                    ' uses the first.
                    Dim callOption As New CBOEOption(_symbol)
                    callOption.ParseSecondFormat(s)
                    _stock.CallOptions.Add(callOption)

                    Dim putOption As New CBOEOption(_symbol)
                    putOption.ParseFirstFormat(s)
                    _stock.PutOptions.Add(putOption)
                End If

                i += 1
            End While
        Catch ex As Exception
        Finally
            ' Runs on every path, whether parsing succeeds or fails, so the caller's reader is
            ' closed after Parse returns.
            If Not dataStream Is Nothing Then dataStream.Close()
        End Try
    End Sub

#End Region
End Class
End Namespace
