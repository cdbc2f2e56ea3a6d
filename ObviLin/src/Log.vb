' Keeps an in-memory list of LogInfo records that AddRecord grows and Clear empties. It hands out
' shallow copies or single matches under one lock, so readers do not see the list while it is
' changing.
Imports ObviLin.Enums.LogEvent
Imports ObviLin.Enums
''' <summary>
''' Collects Ixdelia activity information in a thread safe manner.
''' </summary>
Public Class Log

    ''' <summary>
    ''' AddRecord, Clear, both copy methods and the lookup lock on this list's SyncRoot.
    ''' </summary>
    Private ReadOnly _logQueue As New ArrayList

    Friend Sub AddRecord(ByRef recordDate As DateTime, ByRef tickerName As String, ByRef logEvent As Enums.LogEvent)
        SyncLock _logQueue.SyncRoot
            _logQueue.Add(New LogInfo(recordDate, tickerName, logEvent))
        End SyncLock
    End Sub

    Friend Sub Clear()
        SyncLock _logQueue.SyncRoot
            _logQueue.Clear()
        End SyncLock
    End Sub

    Public Function GetLogQueueArray() As Object()

        Dim queueCopy As ArrayList

        SyncLock _logQueue.SyncRoot
            ' Clone makes a shallow copy, so the array shares the LogInfo objects, whose fields
            ' are read-only after construction.
            queueCopy = _logQueue.Clone()
            Return queueCopy.ToArray()
        End SyncLock

    End Function

    Public Function GetLogQueue() As ArrayList

        SyncLock _logQueue.SyncRoot
            Return _logQueue.Clone()
        End SyncLock

    End Function


    ''' <summary>
    ''' Scans in insertion order and returns the first record that matches both the ticker and the
    ''' event, or Nothing; returning from inside SyncLock still releases the lock.
    ''' </summary>
    Public Function GetRecordByTickerNameAndErrorCode(ByRef ticker As String, ByRef statusCode As LogEvent) As LogInfo

        SyncLock _logQueue.SyncRoot
            For Each lInfo As LogInfo In _logQueue

                If lInfo.TickerName = ticker And lInfo.LogEvent = statusCode Then
                    Return lInfo
                End If

            Next
        End SyncLock

        Return Nothing
    End Function

End Class
