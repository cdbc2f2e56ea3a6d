' Downloads market data over HTTP on background threads and reports progress and failures through
' events. Single requests are held in one field per source: a Request method will not start a
' second one while that field is set, and the worker thread clears the field once the request's
' DoneExecuting is signalled. Batch requests live in Hashtables keyed by symbol or by symbol list.
' Queue methods add entries under the table's lock, then a new thread walks the table and begins
' each idle entry without waiting for it. Both paths end in a response callback that parses an OK
' response into the request, clears the request's Request, signals DoneExecuting and raises
' OnRequestFinnishedEvent, while Abort methods cancel work still running, log it and, for the
' tables, empty them.
Imports System.Net
Imports System.Threading
Imports System.IO

Public Class Manager
    ''' <summary>
    ''' One slot per source: Nothing means idle. The matching Request method sets it and the
    ''' matching DoLoad thread sets it back to Nothing after the request finishes.
    ''' </summary>
    Private _YahooHistoricalDataRequest As Api.Requests.LoadYahooHistoricalDataRequest
    Private _GoogleHistoricalDataRequest As Api.Requests.LoadGoogleHistoricalDataRequest
    Private _CBOEOptionDataRequest As Api.Requests.LoadCBOEOptionDataRequest
    Private _YahooRealTimeDataRequest As Api.Requests.LoadYahooRealTimeDataRequest
    Private _YahooDividendsDataRequest As Api.Requests.LoadYahooDividendsDataRequest
    Private _PIFINHistoricDataRequest As Api.Requests.LoadPIFINHistoricalDataRequest
    Private _GoogleSnapShotDataRequest As Api.Requests.LoadGoogleSnapShotDataRequest
    Private _OptionExpirationDatesRequest As Api.Requests.LoadOptionExpirationDatesRequest
    Private _YahooOptionsDataRequest As Api.Requests.LoadYahooOptionsDataRequest
    Private _MsnSnapShotDataRequest As Api.Requests.LoadMnsShapShotDataRequest
    ''' <summary>
    ''' Keyed by the symbol string, with a request as the value. A symbol that is already present
    ''' keeps its first request until the matching Abort method clears the table.
    ''' </summary>
    Private ReadOnly ECNRealTimeDataComponents As New Hashtable
    Private ReadOnly YahooSnapShotDataComponents As New Hashtable
    ''' <summary>
    ''' Keyed by each request's SymbolsList rather than by a symbol, so duplicates are judged by
    ''' that key's Hashtable equality.
    ''' </summary>
    Private ReadOnly YahooRealTimeDataRequests As New Hashtable
    Private ReadOnly MsnSnapShotDataRequests As New Hashtable
    ''' <summary>
    ''' Milliseconds that StartWebRequest waits for a response before it aborts it; 30000 is 30
    ''' seconds. It is Friend, so other code in the assembly can change it.
    ''' </summary>
    Friend _requestTimeout As Integer = 30000
    Private _Log As Log
    ''' <summary>
    ''' The Log is created on first read and the same instance is returned after that; every Abort
    ''' method writes to it.
    ''' </summary>
    Public ReadOnly Property Log() As Log
        Get
            If (_Log Is Nothing) Then
                _Log = New Log
            End If
            Return _Log
        End Get
    End Property

    ''' <summary>
    ''' RaiseEvent runs handlers synchronously on the raising thread, which here is a worker or
    ''' callback thread, not the caller of a Request method.
    ''' </summary>
    Public Event OnWebExceptionEvent(exception As WebException, request As Api.Requests.IxdeliaRequest)
    Public Event OnExceptionEvent(exception As Exception, request As Api.Requests.IxdeliaRequest)
    Public Event OnTimedOutEvent(request As Api.Requests.IxdeliaRequest)
    Public Event OnRequestCanceledEvent(request As Api.Requests.IxdeliaRequest)
    Public Event OnRequestStartEvent(request As Api.Requests.IxdeliaRequest)
    ''' <summary>
    ''' Carries only the status code, so a handler cannot tell which request got it.
    ''' </summary>
    Public Event OnErrorStatusEvent(status As HttpStatusCode)
    Public Event OnRequestFinnishedEvent(request As Api.Requests.IxdeliaRequest)
    Public Event OnNotInternetConnection()
    Public Event OnRealTimeDataRequestsAbortEvent()

    ''' <summary>
    ''' Blocking start, used by the single-slot DoLoad threads. It begins the response with
    ''' RespStreamCallbackAsync and waits up to _requestTimeout on the async handle. On a timeout it
    ''' aborts the request and raises OnTimedOutEvent, and the aborted request then finishes through
    ''' the callback.
    ''' </summary>
    Private Sub StartWebRequest(IxdeliaRequest As Api.Requests.IxdeliaRequest)
        Try
            RaiseEvent OnRequestStartEvent(IxdeliaRequest)
            IxdeliaRequest.InitializeWebRequest()
            Dim result As IAsyncResult = IxdeliaRequest.Request.BeginGetResponse(New AsyncCallback(AddressOf RespStreamCallbackAsync), IxdeliaRequest)
            ' The second argument is exitContext; WaitOne returns False only when the wait ran out
            ' before the response arrived.
            If (Not result.AsyncWaitHandle.WaitOne(_requestTimeout, False)) Then
                IxdeliaRequest.Request.Abort()
                RaiseEvent OnTimedOutEvent(IxdeliaRequest)
            End If
        Catch ex As WebException
            RaiseEvent OnRequestCanceledEvent(IxdeliaRequest)
            IxdeliaRequest.DoneExecuting.Set()
        Catch ex As InvalidOperationException
            RaiseEvent OnExceptionEvent(ex, IxdeliaRequest)
            IxdeliaRequest.DoneExecuting.Set()
        Catch ex As Exception
            RaiseEvent OnExceptionEvent(ex, IxdeliaRequest)
            IxdeliaRequest.DoneExecuting.Set()
        End Try

    End Sub

    ''' <summary>
    ''' Fire-and-forget start for the table walkers: it returns as soon as BeginGetResponse is
    ''' called, so one lock holder can start many requests.
    ''' </summary>
    Private Sub StartWebRequestAsync(IxdeliaRequest As Api.Requests.IxdeliaRequest)
        Try
            RaiseEvent OnRequestStartEvent(IxdeliaRequest)
            IxdeliaRequest.InitializeWebRequest()
            IxdeliaRequest.Request.BeginGetResponse(New AsyncCallback(AddressOf RespStreamCallbackSync), IxdeliaRequest)
        Catch ex As WebException
            ' Only WebException is caught; any other exception goes up to the walker thread while
            ' it holds the table lock.
            Console.Write("Web exception posible with no http://")
            ' Clearing Request makes the entry look idle again, so the next walk of its table
            ' tries it again.
            IxdeliaRequest.Request = Nothing
            RaiseEvent OnWebExceptionEvent(ex, IxdeliaRequest)
        End Try
    End Sub

    ''' <summary>
    ''' Completion callback for StartWebRequestAsync. Every outcome ends in the Finally, so the
    ''' request is always marked idle and signalled.
    ''' </summary>
    Private Sub RespStreamCallbackSync(result As IAsyncResult)
        Dim IxdeliaRequest As Api.Requests.IxdeliaRequest = CType(result.AsyncState, Api.Requests.IxdeliaRequest)
        Dim response As System.Net.HttpWebResponse = Nothing
        Try
            Try
                ' For HttpWebRequest, error statuses normally surface as a WebException, so the
                ' Else below sees only non-OK codes that EndGetResponse returns normally.
                response = CType(IxdeliaRequest.Request.EndGetResponse(result), System.Net.HttpWebResponse)
                If response.StatusCode = HttpStatusCode.OK Then
                    Dim responseStream As New StreamReader(response.GetResponseStream)
                    ' This is set before parsing, so the Abort*Requests loops skip this entry even
                    ' if Parse later throws.
                    IxdeliaRequest.AlreadyComplete = True
                    IxdeliaRequest.CreateResponse()
                    IxdeliaRequest.Response.Parse(responseStream)
                Else
                    RaiseEvent OnErrorStatusEvent(response.StatusCode)
                End If
            Catch ex As WebException
                ' ex.Response is Nothing when no response came back, such as a failed connection;
                ' when present it is kept so the Finally closes it.
                response = CType(ex.Response, System.Net.HttpWebResponse)
                If ex.Status = WebExceptionStatus.RequestCanceled Then
                    RaiseEvent OnRequestCanceledEvent(IxdeliaRequest)
                ElseIf ex.Status = WebExceptionStatus.Timeout Then
                    RaiseEvent OnTimedOutEvent(IxdeliaRequest)
                Else
                    RaiseEvent OnWebExceptionEvent(ex, IxdeliaRequest)
                End If
            Catch ex As Exception
                RaiseEvent OnExceptionEvent(ex, IxdeliaRequest)
            End Try
        Finally
            ' The order matters: Request is cleared before DoneExecuting is set, so a released
            ' DoLoad thread or a new walk already sees the request as idle, and the finished event
            ' comes last.
            If (response IsNot Nothing) Then
                response.Close()
            End If
            IxdeliaRequest.Request = Nothing
            IxdeliaRequest.DoneExecuting.Set()
            RaiseEvent OnRequestFinnishedEvent(IxdeliaRequest)
        End Try

    End Sub

    ''' <summary>
    ''' Completion callback for StartWebRequest. Example trace: the 30 s wait ends, StartWebRequest
    ''' aborts and raises OnTimedOutEvent, EndGetResponse then throws with RequestCanceled, so the
    ''' same request also raises OnRequestCanceledEvent and then OnRequestFinnishedEvent.
    ''' </summary>
    Private Sub RespStreamCallbackAsync(result As IAsyncResult)
        Dim IxdeliaRequest As Api.Requests.IxdeliaRequest = CType(result.AsyncState, Api.Requests.IxdeliaRequest)
        Dim response As System.Net.HttpWebResponse = Nothing
        Try
            Try
                response = CType(IxdeliaRequest.Request.EndGetResponse(result), System.Net.HttpWebResponse)
                If response.StatusCode = HttpStatusCode.OK Then
                    Dim responseStream As New StreamReader(response.GetResponseStream)
                    IxdeliaRequest.AlreadyComplete = True
                    IxdeliaRequest.CreateResponse()
                    IxdeliaRequest.Response.Parse(responseStream)
                Else
                    RaiseEvent OnErrorStatusEvent(response.StatusCode)
                End If
            Catch ex As WebException
                response = CType(ex.Response, System.Net.HttpWebResponse)
                If ex.Status = WebExceptionStatus.RequestCanceled Then
                    RaiseEvent OnRequestCanceledEvent(IxdeliaRequest)
                Else
                    RaiseEvent OnWebExceptionEvent(ex, IxdeliaRequest)
                End If
            Catch ex As Exception
                RaiseEvent OnExceptionEvent(ex, IxdeliaRequest)
            End Try
        Finally
            If (response IsNot Nothing) Then
                response.Close()
            End If
            IxdeliaRequest.Request = Nothing
            IxdeliaRequest.DoneExecuting.Set()
            RaiseEvent OnRequestFinnishedEvent(IxdeliaRequest)
        End Try
    End Sub

    ''' <summary>
    ''' Background threads do not keep the process alive, so downloads still running when the
    ''' application exits are cut off.
    ''' </summary>
    Private Sub StartThread(workerThread As ThreadStart)
        Dim dlThread As New Thread(workerThread)
        dlThread.IsBackground = True
        dlThread.Start()
    End Sub

    ''' <summary>
    ''' The ByRef parameters are only read. Without a network it raises OnNotInternetConnection;
    ''' while a previous Yahoo historical request is still set, the call is dropped with no event.
    ''' </summary>
    Friend Sub RequestYahooHistoricalData(ByRef startDate As Date, ByRef endDate As Date, ByRef symbol As String, ByRef dataType As String)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_YahooHistoricalDataRequest IsNot Nothing) Then
            Return
        End If
        ' The field is set before the thread starts because DoLoadYahooHistoricalData reads the
        ' request from it and not from a parameter.
        _YahooHistoricalDataRequest = New Api.Requests.LoadYahooHistoricalDataRequest(Me, startDate, endDate, symbol, dataType)
        StartThread(AddressOf DoLoadYahooHistoricalData)
    End Sub

    Friend Sub RequestGoogleHistoricalData(ByRef startDate As Date, ByRef endDate As Date, ByRef symbol As String, ByRef dataType As String)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_GoogleHistoricalDataRequest IsNot Nothing) Then
            Return
        End If
        _GoogleHistoricalDataRequest = New Api.Requests.LoadGoogleHistoricalDataRequest(Me, symbol, dataType, startDate, endDate)
        StartThread(AddressOf DoLoadGoogleHistoricalData)
    End Sub

    Friend Sub RequestCboeOptionData(ByRef symbol As String)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_CBOEOptionDataRequest IsNot Nothing) Then
            Return
        End If
        _CBOEOptionDataRequest = New Api.Requests.LoadCBOEOptionDataRequest(Me, symbol)
        StartThread(AddressOf DoLoadCBOEOptionData)
    End Sub

    ''' <summary>
    ''' Unlike the historical requests, it has no network check and is never refused. A finished
    ''' earlier request is aborted and dropped; one still running is simply replaced in the field.
    ''' Example: two quick calls leave the field on request 2, and thread 1 still waits on request
    ''' 1.
    ''' </summary>
    Friend Sub RequestYahooRealTimeData(ByRef symbolsList As IEnumerable(Of String))
        If (_YahooRealTimeDataRequest IsNot Nothing) Then
            If (_YahooRealTimeDataRequest.AlreadyComplete) Then
                _YahooRealTimeDataRequest.AbortWebRequest()
                _YahooRealTimeDataRequest = Nothing
            End If
        End If
        _YahooRealTimeDataRequest = New Api.Requests.LoadYahooRealTimeDataRequest(Me, symbolsList)
        StartThread(AddressOf DoLoadYahooRealTimeData)
    End Sub

    Friend Sub RequestMsnSnapShotData(ByRef symbolsList As IEnumerable(Of String))
        If (_MsnSnapShotDataRequest IsNot Nothing) Then
            If (_MsnSnapShotDataRequest.AlreadyComplete) Then
                _MsnSnapShotDataRequest.AbortWebRequest()
                _MsnSnapShotDataRequest = Nothing
            End If
        End If
        _MsnSnapShotDataRequest = New Api.Requests.LoadMnsShapShotDataRequest(Me, symbolsList)
        StartThread(AddressOf DoLoadMsnSnapShotData)
    End Sub

    ''' <summary>
    ''' One request is built per inner list. The lock is held only while adding, and the new thread
    ''' then walks the whole table, which also starts older idle entries.
    ''' </summary>
    Friend Sub QueueMsnRequests(ByRef symbolsListList As List(Of List(Of String)))
        SyncLock MsnSnapShotDataRequests.SyncRoot
            For Each symbolList As List(Of String) In symbolsListList
                Dim Request As New Api.Requests.LoadMnsShapShotDataRequest(Me, symbolList)
                ' A request whose SymbolsList key is already present is dropped, not replaced. Entries
                ' stay until AbortMsnRequests clears the table.
                If Not MsnSnapShotDataRequests.Contains(Request.SymbolsList) Then
                    MsnSnapShotDataRequests.Add(Request.SymbolsList, Request)
                End If
            Next
        End SyncLock

        ' Each call starts another walker thread; walkers run one at a time because each holds the
        ' table lock.
        StartThread(AddressOf DoLoadMsnSnapShotDataList)

    End Sub


    ''' <summary>
    ''' Same scheme as QueueMsnRequests, for Yahoo real-time requests keyed by SymbolsList.
    ''' </summary>
    Friend Sub QueueYahooRealTimeRequests(ByRef symbolsListList As List(Of List(Of String)))
        SyncLock YahooRealTimeDataRequests.SyncRoot
            For Each symbolList As List(Of String) In symbolsListList
                Dim Request As New Api.Requests.LoadYahooRealTimeDataRequest(Me, symbolList)
                If Not YahooRealTimeDataRequests.Contains(Request.SymbolsList) Then
                    YahooRealTimeDataRequests.Add(Request.SymbolsList, Request)
                End If
            Next
        End SyncLock

        StartThread(AddressOf DoLoadYahooRealTimeDataList)
    End Sub

    ''' <summary>
    ''' Same guard pattern as RequestYahooHistoricalData: no network raises an event, and a request
    ''' still set makes the call a silent no-op.
    ''' </summary>
    Friend Sub RequestYahooDividendsData(ByRef symbol As String, ByRef startDate As Date, ByRef endDate As Date)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_YahooDividendsDataRequest IsNot Nothing) Then
            Return
        End If
        _YahooDividendsDataRequest = New Api.Requests.LoadYahooDividendsDataRequest(Me, symbol, startDate, endDate)
        StartThread(AddressOf DoLoadYahooDividendsData)
    End Sub

    ''' <summary>
    ''' A request is built for every ticker, including duplicates, but only the first per symbol is
    ''' kept in the table.
    ''' </summary>
    Friend Sub QueueEcnRealTimeRequests(ByRef tickersList As IEnumerable(Of String))
        SyncLock ECNRealTimeDataComponents.SyncRoot
            For Each symbol As String In tickersList
                Dim Request As New Api.Requests.LoadYahooECNRealTimeDataRequest(Me, symbol)
                If Not ECNRealTimeDataComponents.Contains(symbol) Then
                    ECNRealTimeDataComponents.Add(symbol, Request)
                End If
            Next
        End SyncLock
        ' The walker also starts earlier entries whose Request is Nothing, so failed or finished
        ' requests are sent again.
        StartThread(AddressOf DoLoadYahooECNRealTimeData)
    End Sub

    ''' <summary>
    ''' Same scheme as QueueEcnRealTimeRequests, for snapshot requests keyed by symbol.
    ''' </summary>
    Friend Sub QueueYahooSnapShotRequests(ByRef tickersList As IEnumerable(Of String))
        SyncLock YahooSnapShotDataComponents.SyncRoot
            For Each symbol As String In tickersList
                Dim Request As New Api.Requests.LoadYahooSnapShotDataRequest(Me, symbol)
                If Not YahooSnapShotDataComponents.Contains(symbol) Then
                    YahooSnapShotDataComponents.Add(symbol, Request)
                End If
            Next
        End SyncLock
        StartThread(AddressOf DoLoadYahooSnapShotData)
    End Sub

    ''' <summary>
    ''' Same guard pattern as the other single-slot Request methods, for PIFIN historical data.
    ''' </summary>
    Friend Sub RequestPifinHistoricalData(ByRef symbol As String, ByRef startDate As Date, ByRef endDate As Date)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_PIFINHistoricDataRequest IsNot Nothing) Then
            Return
        End If
        _PIFINHistoricDataRequest = New Api.Requests.LoadPIFINHistoricalDataRequest(Me, symbol, startDate, endDate)
        StartThread(AddressOf DoLoadPIFINHistoricalData)
    End Sub

    ''' <summary>
    ''' Same guard pattern, for a Google snapshot of one symbol.
    ''' </summary>
    Friend Sub RequestGoogleSnapShotData(ByRef symbol As String)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_GoogleSnapShotDataRequest IsNot Nothing) Then
            Return
        End If
        _GoogleSnapShotDataRequest = New Api.Requests.LoadGoogleSnapShotDataRequest(Me, symbol)
        StartThread(AddressOf DoLoadGoogleSnapShotData)
    End Sub

    ''' <summary>
    ''' This only says whether any network connection is up, not whether a data host can be reached.
    ''' </summary>
    Friend Function IsInternetAvailable() As Boolean
        If My.Computer.Network.IsAvailable Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike RequestOptionExpirationDates, there is no network check; a request already set makes
    ''' the call a no-op.
    ''' </summary>
    Friend Sub RequestYahooOptionsData(ByRef symbol As String, ByRef expirationDates As IEnumerable(Of String))
        If (_YahooOptionsDataRequest IsNot Nothing) Then
            Return
        End If
        _YahooOptionsDataRequest = New Api.Requests.LoadYahooOptionsDataRequest(Me, symbol, expirationDates)
        ' The thread started here loads _YahooOptionsDataRequest.
        StartThread(AddressOf DoLoadYahooOptionsExpirationData)
    End Sub

    ''' <summary>
    ''' Same guard pattern as the other single-slot Request methods, for one symbol's option
    ''' expiration dates.
    ''' </summary>
    Friend Sub RequestOptionExpirationDates(ByRef symbol As String)
        If Not IsInternetAvailable() Then
            RaiseEvent OnNotInternetConnection()
            Return
        End If
        If (_OptionExpirationDatesRequest IsNot Nothing) Then
            Return
        End If
        _OptionExpirationDatesRequest = New Api.Requests.LoadOptionExpirationDatesRequest(Me, symbol)
        StartThread(AddressOf DoLoadOptionExpirationDates)
    End Sub

    ''' <summary>
    ''' Single-slot worker: it blocks on DoneExecuting until the callback or a catch in
    ''' StartWebRequest signals it. Clearing the field afterwards is what lets the next
    ''' RequestYahooHistoricalData call start.
    ''' </summary>
    Private Sub DoLoadYahooHistoricalData()
        StartWebRequest(_YahooHistoricalDataRequest)
        _YahooHistoricalDataRequest.DoneExecuting.WaitOne()
        _YahooHistoricalDataRequest = Nothing
    End Sub

    Private Sub DoLoadGoogleHistoricalData()
        StartWebRequest(_GoogleHistoricalDataRequest)
        _GoogleHistoricalDataRequest.DoneExecuting.WaitOne()
        _GoogleHistoricalDataRequest = Nothing
    End Sub

    Private Sub DoLoadCBOEOptionData()
        StartWebRequest(_CBOEOptionDataRequest)
        _CBOEOptionDataRequest.DoneExecuting.WaitOne()
        _CBOEOptionDataRequest = Nothing
    End Sub

    Private Sub DoLoadYahooRealTimeData()
        ' The field can be replaced or cleared by another call while this thread runs, so the
        ' thread keeps the request it starts, waits on that one and clears the field only while it
        ' still holds that request.
        Dim request = _YahooRealTimeDataRequest
        If (request IsNot Nothing) Then
            StartWebRequest(request)
            request.DoneExecuting.WaitOne()
            ' The field is cleared only if it still holds this thread's request, so a newer
            ' request set by another call is left in place.
            Interlocked.CompareExchange(_YahooRealTimeDataRequest, Nothing, request)
        End If
    End Sub

    ''' <summary>
    ''' The table lock is held while every idle entry is begun, so Queue and Abort calls on this
    ''' table wait until the walk ends. The callbacks do not take this lock.
    ''' </summary>
    Private Sub DoLoadYahooECNRealTimeData()
        SyncLock ECNRealTimeDataComponents.SyncRoot
            ' Hashtable enumeration has no set order, so requests start in no particular sequence.
            Dim ECNRealTimeDataComponentsEnumerator As System.Collections.IDictionaryEnumerator = ECNRealTimeDataComponents.GetEnumerator()
            'keyOfDictionary: Symbol
            'returnDictionary Request
            While ECNRealTimeDataComponentsEnumerator.MoveNext()
                'Request for Each symbol
                Dim Request As Object = ECNRealTimeDataComponentsEnumerator.Current
                ' A request still in flight (the callback has not yet cleared its Request) is not
                ' sent again; the lists below follow the same rule.
                If CType(Request.Value, Api.Requests.IxdeliaRequest).Request Is Nothing Then
                    StartWebRequestAsync(CType(Request.Value, Api.Requests.IxdeliaRequest))
                End If
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same walk as DoLoadYahooECNRealTimeData, over the list-keyed Yahoo real-time table.
    ''' </summary>
    Private Sub DoLoadYahooRealTimeDataList()
        SyncLock YahooRealTimeDataRequests.SyncRoot
            Dim YahooRealTimeDataRequestsEnumerator As System.Collections.IDictionaryEnumerator = YahooRealTimeDataRequests.GetEnumerator()
            'returnDictionary Request
            While YahooRealTimeDataRequestsEnumerator.MoveNext()
                Dim Request As Object = YahooRealTimeDataRequestsEnumerator.Current
                If CType(Request.Value, Api.Requests.IxdeliaRequest).Request Is Nothing Then
                    StartWebRequestAsync(CType(Request.Value, Api.Requests.IxdeliaRequest))
                End If
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same wait-then-clear pattern as DoLoadYahooHistoricalData.
    ''' </summary>
    Private Sub DoLoadYahooDividendsData()
        StartWebRequest(_YahooDividendsDataRequest)
        _YahooDividendsDataRequest.DoneExecuting.WaitOne()
        _YahooDividendsDataRequest = Nothing
    End Sub

    ''' <summary>
    ''' Same walk as DoLoadYahooECNRealTimeData, over the snapshot table.
    ''' </summary>
    Private Sub DoLoadYahooSnapShotData()
        SyncLock YahooSnapShotDataComponents.SyncRoot
            Dim YahooSnapShotDataComponentsEnumerator As System.Collections.IDictionaryEnumerator = YahooSnapShotDataComponents.GetEnumerator()
            'keyOfDictionary: Symbol
            'returnDictionary Request
            While YahooSnapShotDataComponentsEnumerator.MoveNext()
                'Request for Each symbol
                Dim Request As Object = YahooSnapShotDataComponentsEnumerator.Current
                If CType(Request.Value, Api.Requests.IxdeliaRequest).Request Is Nothing Then
                    StartWebRequestAsync(CType(Request.Value, Api.Requests.IxdeliaRequest))
                End If
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same wait-then-clear pattern, for the PIFIN slot.
    ''' </summary>
    Private Sub DoLoadPIFINHistoricalData()
        StartWebRequest(_PIFINHistoricDataRequest)
        _PIFINHistoricDataRequest.DoneExecuting.WaitOne()
        _PIFINHistoricDataRequest = Nothing
    End Sub

    ''' <summary>
    ''' Same wait-then-clear pattern, for the Google snapshot slot.
    ''' </summary>
    Private Sub DoLoadGoogleSnapShotData()
        StartWebRequest(_GoogleSnapShotDataRequest)
        _GoogleSnapShotDataRequest.DoneExecuting.WaitOne()
        _GoogleSnapShotDataRequest = Nothing
    End Sub

    ''' <summary>
    ''' Same wait-then-clear pattern, for the Yahoo options slot.
    ''' </summary>
    Private Sub DoLoadYahooOptionsExpirationData()
        StartWebRequest(_YahooOptionsDataRequest)
        _YahooOptionsDataRequest.DoneExecuting.WaitOne()
        _YahooOptionsDataRequest = Nothing
    End Sub

    ''' <summary>
    ''' Same wait-then-clear pattern, for the option expiration dates slot.
    ''' </summary>
    Private Sub DoLoadOptionExpirationDates()
        StartWebRequest(_OptionExpirationDatesRequest)
        _OptionExpirationDatesRequest.DoneExecuting.WaitOne()
        _OptionExpirationDatesRequest = Nothing
    End Sub

    ''' <summary>
    ''' Same keep-and-compare scheme as DoLoadYahooRealTimeData, for the MSN single request.
    ''' </summary>
    Private Sub DoLoadMsnSnapShotData()
        Dim request = _MsnSnapShotDataRequest
        If (request IsNot Nothing) Then
            StartWebRequest(request)
            request.DoneExecuting.WaitOne()
            Interlocked.CompareExchange(_MsnSnapShotDataRequest, Nothing, request)
        End If
    End Sub

    ''' <summary>
    ''' Same walk as DoLoadYahooECNRealTimeData, over the MSN list table.
    ''' </summary>
    Private Sub DoLoadMsnSnapShotDataList()
        SyncLock MsnSnapShotDataRequests.SyncRoot
            Dim MsnSnapShotDataListEnumerator As System.Collections.IDictionaryEnumerator = MsnSnapShotDataRequests.GetEnumerator()
            'returnDictionary Request
            While MsnSnapShotDataListEnumerator.MoveNext()
                Dim Request As Object = MsnSnapShotDataListEnumerator.Current
                If CType(Request.Value, Api.Requests.IxdeliaRequest).Request Is Nothing Then
                    StartWebRequestAsync(CType(Request.Value, Api.Requests.IxdeliaRequest))
                End If
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' Logs and then aborts, but leaves the field set; the DoLoad thread clears it once the
    ''' callback signals. With no request set, nothing is logged.
    ''' </summary>
    Friend Sub AbortYahooHistoricalRequest()
        If Not _YahooHistoricalDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, _YahooHistoricalDataRequest.SymbolName, Enums.LogEvent.RequestAborted)
            _YahooHistoricalDataRequest.AbortWebRequest()
        End If

    End Sub

    ''' <summary>
    ''' Same log-then-abort pattern, for the Google historical slot.
    ''' </summary>
    Friend Sub AbortGoogleHistoricalRequest()
        If Not _GoogleHistoricalDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, _GoogleHistoricalDataRequest.SymbolName, Enums.LogEvent.RequestAborted)
            _GoogleHistoricalDataRequest.AbortWebRequest()
        End If
    End Sub

    ''' <summary>
    ''' Same log-then-abort pattern, for the CBOE slot.
    ''' </summary>
    Friend Sub AbortCboeOptionRequest()
        If Not _CBOEOptionDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, _CBOEOptionDataRequest.SymbolName, Enums.LogEvent.RequestAborted)
            _CBOEOptionDataRequest.AbortWebRequest()
        End If
    End Sub

    Friend Sub AbortYahooRealTimeRequest()
        If Not _YahooRealTimeDataRequest Is Nothing Then
            ' The log entry uses the formatted symbols list because this request covers many
            ' symbols.
            Log.AddRecord(Date.Now, Utils.GetDelayedDataFormattedSymbolsList(_YahooRealTimeDataRequest.SymbolsList), Enums.LogEvent.RequestAborted)
            _YahooRealTimeDataRequest.AbortWebRequest()
        End If

    End Sub

    ''' <summary>
    ''' Same log-then-abort pattern, for the dividends slot.
    ''' </summary>
    Friend Sub AbortYahooDividendsRequest()
        If Not _YahooDividendsDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, _YahooDividendsDataRequest.SymbolName, Enums.LogEvent.RequestAborted)
            _YahooDividendsDataRequest.AbortWebRequest()

        End If
    End Sub

    ''' <summary>
    ''' Only unfinished entries are aborted and logged, but Clear then removes all of them, so the
    ''' next Queue call starts from an empty table.
    ''' </summary>
    Friend Sub AbortEcnRealTimeRequests()
        SyncLock ECNRealTimeDataComponents.SyncRoot
            Dim ECNRealTimeDataComponentsEnumerator As System.Collections.IDictionaryEnumerator = ECNRealTimeDataComponents.GetEnumerator()
            'keyOfDictionary: Symbol
            'returnDictionary Request
            While ECNRealTimeDataComponentsEnumerator.MoveNext()
                'Request for Each symbol
                Dim Request As Object = ECNRealTimeDataComponentsEnumerator.Current
                If Not CType(Request.Value, Api.Requests.IxdeliaRequest).AlreadyComplete Then
                    ' Request is typed Object, so AbortWebRequest is bound late at run time.
                    Request.Value.AbortWebRequest()
                    Log.AddRecord(Date.Now, CType(Request.Value, Api.Requests.IxdeliaRequest).SymbolName, Enums.LogEvent.RequestAborted)
                End If
            End While

            ECNRealTimeDataComponents.Clear()
            ' Raised while the lock is still held, so handlers run inside it; a handler on another
            ' thread that queues to this table blocks until this method returns.
            RaiseEvent OnRealTimeDataRequestsAbortEvent()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same as AbortEcnRealTimeRequests, but it logs each request's formatted symbols list.
    ''' </summary>
    Friend Sub AbortYahooRealTimeRequests()
        SyncLock YahooRealTimeDataRequests.SyncRoot
            Dim YahooRealTimeDataRequestsEnumerator As System.Collections.IDictionaryEnumerator = YahooRealTimeDataRequests.GetEnumerator()
            'returnDictionary Request
            While YahooRealTimeDataRequestsEnumerator.MoveNext()
                Dim Request As Object = YahooRealTimeDataRequestsEnumerator.Current
                If Not CType(Request.Value, Api.Requests.IxdeliaRequest).AlreadyComplete Then
                    Request.Value.AbortWebRequest()
                    Log.AddRecord(Date.Now, Utils.GetDelayedDataFormattedSymbolsList(CType(Request.Value, Api.Requests.IxdeliaRequest).SymbolsList), Enums.LogEvent.RequestAborted)
                End If
            End While

            YahooRealTimeDataRequests.Clear()
            RaiseEvent OnRealTimeDataRequestsAbortEvent()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same as AbortYahooRealTimeRequests, for the MSN list table.
    ''' </summary>
    Friend Sub AbortMsnRequests()
        SyncLock MsnSnapShotDataRequests.SyncRoot
            Dim MsnSnapShotDataListEnumerator As System.Collections.IDictionaryEnumerator = MsnSnapShotDataRequests.GetEnumerator()
            'returnDictionary Request
            While MsnSnapShotDataListEnumerator.MoveNext()
                Dim Request As Object = MsnSnapShotDataListEnumerator.Current
                If Not CType(Request.Value, Api.Requests.IxdeliaRequest).AlreadyComplete Then
                    Request.Value.AbortWebRequest()
                    Log.AddRecord(Date.Now, Utils.GetDelayedDataFormattedSymbolsList(CType(Request.Value, Api.Requests.IxdeliaRequest).SymbolsList), Enums.LogEvent.RequestAborted)
                End If
            End While
            MsnSnapShotDataRequests.Clear()
            RaiseEvent OnRealTimeDataRequestsAbortEvent()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Unlike the other table aborts, it logs and aborts every entry, finished or not, before
    ''' clearing.
    ''' </summary>
    Friend Sub AbortYahooSnapShotRequests()
        SyncLock YahooSnapShotDataComponents.SyncRoot
            Dim YahooSnapShotDataComponentsEnumerator As System.Collections.IDictionaryEnumerator = YahooSnapShotDataComponents.GetEnumerator()
            'keyOfDictionary: Symbol
            'returnDictionary Request
            While YahooSnapShotDataComponentsEnumerator.MoveNext()
                'Request for Each symbol
                Dim Request As Object = YahooSnapShotDataComponentsEnumerator.Current
                Log.AddRecord(Date.Now, CType(Request.Value, Api.Requests.IxdeliaRequest).SymbolName, Enums.LogEvent.RequestAborted)
                Request.Value.AbortWebRequest()
            End While
            YahooSnapShotDataComponents.Clear()
            RaiseEvent OnRealTimeDataRequestsAbortEvent()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Same log-then-abort pattern, for the PIFIN slot.
    ''' </summary>
    Friend Sub AbortPifinHistoricalRequest()
        If Not _PIFINHistoricDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, _PIFINHistoricDataRequest.SymbolName, Enums.LogEvent.RequestAborted)
            _PIFINHistoricDataRequest.AbortWebRequest()
        End If
    End Sub

    ''' <summary>
    ''' Same log-then-abort pattern, for the Google snapshot slot.
    ''' </summary>
    Friend Sub AbortGoogleSnapShotRequest()
        If Not _GoogleSnapShotDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, _GoogleSnapShotDataRequest.SymbolName, Enums.LogEvent.RequestAborted)
            _GoogleSnapShotDataRequest.AbortWebRequest()
        End If
    End Sub

    ''' <summary>
    ''' Both option slots are aborted without clearing the fields; those fields are left to their
    ''' DoLoad threads.
    ''' </summary>
    Friend Sub AbortOptionRequests()
        If Not _OptionExpirationDatesRequest Is Nothing Then
            _OptionExpirationDatesRequest.AbortWebRequest()
        End If
        If Not _YahooOptionsDataRequest Is Nothing Then
            _YahooOptionsDataRequest.AbortWebRequest()
        End If

        ' One record with an empty symbol name is written on every call, even when neither request
        ' was set.
        Log.AddRecord(Date.Now, String.Empty, Enums.LogEvent.RequestAborted)
    End Sub

    ''' <summary>
    ''' Same log-then-abort pattern as AbortYahooRealTimeRequest, for the single MSN request.
    ''' </summary>
    Friend Sub AbortMsnSnapShotRequest()
        If Not _MsnSnapShotDataRequest Is Nothing Then
            Log.AddRecord(Date.Now, Utils.GetDelayedDataFormattedSymbolsList(_MsnSnapShotDataRequest.SymbolsList), Enums.LogEvent.RequestAborted)
            _MsnSnapShotDataRequest.AbortWebRequest()
        End If
    End Sub


End Class
