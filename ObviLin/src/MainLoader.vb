Imports System.Net
Imports ObviLin.Api.Requests
Imports ObviLin.Api.Responses
Imports ObviLin.Api.Data

''' <summary>
''' Front end over Manager. It starts and aborts loads, runs the refresh timers for real-time data,
''' and turns manager events into log entries and its own events. Batched and per-round loads gather
''' results in lists that callers read as copies.
''' </summary>
Public Class MainLoader

#Region "Members"

    Private ReadOnly _manager As Manager

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'YahooRTDataTimer
    'Request Timers
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private _rtRequestInterval As Int32
    ''' <summary>
    ''' Used in single-request mode; batched mode works from _rtSymbolGroups instead.
    ''' </summary>
    Private _rtSymbols As IEnumerable(Of String)
    Private _rtTimer As System.Windows.Forms.Timer
    Private _isRequestFinishedComplex As Boolean
    ' Realtime data complex statistics
    Private _rtSymbolGroups As List(Of List(Of String))
    ''' <summary>
    ''' Set by the last StartLoadYahooRealTimeData call. The tick handler and AbortLoadRealTimeData
    ''' both branch on it.
    ''' </summary>
    Private _isComplexYahooRealTimeRequest As Boolean
    Private _requestCountComplex As Int32
    Private _requestFinishCountComplex As Int32
    ''' <summary>
    ''' Filled from manager events and cleared on each refresh tick. Writers lock on SyncRoot.
    ''' </summary>
    Private ReadOnly _rtDataList As New ArrayList

#End Region

#Region "Constructor"


#Region "Properties"

    Public ReadOnly Property Manager() As Manager
        Get
            Return _manager
        End Get
    End Property

#End Region

#End Region

#Region "Methods"

#Region "Load Yahoo Real Time Data"

#Region "Properties"


    ''' <summary>
    ''' Identifies if the request is a complex request. 
    ''' </summary>
    Public ReadOnly Property IsComplexYahooRealTimeRequest() As Boolean
        Get
            Return _isComplexYahooRealTimeRequest
        End Get
    End Property

#End Region

#Region "Timer"

    ''' <summary>
    ''' Creates new instance of the Timer and Assign event handlers.
    ''' </summary>
    Private Sub CreateYahooRealTimeDataLoadTimer()
        ' The interval is in seconds: 10 gives a 10000 ms timer.
        _rtTimer = New System.Windows.Forms.Timer With {.Interval = _rtRequestInterval * 1000}
        AddHandler _rtTimer.Tick, AddressOf OnYahooRealTimeDataLoadTimerTick
        _rtTimer.Start()
    End Sub

    ''' <summary>
    ''' Handles the refreshing of the Data.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnYahooRealTimeDataLoadTimerTick(ByVal sender As Object, ByVal e As EventArgs)

        ' In batched mode, a round still open when the next tick fires is closed by force. Its
        ' outstanding requests are aborted and the round-end signal is raised, so subscribers get
        ' one signal per round even when some batches never answered.
        If _isComplexYahooRealTimeRequest Then
            If Not _isRequestFinishedComplex Then
                _manager.AbortYahooRealTimeRequests()
                ' A request with an empty symbol list is the round-end signal. In batched mode the
                ' real per-batch requests never reach OnRequestFinished. The signal is raised
                ' before the list is cleared, so a handler calling GetYahooRealTimeList still sees
                ' the data of the closed round.
                RaiseEvent OnRequestFinished(New LoadYahooRealTimeDataRequest(_manager, New List(Of String)))
                _isRequestFinishedComplex = True
                _requestFinishCountComplex = 0
            End If
            ' Clearing must come after the signal above and before queueing, otherwise data from
            ' the next round would mix with the previous one.
            SyncLock _rtDataList.SyncRoot
                _rtDataList.Clear()
            End SyncLock
            _isRequestFinishedComplex = False
            _manager.Log.Clear()
            ' With no connection the round is skipped and NoConnection is logged. The timer keeps
            ' running, so the next tick tries again.
            If _manager.IsInternetAvailable Then
                _manager.QueueYahooRealTimeRequests(_rtSymbolGroups)
            Else
                _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
                RaiseEvent OnComputerHasNoInternetConnection()
            End If
        Else
            _manager.Log.Clear()
            ' When the request timeout exceeds the refresh interval, the timer is torn down and
            ' rebuilt before the new request is sent. This pushes the next tick a full interval
            ' past this point. The handler runs on the UI thread, so the 2.5 s sleep freezes the
            ' UI for that time.
            If _manager._requestTimeout > _rtRequestInterval Then
                KillYahooRealTimeDataLoadTimer()
                Threading.Thread.Sleep(2500)
                CreateYahooRealTimeDataLoadTimer()
            End If
            If _manager.IsInternetAvailable Then
                _manager.RequestYahooRealTimeData(_rtSymbols)
            Else
                _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
                RaiseEvent OnComputerHasNoInternetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the event handlers.
    ''' </summary>
    Private Sub KillYahooRealTimeDataLoadTimer()
        If _rtTimer IsNot Nothing Then
            _rtTimer.Stop()
            _rtTimer.Dispose()
            RemoveHandler _rtTimer.Tick, AddressOf OnYahooRealTimeDataLoadTimerTick
        End If
    End Sub

#End Region

#Region "Data"

    ''' <summary>
    ''' Returns a copy of the data gatherd in the to Array List.
    ''' </summary>
    ''' <returns>Yahoo real time data list</returns>
    ''' <remarks></remarks>
    Public Function GetYahooRealTimeList() As ArrayList
        ' Clone makes a shallow copy. The caller may change the returned list freely, but its
        ' items are the same objects as in the collected list.
        Return DirectCast(_rtDataList.Clone, ArrayList)
    End Function

    ''' <summary>
    ''' Adds Data to the List 
    ''' </summary>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Private Sub AddYahooRealTimeDataToList(ByRef data As YahooRealTimeData)
        SyncLock _rtDataList.SyncRoot
            _rtDataList.Add(data)
        End SyncLock
    End Sub

#End Region

#End Region

#Region "Load ECN"

    ''' <summary>
    ''' Yahoo ECN data timer.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ecnSymbols As IEnumerable(Of String)
    Private _ecnTimer As System.Windows.Forms.Timer
    Private _ecnRequestCount As Int32
    Private _ecnRequestsFinished As Int32
    Private _ecnRoundFinished As Boolean

    ''' <summary>
    ''' Creates a new instance of the Timer and Assign event handlers.
    ''' </summary>
    Private Sub CreateYahooECNDataLoadTimer()
        ' ECN and Yahoo snapshot timers tick one second later than the interval: an interval of 5
        ' gives 6000 ms.
        _ecnTimer = New System.Windows.Forms.Timer With {.Interval = (_rtRequestInterval + 1) * 1000}
        AddHandler _ecnTimer.Tick, AddressOf OnYahooECNDataLoadTimerTick
        _ecnTimer.Start()
    End Sub

    ''' <summary>
    ''' Handles the refreshing of the ECN Data.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnYahooECNDataLoadTimerTick(ByVal sender As Object, ByVal e As EventArgs)
        ' Each ECN round raises OnYahooRealTimeDataLoaded at most once. It comes either from
        ' OnManagerRequestFinished when every symbol answered, or from here with the partial data when
        ' the tick comes first. _ecnRoundFinished guards against a second raise.
        If Not _ecnRoundFinished Then
            _manager.AbortEcnRealTimeRequests()
            Dim ecnList As ArrayList = GetECNDataList()
            RaiseEvent OnYahooRealTimeDataLoaded(ecnList, Enums.RealTimeRequestType.ECN)
            _ecnRoundFinished = True
            _ecnRequestsFinished = 0
            Console.WriteLine("Start new ECN Request Circle")
        End If
        ' The list is cleared only after the copy above has been handed out, so the event carries
        ' the data of the closed round.
        SyncLock _ecnDataList.SyncRoot
            _ecnDataList.Clear()
        End SyncLock
        _ecnRoundFinished = False
        Console.WriteLine("End ECN Request Circle")
        _manager.Log.Clear()
        If _manager._requestTimeout > _rtRequestInterval Then
            KillYahooECNDataLoadTimer()
            Threading.Thread.Sleep(2500)
            CreateYahooECNDataLoadTimer()
        End If
        If _manager.IsInternetAvailable Then
            _manager.QueueEcnRealTimeRequests(_ecnSymbols)
        Else
            _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
            RaiseEvent OnComputerHasNoInternetConnection()
        End If
    End Sub

    ''' <summary>
    ''' Removes the event handlers.
    ''' </summary>
    Private Sub KillYahooECNDataLoadTimer()
        If _ecnTimer IsNot Nothing Then
            _ecnTimer.Stop()
            _ecnTimer.Dispose()
            RemoveHandler _ecnTimer.Tick, AddressOf OnYahooECNDataLoadTimerTick
        End If
    End Sub

#End Region

#Region "ECN Data Handling"

    Private ReadOnly _ecnDataList As New ArrayList

    ''' <summary>
    ''' Adds Data to the List 
    ''' </summary>
    ''' <param name="data"></param>
    ''' <remarks></remarks>
    Private Sub AddYahooECNDataToList(ByRef data As YahooECNRealTimeData)
        SyncLock _ecnDataList.SyncRoot
            _ecnDataList.Add(data)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reurns a copy of the data gatherd in the to Array List.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetECNDataList() As ArrayList
        Return CType(_ecnDataList.Clone, ArrayList)
    End Function

#End Region

#Region "Load Yahoo SnapShot"

#Region "SnapShot Timer"

    Private _snapShotSymbols As IEnumerable(Of String)
    Private _snapShotTimer As System.Windows.Forms.Timer
    Private _snapShotRequestCount As Int32
    Private _snapShotRequestsFinished As Int32
    Private _snapShotRoundFinished As Boolean

    Private Sub CreateYahooSnapShotDataLoadTimer()
        _snapShotTimer = New System.Windows.Forms.Timer With {.Interval = (_rtRequestInterval + 1) * 1000}
        AddHandler _snapShotTimer.Tick, AddressOf OnYahooSnapShotDataLoadTimerTick
        _snapShotTimer.Start()
    End Sub

    Private Sub OnYahooSnapShotDataLoadTimerTick(ByVal sender As Object, ByVal e As EventArgs)
        ' Same round handling as the ECN tick. An unfinished round is aborted and reported with
        ' whatever arrived, then the list is reset for the next round.
        If Not _snapShotRoundFinished Then
            _manager.AbortYahooSnapShotRequests()
            Dim list As ArrayList = GetSnapShotDataList()
            RaiseEvent OnYahooRealTimeDataLoaded(list, Enums.RealTimeRequestType.Summary)
            _snapShotRoundFinished = True
            _snapShotRequestsFinished = 0
            Console.WriteLine("Start new SnapShot Request Circle")
        End If
        SyncLock _snapShotDataList.SyncRoot
            _snapShotDataList.Clear()
        End SyncLock
        _snapShotRoundFinished = False
        Console.WriteLine("End new SnapShot Request Circle")

        _manager.Log.Clear()
        If _manager._requestTimeout > _rtRequestInterval Then
            KillYahooSnapShotDataLoadTimer()
            Threading.Thread.Sleep(2500)
            CreateYahooSnapShotDataLoadTimer()
        End If
        If _manager.IsInternetAvailable Then
            _manager.QueueYahooSnapShotRequests(_snapShotSymbols)
        Else
            _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
            RaiseEvent OnComputerHasNoInternetConnection()
        End If
    End Sub

    Private Sub KillYahooSnapShotDataLoadTimer()
        If _snapShotTimer IsNot Nothing Then
            _snapShotTimer.Stop()
            _snapShotTimer.Dispose()
            RemoveHandler _snapShotTimer.Tick, AddressOf OnYahooSnapShotDataLoadTimerTick
        End If
    End Sub

#End Region

#Region "SnapShot Data Handle"

    Private ReadOnly _snapShotDataList As New ArrayList
    Private Sub AddYahooSnapShotDataToList(ByRef data As YahooSnapShotData)
        SyncLock _snapShotDataList.SyncRoot
            _snapShotDataList.Add(data)
        End SyncLock
    End Sub

    Public Function GetSnapShotDataList() As ArrayList
        Return CType(_snapShotDataList.Clone, ArrayList)
    End Function

#End Region

#End Region

#Region "Load MSN SnapShot"

#Region "Members"

    Private _msnSymbols As IEnumerable(Of String)
    Private _msnTimer As System.Windows.Forms.Timer
    Private _isMsnRequestFinishedComplex As Boolean
    Private _msnSymbolGroups As List(Of List(Of String))
    Private _isComplexMsnSnapShotRequest As Boolean
    Private _msnRequestCountComplex As Int32
    Private _msnRequestFinishCount As Int32
    Private ReadOnly _msnDataList As New ArrayList

#End Region

#Region "Properties"

    ''' <summary>
    ''' Identifies the R request is a compelex request. 
    ''' </summary>
    Public ReadOnly Property IsComplexMsnSnapShotRequest() As Boolean
        Get
            Return _isComplexMsnSnapShotRequest
        End Get
    End Property

#End Region

#Region "Timer"

    ''' <summary>
    ''' Creates a new instance of the Timer and Assign event handlers.
    ''' </summary>
    Private Sub CreateMsnSnapShotDataLoadTimer()
        _msnTimer = New System.Windows.Forms.Timer With {.Interval = _rtRequestInterval * 1000}
        AddHandler _msnTimer.Tick, AddressOf OnMsnSnapShotLoadTimerTick
        _msnTimer.Start()
    End Sub

    ''' <summary>
    ''' Handles the refreshing of the Msn SnapShot Data.
    ''' </summary>
    ''' <param name="sender">The object that sent the event.</param>
    ''' <param name="e">The Arguments for the event.</param>
    ''' <remarks></remarks>
    Private Sub OnMsnSnapShotLoadTimerTick(ByVal sender As Object, ByVal e As EventArgs)
        If _isComplexMsnSnapShotRequest Then
            If Not _isMsnRequestFinishedComplex Then
                _manager.AbortMsnRequests()
                RaiseEvent OnRequestFinished(New LoadMnsShapShotDataRequest(_manager, New List(Of String)))
                _isMsnRequestFinishedComplex = True
                _msnRequestFinishCount = 0
            End If
            SyncLock _msnDataList.SyncRoot
                _msnDataList.Clear()
            End SyncLock
            _isMsnRequestFinishedComplex = False
            _manager.Log.Clear()
            If _manager.IsInternetAvailable Then
                _manager.QueueMsnRequests(_msnSymbolGroups)
            Else
                _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
                RaiseEvent OnComputerHasNoInternetConnection()
            End If
        Else
            _manager.Log.Clear()
            If _manager._requestTimeout > _rtRequestInterval Then
                KillMsnSnapShotDataLoadTimer()
                Threading.Thread.Sleep(2500)
                CreateMsnSnapShotDataLoadTimer()
            End If
            If _manager.IsInternetAvailable Then
                _manager.RequestMsnSnapShotData(_msnSymbols)
            Else
                _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
                RaiseEvent OnComputerHasNoInternetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the event handlers.
    ''' </summary>
    Private Sub KillMsnSnapShotDataLoadTimer()
        If _msnTimer IsNot Nothing Then
            _msnTimer.Stop()
            _msnTimer.Dispose()
            RemoveHandler _msnTimer.Tick, AddressOf OnMsnSnapShotLoadTimerTick
        End If
    End Sub

#End Region

#Region "Data"

    ''' <summary>
    ''' Returns a copy of the data gatherd in the to Array List.
    ''' </summary>
    ''' <returns>Msn SnapShot data list</returns>
    ''' <remarks></remarks>
    Public Function GetMsnSnapShotDataList() As ArrayList
        Return CType(_msnDataList.Clone, ArrayList)
    End Function

    ''' <summary>
    ''' Adds Data to List.
    ''' </summary>
    ''' <param name="data">Msn SnapShot data object.</param>
    ''' <remarks></remarks>
    Private Sub AddMsnSnapShotDataToList(ByRef data As MsnSnapShotData)
        SyncLock _msnDataList.SyncRoot
            _msnDataList.Add(data)
        End SyncLock
    End Sub

#End Region

#End Region

#Region "EVENTS"

    Public Event OnRequestFinished(request As IxdeliaRequest)
    Public Event OnRequestTimeOut(request As IxdeliaRequest)
    Public Event OnRequestWebExceprion(exception As WebException, request As IxdeliaRequest)
    Public Event OnRequestCanceled(request As IxdeliaRequest)
    Public Event OnRequestStart(request As IxdeliaRequest)
    Public Event OnRealTimeRequestsAborted()
    ''' <summary>
    ''' Handlers receive a copy of the collected list. The request type tells ECN rounds apart from
    ''' Yahoo snapshot rounds.
    ''' </summary>
    Public Event OnYahooRealTimeDataLoaded(ByRef list As ArrayList, ByRef requestType As Enums.RealTimeRequestType)
    Public Event OnComputerHasNoInternetConnection()

#End Region

#Region "EVENT HANDLES"

    ''' <summary>
    ''' Adds event handlers
    ''' </summary>
    Private Sub AddEventHandlers()
        AddHandler _manager.OnRequestFinnishedEvent, AddressOf OnManagerRequestFinished
        AddHandler _manager.OnRequestStartEvent, AddressOf OnManagerRequestStart
        AddHandler _manager.OnTimedOutEvent, AddressOf OnTimedOut
        AddHandler _manager.OnWebExceptionEvent, AddressOf OnWebException
        AddHandler _manager.OnRequestCanceledEvent, AddressOf OnManagerRequestCanceled
        AddHandler _manager.OnRealTimeDataRequestsAbortEvent, AddressOf OnRealtimeDataRequestsAbort
        AddHandler _manager.OnNotInternetConnection, AddressOf OnNotInternetConnection
    End Sub

#Region "OnNotInternetConnection"

    Private Sub OnNotInternetConnection()
        RaiseEvent OnComputerHasNoInternetConnection()
    End Sub

#End Region

#Region "OnRealtimeDataRequestsAbort"

    Private Sub OnRealtimeDataRequestsAbort()
        RaiseEvent OnRealTimeRequestsAborted()
    End Sub

#End Region

#Region "OnRequestCanceled"

    Private Sub OnManagerRequestCanceled(ByVal request As IxdeliaRequest)
        ' Exceptions thrown while logging or by subscribers are caught and dropped here.
        Try
            If Not TypeOf request Is LoadYahooRealTimeDataRequest And Not TypeOf request Is LoadMnsShapShotDataRequest Then
                ' ECN and Yahoo snapshot cancellations get no log entry, but OnRequestCanceled is
                ' still raised for them.
                If Not TypeOf request Is LoadYahooECNRealTimeDataRequest And Not TypeOf request Is LoadYahooSnapShotDataRequest Then
                    _manager.Log.AddRecord(Now, request.SymbolName, Enums.LogEvent.RequestCanceled)
                End If
            Else
                _manager.Log.AddRecord(Now, Utils.GetDelayedDataFormattedSymbolsList(request.SymbolsList), Enums.LogEvent.RequestCanceled)
            End If
            RaiseEvent OnRequestCanceled(request)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "OnWebException"

    Private Sub OnWebException(ByVal exception As WebException, ByVal request As IxdeliaRequest)
        Try
            If Not TypeOf request Is LoadYahooRealTimeDataRequest And Not TypeOf request Is LoadMnsShapShotDataRequest Then
                _manager.Log.AddRecord(Now, request.SymbolName, Enums.LogEvent.ConnectionError)
            Else
                _manager.Log.AddRecord(Now, Utils.GetDelayedDataFormattedSymbolsList(request.SymbolsList), Enums.LogEvent.ConnectionError)
            End If
            RaiseEvent OnRequestWebExceprion(exception, request)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "OnTimedOut"

    Private Sub OnTimedOut(ByVal request As IxdeliaRequest)
        Try
            If Not TypeOf request Is LoadYahooRealTimeDataRequest And Not TypeOf request Is LoadMnsShapShotDataRequest Then
                _manager.Log.AddRecord(Now, request.SymbolName, Enums.LogEvent.RequestTimeOuted)
                Console.WriteLine("Symbol: " & request.SymbolName)
            Else
                _manager.Log.AddRecord(Now, Utils.GetDelayedDataFormattedSymbolsList(request.SymbolsList), Enums.LogEvent.RequestTimeOuted)
            End If
            RaiseEvent OnRequestTimeOut(request)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "OnRequestStart"

    Private Sub OnManagerRequestStart(ByVal request As IxdeliaRequest)
        Try
            ' A Nothing request is ignored and raises no event. Options data requests are not
            ' logged as started; all other types are, including the expiration-date request.
            If request IsNot Nothing Then
                If Not TypeOf request Is LoadYahooRealTimeDataRequest And Not TypeOf request Is LoadMnsShapShotDataRequest Then
                    If Not TypeOf request Is LoadYahooOptionsDataRequest Then
                        _manager.Log.AddRecord(Now, request.SymbolName, Enums.LogEvent.RequestStarted)
                    End If
                Else
                    _manager.Log.AddRecord(Now, Utils.GetDelayedDataFormattedSymbolsList(request.SymbolsList), Enums.LogEvent.RequestStarted)
                End If
                RaiseEvent OnRequestStart(request)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "OnManagerRequestFinished"

    Private Sub OnManagerRequestFinished(ByVal request As IxdeliaRequest)
        ' Exceptions thrown here, including those from subscribers of the raised events, are
        ' caught and dropped, so they do not reach the manager.
        Try
            ' Yahoo real-time and Msn requests carry a list of symbols and are logged with the
            ' formatted list. Every other type is logged by its single SymbolName.
            If Not TypeOf request Is LoadYahooRealTimeDataRequest And Not TypeOf request Is LoadMnsShapShotDataRequest Then
                ' Expiration-date and options requests get no finished entry. Of the two, only the
                ' dates request gets a started entry.
                If Not TypeOf request Is LoadOptionExpirationDatesRequest And Not TypeOf request Is LoadYahooOptionsDataRequest Then
                    _manager.Log.AddRecord(Now, request.SymbolName, Enums.LogEvent.RequetFinished)
                End If

                ' Yahoo snapshot and ECN requests are collected per round and reported through
                ' OnYahooRealTimeDataLoaded. They never raise OnRequestFinished.
                If TypeOf request Is LoadYahooSnapShotDataRequest Then
                    ' A request for the complex requests of the Snapshot data gatherd from the yahoo.

                    ' Add the data that is gatherd in the response to the List and Count the finished requests..
                    If request.Response IsNot Nothing Then
                        Console.WriteLine("Request finished for : " & CType(request.Response, LoadYahooSnapShotDataResponse).SnapShotData.TickerName)
                        AddYahooSnapShotDataToList(CType(request.Response, LoadYahooSnapShotDataResponse).SnapShotData)
                        ' Only requests with a response are counted. A round where one symbol
                        ' returns no response never reaches _snapShotRequestCount here and is
                        ' closed by the next timer tick instead.
                        _snapShotRequestsFinished += 1
                    End If

                    ' Check if all created Requests are finished in a round.
                    If _snapShotRequestCount = _snapShotRequestsFinished And Not _snapShotRoundFinished Then
                        Dim datalist As ArrayList = GetSnapShotDataList()
                        RaiseEvent OnYahooRealTimeDataLoaded(datalist, Enums.RealTimeRequestType.Summary)
                        _snapShotRoundFinished = True
                        _snapShotRequestsFinished = 0
                        Console.WriteLine("All Requests for SnapShotData finnished.")
                        Exit Sub
                    End If
                ElseIf TypeOf request Is LoadYahooECNRealTimeDataRequest Then
                    If request.Response IsNot Nothing Then
                        AddYahooECNDataToList(CType(request.Response, LoadYahooENCRealTimeDataResponse).YahooEncRealTimeData)
                        _ecnRequestsFinished += 1
                    End If
                    ' Same rule as for snapshots: only ECN responses are counted, and
                    ' _ecnRoundFinished stops a second report of the round.
                    If _ecnRequestCount = _ecnRequestsFinished And Not _ecnRoundFinished Then
                        Dim ecnList As ArrayList = GetECNDataList()
                        RaiseEvent OnYahooRealTimeDataLoaded(ecnList, Enums.RealTimeRequestType.ECN)
                        _ecnRoundFinished = True
                        _ecnRequestsFinished = 0
                        Console.WriteLine("All Requests for ENCData finnished.")
                        Exit Sub
                    End If
                ElseIf TypeOf request Is LoadOptionExpirationDatesRequest Then
                    If request.Response IsNot Nothing Then
                        Dim expireDates As IEnumerable(Of String) = CType(request.Response, LoadOptionExpirationDatesResponse).ExpireDates
                        If expireDates.Count > 0 Then
                            _manager.RequestYahooOptionsData(request.SymbolName, expireDates)
                        Else
                            _manager.Log.AddRecord(Now, request.SymbolName, Enums.LogEvent.DataError)
                            RaiseEvent OnRequestFinished(request)
                        End If
                        Exit Sub
                    End If
                    ' Without a response (a web error, cancel or time-out, already logged) the load
                    ' ends here.
                    RaiseEvent OnRequestFinished(request)
                Else
                    RaiseEvent OnRequestFinished(request)
                End If
            Else
                If TypeOf request Is LoadMnsShapShotDataRequest Then
                    _manager.Log.AddRecord(Now, Utils.GetDelayedDataFormattedSymbolsList(request.SymbolsList), Enums.LogEvent.RequetFinished)
                    If request.Response IsNot Nothing Then
                        ' In batched mode each batch only adds its data and is counted. The single
                        ' round-end signal, a request with an empty symbol list, is raised when
                        ' the count reaches the number of batches. Outside batched mode each
                        ' request is reported as it arrives.
                        If _isComplexMsnSnapShotRequest Then
                            AddMsnSnapShotDataToList(CType(request.Response, LoadMsnShapShotDataResponse).RealTimeData)
                            _msnRequestFinishCount += 1
                            If _msnRequestFinishCount = _msnRequestCountComplex And Not _isMsnRequestFinishedComplex Then
                                _msnRequestFinishCount = 0
                                RaiseEvent OnRequestFinished(New LoadMnsShapShotDataRequest(_manager, New List(Of String)))
                                _isMsnRequestFinishedComplex = True
                            End If
                        Else
                            RaiseEvent OnRequestFinished(request)
                        End If
                    End If
                Else
                    _manager.Log.AddRecord(Now, Utils.GetDelayedDataFormattedSymbolsList(request.SymbolsList), Enums.LogEvent.RequetFinished)
                    If request.Response IsNot Nothing Then
                        ' Same as the Msn branch: batches are counted and reported once per round
                        ' through an empty-list request. The timer tick raises that request
                        ' instead if it fires first.
                        If _isComplexYahooRealTimeRequest Then
                            Dim data As YahooRealTimeData = CType(request.Response, LoadYahooRealTimeDataResponse).RealTimeData
                            AddYahooRealTimeDataToList(data)
                            _requestFinishCountComplex += 1
                            If _requestFinishCountComplex = _requestCountComplex And Not _isRequestFinishedComplex Then
                                _requestFinishCountComplex = 0
                                RaiseEvent OnRequestFinished(New LoadYahooRealTimeDataRequest(_manager, New List(Of String)))
                                _isRequestFinishedComplex = True
                            End If
                        Else
                            RaiseEvent OnRequestFinished(request)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "RemoveEventHandlers"

    ''' <summary>
    ''' Removes Event handlers.
    ''' </summary>
    Private Sub RemoveEventHandlers()
        RemoveHandler _manager.OnRequestFinnishedEvent, AddressOf OnManagerRequestFinished
        RemoveHandler _manager.OnRequestStartEvent, AddressOf OnManagerRequestStart
        RemoveHandler _manager.OnTimedOutEvent, AddressOf OnTimedOut
        RemoveHandler _manager.OnWebExceptionEvent, AddressOf OnWebException
        RemoveHandler _manager.OnRequestCanceledEvent, AddressOf OnManagerRequestCanceled
        RemoveHandler _manager.OnRealTimeDataRequestsAbortEvent, AddressOf OnRealtimeDataRequestsAbort
        RemoveHandler _manager.OnNotInternetConnection, AddressOf OnNotInternetConnection
    End Sub

#End Region

#End Region

#Region "Interface"

#Region "Sync Data Extractors"


#Region "Historical Data"

    ''' <summary>
    ''' Start load Yahoo Historical Data request.
    ''' </summary>
    ''' <param name="startDate">Start Date</param>
    ''' <param name="endDate">End Date</param>
    ''' <param name="symbol">The symbol name</param>
    ''' <param name="periodicity">The periodicity (d = days, m = months, v = year)</param>
    ''' <remarks></remarks>
    Public Sub StartLoadYahooHistoricalData(ByRef startDate As Date, ByRef endDate As Date, ByRef symbol As String, ByRef periodicity As String)
        _manager.Log.Clear()
        _manager.RequestYahooHistoricalData(startDate, endDate, symbol, periodicity)
    End Sub

    ''' <summary>
    ''' Start load Google Historical Data request.
    ''' </summary>
    ''' <param name="startDate">Start Date</param>
    ''' <param name="endDate">End Date</param>
    ''' <param name="symbol">The symbol name</param>
    ''' <param name="periodicity">The periodicity (d = days, m = months, v = year)</param>
    ''' <remarks></remarks>
    Public Sub StartLoadGoogleHistoricalData(ByRef startDate As Date, ByRef endDate As Date, ByRef symbol As String, ByRef periodicity As String)
        _manager.Log.Clear()
        _manager.RequestGoogleHistoricalData(startDate, endDate, symbol, periodicity)
    End Sub

#End Region

#Region "Options Data"

    ''' <summary>
    ''' Start Load CBOE Options Data request.
    ''' </summary>
    ''' <param name="symbol">The symbol name</param>
    ''' <remarks></remarks>
    Public Sub StartLoadCBOEOptionsData(ByRef symbol As String)
        _manager.Log.Clear()
        _manager.RequestCboeOptionData(symbol)
    End Sub

#End Region

#Region "Actualize Data"

    ''' <summary>
    ''' Starts Yahoo Realtime data request.
    ''' </summary>
    ''' <param name="symbols"></param>
    ''' <param name="interval"></param>
    ''' <remarks></remarks>
    Public Sub StartLoadYahooRealTimeData(ByRef symbols As IEnumerable(Of String), ByRef interval As Int32)
        Me._rtSymbols = symbols
        ' The interval in seconds is one field shared by the Yahoo real-time, ECN, Yahoo snapshot
        ' and Msn loaders. The last Start call sets it for all of them, including their timeout
        ' checks and any timer rebuilt after that call.
        _rtRequestInterval = interval
        _manager.Log.Clear()
        If _manager.IsInternetAvailable Then
            ' More than 195 symbols switches to batched mode. Exactly 195 is still one request,
            ' while 196 become groups of 195 and 1. _requestCountComplex is the number of batches
            ' that must finish before a round is reported.
            If symbols.Count > 195 Then
                _isComplexYahooRealTimeRequest = True
                ' The groups are built once here. Later ticks requeue these same groups and do not
                ' re-split _rtSymbols.
                _rtSymbolGroups = CreateRequestArrays(symbols, 195)
                _requestCountComplex = _rtSymbolGroups.Count
                _manager.QueueYahooRealTimeRequests(_rtSymbolGroups)
            Else
                _isComplexYahooRealTimeRequest = False
                _manager.RequestYahooRealTimeData(_rtSymbols)
            End If
            ' A zero interval means a single request and no refresh timer. The timer of an earlier
            ' start is stopped first, so only one keeps refreshing.
            KillYahooRealTimeDataLoadTimer()
            If _rtRequestInterval <> 0 Then
                CreateYahooRealTimeDataLoadTimer()
            End If
        Else
            _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
            RaiseEvent OnComputerHasNoInternetConnection()
        End If
    End Sub

    ''' <summary>
    ''' Splits the the complete of symbols into numner of arrays containing the maximum avaible amount of symbols in one requestgroup of symbols in the paramater count
    ''' </summary>
    ''' <param name="symbols">The complete symbols array.</param>
    ''' <param name="count">Contains the number of symbols per array group.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateRequestArrays(ByRef symbols As IEnumerable(Of String), ByRef count As Int32) As List(Of List(Of String))
        ' Splits symbols into consecutive groups of count, in input order, with the last group
        ' holding the rest. Example: 410 symbols with count 195 give groups of 195 (indices
        ' 0-194), 195 (195-389) and 20 (390-409). Empty input gives an empty list. count must be
        ' positive; the callers pass 195 and 20.
        Dim fullGroups As Decimal
        Dim groups As New List(Of List(Of String))
        Dim remainder As Decimal
        Dim symbolCount As Int32
        symbolCount = symbols.Count 'Only move to variable
        ' The division is floating point, so Truncate is needed to get the number of full groups:
        ' 410 / 195 = 2.10..., truncated to 2.
        fullGroups = CDec(Math.Truncate(symbolCount / count))
        remainder = symbolCount Mod count
        Dim i As Int32
        ' With fewer symbols than count, fullGroups is 0 and this loop runs from 0 to -1, that is
        ' not at all; only the remainder group is built.
        For i = 0 To CInt(fullGroups - 1)
            Dim symlist As New List(Of String)
            groups.Insert(i, symlist)
            Dim x As Int32
            For x = i * count To (i + 1) * count - 1
                symlist.Add(symbols.ElementAtOrDefault(x))
            Next
        Next
        If remainder > 0 Then
            Dim symlist As New List(Of String)
            groups.Insert(CInt(fullGroups), symlist)
            Dim x As Int32
            ' The remainder group starts right after the last full group: after 2 groups of 195 it
            ' starts at index 390.
            For x = CInt(fullGroups * count) To symbols.Count - 1
                symlist.Add(symbols.ElementAtOrDefault(x))
            Next
        End If
        Return groups
    End Function

#End Region

#Region "Dividends Data"

    ''' <summary>
    ''' Start load Yahoo Dividends Data request.
    ''' </summary>
    ''' <param name="symbol">The symbol name</param>
    ''' <param name="startDate">The start date.</param>
    ''' <param name="endDate">The end date.</param>
    ''' <remarks></remarks>
    Public Sub StartLoadYahooDividendsData(ByRef symbol As String, ByRef startDate As Date, ByRef endDate As Date)
        _manager.Log.Clear()
        _manager.RequestYahooDividendsData(symbol, startDate, endDate)
    End Sub

#End Region

#Region "ECN"

    ''' <summary>
    ''' Starts Yahoo ECN data request.
    ''' </summary>
    ''' <param name="symbols"></param>
    ''' <param name="interval"></param>
    ''' <remarks>Some times not all ECN symbols are feeded with Data. So there for is a Timer created for checking that
    ''' every X Seconds to request ecn data for some possible new data.</remarks>
    Public Sub StartYahooECNDataLoad(ByRef symbols As IEnumerable(Of String), ByRef interval As Int32)
        Me._ecnSymbols = symbols
        _rtRequestInterval = interval
        ' A round is complete when this many ECN responses have arrived. The target is set once
        ' per Start call, so every tick uses the same one.
        _ecnRequestCount = _ecnSymbols.Count
        _ecnRoundFinished = False
        _manager.Log.Clear()
        If _manager.IsInternetAvailable Then
            _manager.QueueEcnRealTimeRequests(_ecnSymbols)
            KillYahooECNDataLoadTimer()
            If _rtRequestInterval <> 0 Then
                CreateYahooECNDataLoadTimer()
            End If
        Else
            _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
            RaiseEvent OnComputerHasNoInternetConnection()
        End If
    End Sub

    ''' <summary>
    ''' Starts Yahoo SnapShot data request.
    ''' </summary>
    ''' <param name="symbols"></param>
    ''' <param name="interval"></param>
    ''' <remarks>This function creates a Timer that repeats the request after X Seconds.</remarks>
    Public Sub StartYahooSnapShotData(ByRef symbols As IEnumerable(Of String), ByRef interval As Int32)
        Me._snapShotSymbols = symbols
        _rtRequestInterval = interval
        ' A round is complete when this many snapshot responses have arrived. The target is fixed
        ' at Start, as for ECN.
        _snapShotRequestCount = _snapShotSymbols.Count
        _snapShotRoundFinished = False
        _manager.Log.Clear()
        If _manager.IsInternetAvailable Then
            _manager.QueueYahooSnapShotRequests(_snapShotSymbols)
            KillYahooSnapShotDataLoadTimer()
            If _rtRequestInterval <> 0 Then
                CreateYahooSnapShotDataLoadTimer()
            End If
        Else
            _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
            RaiseEvent OnComputerHasNoInternetConnection()
        End If
    End Sub

#End Region

#Region "Pifin"

    ''' <summary>
    ''' Start Pifin Historical Data request.
    ''' </summary>
    ''' <param name="symbol">The symbol name.</param>
    ''' <param name="startDate">The start date.</param>
    ''' <param name="endDate">The end date.</param>
    ''' <remarks></remarks>
    Public Sub StartLoadPifinHistoricalData(ByRef symbol As String, ByRef startDate As Date, ByRef endDate As Date)
        _manager.Log.Clear()
        _manager.RequestPifinHistoricalData(symbol, startDate, endDate)
    End Sub

#End Region

#Region "Snapshot"

    ''' <summary>
    ''' Starts Google snapshot data request.
    ''' </summary>
    ''' <param name="symbol">The Symbol name</param>
    ''' <remarks></remarks>
    Public Sub StartLoadGoogleSnapShotData(ByRef symbol As String)
        _manager.Log.Clear()
        _manager.RequestGoogleSnapShotData(symbol)
    End Sub

#End Region

#Region "Options"

    ''' <summary>
    '''  Starts Yahoo Options data request.
    ''' </summary>
    ''' <param name="symbol">The symbol name</param>
    ''' <remarks>
    ''' First request : Requests all the avaible expire dates.
    ''' Second request : Requests the option data for all the dates.
    ''' </remarks>
    Public Sub StartLoadYahooOptionsData(ByRef symbol As String)
        _manager.Log.Clear()
        _manager.RequestOptionExpirationDates(symbol)
    End Sub

#End Region

#Region "Actualize Data"

    ''' <summary>
    ''' Start load to current date Data.
    ''' </summary>
    ''' <param name="symbols">an Array list off all the selected symbols.</param>
    ''' <param name="interval">The Data Load Interval.</param>
    ''' <remarks></remarks>
    Public Sub StartLoadMsnSnapShotData(ByRef symbols As IEnumerable(Of String), ByRef interval As Int32)
        _msnSymbols = symbols
        _rtRequestInterval = interval
        If _manager.IsInternetAvailable Then
            ' Msn batches hold at most 20 symbols: 45 symbols give groups of 20, 20 and 5, and
            ' _msnRequestCountComplex becomes 3.
            If symbols.Count > 20 Then
                _isComplexMsnSnapShotRequest = True
                _msnSymbolGroups = CreateRequestArrays(symbols, 20)
                _msnRequestCountComplex = _msnSymbolGroups.Count
                _manager.QueueMsnRequests(_msnSymbolGroups)
            Else
                _isComplexMsnSnapShotRequest = False
                _manager.RequestMsnSnapShotData(_msnSymbols)
            End If
            KillMsnSnapShotDataLoadTimer()
            If _rtRequestInterval <> 0 Then
                CreateMsnSnapShotDataLoadTimer()
            End If
        Else
            _manager.Log.AddRecord(Now, String.Empty, Enums.LogEvent.NoConnection)
            RaiseEvent OnComputerHasNoInternetConnection()
        End If
    End Sub

#End Region

#End Region

#Region "Abort Sync Data Extractors"

    ''' <summary>
    ''' Abort all Yahoo Historical Data Requests
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortLoadYahooHistricalData()
        _manager.AbortYahooHistoricalRequest()
    End Sub

    ''' <summary>
    ''' Abort all Google Historical Data Requests
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortLoadGoogleHistoricalData()
        _manager.AbortGoogleHistoricalRequest()
    End Sub

    ''' <summary>
    ''' Abort all Options Data Requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortLoadCBOEOptionsData()
        _manager.AbortCboeOptionRequest()
    End Sub

    ''' <summary>
    ''' Abort all Actual Data Requests.
    ''' </summary>
    ''' <remarks>Auto detects if the Yahoo Realtime data request is normal or complex</remarks>
    Public Sub AbortLoadRealTimeData()
        ' The abort call follows the mode of the last start, because batched requests and a single
        ' request are aborted through different manager calls.
        If _isComplexYahooRealTimeRequest Then
            _manager.AbortYahooRealTimeRequests()
        Else
            _manager.AbortYahooRealTimeRequest()
        End If
        KillYahooRealTimeDataLoadTimer()
    End Sub

    ''' <summary>
    ''' Abort all Dividends Data Requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortLoadYahooDividendsData()
        _manager.AbortYahooDividendsRequest()
    End Sub

    ''' <summary>
    ''' Abort all Yahoo ECN Data Requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortEcnData()
        _manager.AbortEcnRealTimeRequests()
        KillYahooECNDataLoadTimer()
    End Sub

    ''' <summary>
    ''' Abort all Yahoo Snapshot Data Requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortSnapShotData()
        _manager.AbortYahooSnapShotRequests()
        KillYahooSnapShotDataLoadTimer()
    End Sub

    ''' <summary>
    ''' Abort all Pifin Data Requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortPifinHistoricalData()
        _manager.AbortPifinHistoricalRequest()
    End Sub

    ''' <summary>
    ''' Abort all Google SnapShot Data Requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortGoogleSnapShotData()
        _manager.AbortGoogleSnapShotRequest()
    End Sub

    ''' <summary>
    ''' Abort all Yahoo Options Data requests.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AbortYahooOptionsData()
        _manager.AbortOptionRequests()
    End Sub

    ''' <summary>
    ''' Abort all Acutal Msn SnapShot Data Requests.
    ''' </summary>
    ''' <remarks>Auto detects if the request is complex or normal</remarks>
    Public Sub AbortMsnSnapShotData()
        ' Batched and single Msn requests are likewise aborted through different manager calls,
        ' chosen by the mode of the last start.
        If _isComplexMsnSnapShotRequest Then
            _manager.AbortMsnRequests()
        Else
            _manager.AbortMsnSnapShotRequest()
        End If
        KillMsnSnapShotDataLoadTimer()
    End Sub

#End Region

#End Region

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Each loader owns its Manager and subscribes to its events here. RemoveEventHandlers detaches
    ''' them again.
    ''' </summary>
    Public Sub New()
        _manager = New Manager
        AddEventHandlers()
    End Sub

#End Region

End Class
