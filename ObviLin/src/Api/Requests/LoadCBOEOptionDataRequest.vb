' Posts a form to the CBOE site root to request option data for one symbol and hands the reply to
' LoadCBOEOptionDataResponse. The base class opens the POST and calls CreatePostParameters once
' the request stream is ready. CreateResponse builds the response with the same Manager and
' symbol.
Imports System.Text

Namespace Api.Requests

    Public Class LoadCBOEOptionDataRequest
        Inherits IxdeliaPostRequest

        Public Sub New(manager As Manager, ByRef tickerName As String)
            MyBase.New(manager)
            ' Stored in the inherited SymbolName, which both the form body and CreateResponse
            ' read.
            SymbolName = tickerName
        End Sub

        Public Overrides Function GetRequestUrl() As String
            Dim url = New StringBuilder
            ' The URL is only the server root plus a slash, the same address the base class sends
            ' as Referer, so the symbol travels only in the form body.
            url.Append(CBOEServer).Append("/")
            Return url.ToString
        End Function

        Public Overrides Sub CreateResponse()
            Response = New Responses.LoadCBOEOptionDataResponse(Manager, SymbolName)
        End Sub

        ''' <summary>
        ''' Each Add(name, value) call adds one form field, in call order. Most fields go with empty
        ''' values, and the symbol is carried in one of them.
        ''' </summary>
        Protected Overrides Function CreatePostParameters() As Byte()
            ' Field names and fixed values are looked up from StringTable by key; only the symbol
            ' field takes a value from this request.
            Dim parameters As New TextAccumulator
            parameters.Add(StringTable.an(-197171710), String.Empty)
            parameters.Add(StringTable.an(-197171682), String.Empty)
            parameters.Add(StringTable.an(-197171672), StringTable.an(-197170746))
            With parameters
                .Add(StringTable.an(-197165418), String.Empty)
                .Add(StringTable.an(-197165402), StringTable.an(-197165400))
                .Add(StringTable.an(-197165380), String.Empty)
                .Add(StringTable.an(-197165492), String.Empty)
                .Add(StringTable.an(-197165478), StringTable.an(-197165462))
                .Add(StringTable.an(-197165455), String.Empty)
                .Add(StringTable.an(-197165553), String.Empty)
                .Add(StringTable.an(-197165538), String.Empty)
                .Add(StringTable.an(-197165528), String.Empty)
                .Add(StringTable.an(-197180977), String.Empty)
                .Add(StringTable.an(-197180964), String.Empty)
                .Add(StringTable.an(-197180938), String.Empty)
                .Add(StringTable.an(-197181055), String.Empty)
                ' These two fields reuse the value key of an earlier field in the block, so
                ' changing that table entry changes all three.
                .Add(StringTable.an(-197181019), StringTable.an(-197165462))
                .Add(StringTable.an(-197181002), StringTable.an(-197165462))
                .Add(StringTable.an(-197181117), String.Empty)
                .Add(StringTable.an(-197181104), String.Empty)
                .Add(StringTable.an(-197181076), String.Empty)
                .Add(StringTable.an(-197181177), String.Empty)
                .Add(StringTable.an(-197181164), String.Empty)
                .Add(StringTable.an(-197181214), String.Empty)
                ' The ticker passed to the constructor is the only value here that does not come
                ' from StringTable.
                .Add(StringTable.an(-197181250), SymbolName)
                .Add(StringTable.an(-197181430), StringTable.an(-197180442))
            End With
            ' GetBytes returns the accumulated fields as the body bytes.
            Return parameters.GetBytes()
        End Function

    End Class

End Namespace
