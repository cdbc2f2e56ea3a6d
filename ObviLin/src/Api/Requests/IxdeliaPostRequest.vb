' Adds POST sending to IxdeliaRequest. InitializeWebRequest builds a form-encoded request to
' GetRequestUrl, starts an asynchronous request-stream call, and blocks until RequestCallback has
' written the CreatePostParameters bytes. The createRequest event ties the two together: the
' callback sets it after writing or failing, and the initializer waits on it before returning.
Imports System.Net
Imports System.IO
Imports System.Threading

Namespace Api.Requests

    Public MustInherit Class IxdeliaPostRequest
        Inherits IxdeliaRequest

        ''' <summary>
        ''' Starts unset. RequestCallback or the WebException handler sets it, and
        ''' InitializeWebRequest waits on it in its Finally block.
        ''' </summary>
        Private ReadOnly createRequest As New ManualResetEvent(False)

        Protected MustOverride Function CreatePostParameters() As Byte()

        Protected Sub New(ByRef manager As Manager)
            MyBase.New(manager)
        End Sub

        Public Overrides Sub InitializeWebRequest()
            Try
                Try
                    Request = DirectCast(WebRequest.Create(GetRequestUrl()), HttpWebRequest)
                    With Request
                        .Method = "POST"
                        .AllowAutoRedirect = True
                        .ContentType = "application/x-www-form-urlencoded"
                        .AllowWriteStreamBuffering = True
                        .Referer = CBOEServer & "/"
                        .UserAgent = GECKO_USER_AGENT_STRING
                        .ProtocolVersion = HttpVersion.Version10
                        .CookieContainer = New CookieContainer
                    End With
                    Dim result = Request.BeginGetRequestStream(AddressOf RequestCallback, Request)
                    ' If the stream is not ready within Manager._requestTimeout, Abort cancels the
                    ' pending call. Its completion then reaches RequestCallback, whose Catch sets
                    ' createRequest.
                    If Not result.AsyncWaitHandle.WaitOne(Manager._requestTimeout, False) Then
                        Request.Abort()
                    End If
                Catch ex As WebException
                    ' Sets the event so the wait in Finally can return after the request failed to
                    ' start.
                    createRequest.Set()
                Catch ex As ProtocolViolationException
                End Try
            Finally
                createRequest.WaitOne()
            End Try
        End Sub

        Private Sub RequestCallback(ByVal result As IAsyncResult)
            Try
                Dim requestStream As Stream = Request.EndGetRequestStream(result)
                Dim postData As Byte() = CreatePostParameters()
                requestStream.Write(postData, 0, postData.Length)
                requestStream.Close()
                createRequest.Set()
            Catch ex As Exception
                If Request IsNot Nothing Then
                    Request.Abort()
                End If
                createRequest.Set()
            End Try
        End Sub

    End Class

End Namespace
