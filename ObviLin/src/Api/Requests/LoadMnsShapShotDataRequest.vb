' Requests MSN Money snapshot data for several symbols in one call. The constructor flattens the
' symbol sequence into one comma-separated string in SymbolsList. That same string goes into the
' URL query and into LoadMsnShapShotDataResponse, which splits it again to match result tables to
' symbols by position.
Imports ObviLin.Api.Responses

Namespace Api.Requests
Public Class LoadMnsShapShotDataRequest
    Inherits IxdeliaRequest

    Private ReadOnly _symbols As IEnumerable(Of String)

#Region "Constructors and Destructors"

    Public Sub New(ByVal manager As Manager, ByRef symbols As IEnumerable(Of String))
        MyBase.New(manager)

        _symbols = symbols

        ' CreateSymbolsList enumerates _symbols, so the field has to be assigned before this call.
        SymbolsList = CreateSymbolsList()
    End Sub

#End Region

#Region "Overrides of IxdeliaRequest"

    Public Overrides Sub CreateResponse()
        Response = New LoadMsnShapShotDataResponse(Manager, SymbolsList)
    End Sub

    Public Overrides Function GetRequestUrl() As String
        Dim stringBuilder As New Text.StringBuilder()

        stringBuilder.Append(MsnMoneyServer).Append("?sym=").Append(SymbolsList)

        Return stringBuilder.ToString()
    End Function

#End Region

#Region "Methods"

    Private Function CreateSymbolsList() As String
        Dim stringBuilder As New Text.StringBuilder()

        For Each item As String In _symbols
            stringBuilder.Append(item).Append(",")
        Next

        ' Drops the trailing comma: for "A" and "B" the builder holds "A,B," and returns "A,B". An
        ' empty sequence leaves the builder empty, so nothing is removed and the list is "".
        If stringBuilder.Length <> 0 Then stringBuilder.Remove(stringBuilder.Length - 1, 1)

        Return stringBuilder.ToString()
    End Function

#End Region
End Class
End Namespace
