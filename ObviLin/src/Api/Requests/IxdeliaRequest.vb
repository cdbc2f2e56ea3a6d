' Base for all web requests. Derived classes name the URL and create their response. This class
' holds the shared server roots, the Manager, the HttpWebRequest and public fields for symbol,
' result and completion state. InitializeWebRequest sets up a plain GET, which POST subclasses
' override.
Imports System.Net

Imports System.Threading

Imports ObviLin.Api.Responses

Namespace Api.Requests

    Public MustInherit Class IxdeliaRequest

        Protected YahooServer As String = "http://finance.yahoo.com"
        Protected GoogleServer As String = "http://www.google.com"
        Protected CBOEServer As String = "http://www.cboe.com"
        Protected YahooBaseServer As String = "http://real-chart.finance.yahoo.com"
        Protected PFINServer As String = "http://pfin.msn.com"
        Protected YahooApiServer As String = "http://charting.finance.yahoo.com"
        Protected MsnMoneyServer As String = "http://investing.money.msn.com"

        Public MustOverride Function GetRequestUrl() As String

        Public MustOverride Sub CreateResponse()

        Protected Manager As Manager
        Public SymbolName As String
        Public SymbolsList As String

        Public Sub New(ByRef manager As Manager)
            Me.Manager = manager
        End Sub

        Public Overridable Sub InitializeWebRequest()
            Request = DirectCast(WebRequest.Create(GetRequestUrl), HttpWebRequest)
            With Request
                ' The timeout is in milliseconds, so 30000 gives synchronous calls on this request
                ' thirty seconds.
                .Timeout = 30000
                .UserAgent = GECKO_USER_AGENT_STRING
                .Method = "GET"
            End With
        End Sub

        Public Sub AbortWebRequest()
            ' Does nothing when no request has been created yet.
            If Request IsNot Nothing Then
                Request.Abort()
            End If
        End Sub

        Public Request As HttpWebRequest
        Public Response As IxdeliaWebResponse
        Public Result As String
        Public AlreadyComplete As Boolean
        Public DoneExecuting As New ManualResetEvent(False)

    End Class

End Namespace
