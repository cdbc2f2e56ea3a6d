' Checks whether a newer release of a product exists and reports the result in an AutoupdateForm
' dialog. RunAutoupdate drives the flow. It reads the installed version string from a value under
' HKEY_CURRENT_USER. It fetches the latest version string as the body of an HTTP GET through the
' nested DownloadVersion class. It then compares the two as dotted major.minor.build numbers. The
' results are kept in CurrentVersion and NewVersion, which IsNewVersionNewer reads, so both must
' be set before it runs; failures are caught and become Nothing or False.
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.IO
Imports System.Net


Public Class AutoUpdate

    ''' <summary>
    ''' Performs one synchronous GET of URL and leaves the whole response body in strReply, or
    ''' Nothing plus the exception message in ErMessage on failure; the caller reads both after
    ''' Extended returns.
    ''' </summary>
    Public Class DownloadVersion

#Region " Declarations "

        Public Property URL As String
        Public Property strReply As String = Nothing
        ''' <summary>
        ''' Request timeout in milliseconds, so 30000 gives 30 seconds before GetResponse throws and
        ''' the catch records the message.
        ''' </summary>
        Public Property Timeout As Integer = 30000
        Public Property ErMessage As String = Nothing

#End Region

#Region " Methods "

        ''' <summary>
        ''' Blocks the calling thread until the body is read or the timeout passes; DoEvents first
        ''' lets the UI process pending messages before that wait.
        ''' </summary>
        Public Sub Extended()
            Application.DoEvents()
            Try
                strReply = Nothing
                Dim MyHttpWebRequest As HttpWebRequest = WebRequest.Create(URL)
                MyHttpWebRequest.Method = "GET"
                MyHttpWebRequest.UserAgent = "Read HTTP"
                MyHttpWebRequest.Timeout = Timeout
                ' Using closes the response also when reading it fails.
                Using MyHttpWebResponse As WebResponse = MyHttpWebRequest.GetResponse()
                    Dim myReader As New StreamReader(MyHttpWebResponse.GetResponseStream())
                    ' Reads the entire body as text; this string is used as the version number
                    ' exactly as received.
                    strReply = myReader.ReadToEnd
                    myReader.Close()
                    MyHttpWebResponse.Close()
                End Using
                MyHttpWebRequest = Nothing
            Catch ex As Exception
                ' ErMessage is what ReadVersionString checks to tell a failed request from a
                ' successful one.
                ErMessage = ex.Message
                strReply = Nothing
            End Try
        End Sub

#End Region

    End Class


    Public Property NameProduct As String
    Public Property HKEYCU As String
    Public Property KeyReestr As String
    Public Property CurrentVersion As String
    Public Property NewVersion As String
    Public Property URLHomeVersion As String
    Public Property URLHomeNews As String
    Public Property URLHomeDownload As String

#Region " Private Methods "

    ''' <summary>
    ''' Returns the value named KeyReestr under the HKEYCU subkey of HKEY_CURRENT_USER, or Nothing
    ''' when the value is empty or absent; a missing subkey makes OpenSubKey return Nothing, and the
    ''' exception on the next line is caught, also giving Nothing.
    ''' </summary>
    Private Function ReadRegistry() As String
        Dim result As String = Nothing
        Try
            Dim hRegKey As RegistryKey = Registry.CurrentUser.OpenSubKey(HKEYCU)
            Dim stringKeyValue As String = hRegKey.GetValue(KeyReestr)
            hRegKey.Close()
            If Not String.IsNullOrEmpty(stringKeyValue) Then
                result = stringKeyValue
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fetches URLHomeVersion with a fresh DownloadVersion and returns its reply, or Nothing
    ''' whenever an error message was recorded.
    ''' </summary>
    Private Function ReadVersionString() As String
        Dim result As String = Nothing
        Try
            Dim d As New DownloadVersion
            Dim Er As String = Nothing
            With d
                .URL = URLHomeVersion
                .Extended()
                Er = .ErMessage
                result = .strReply
            End With
            If Not String.IsNullOrEmpty(Er) Then result = Nothing
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Compares field by field, major first, and returns True only when NewVersion is strictly
    ''' higher; for example 1.4.10 against 1.5.0 passes equal majors and returns True at minor 5
    ''' &gt; 4, while equal versions give False. A string with fewer than three parts, or a
    ''' non-numeric part, throws while indexing or converting, and the catch returns the False still
    ''' held.
    ''' </summary>
    Private Function IsNewVersionNewer() As Boolean
        Dim Result As Boolean = False
        Try
            Dim CurrentMajor As Integer = 0
            Dim CurrentMinor As Integer = 0
            Dim CurrentBuild As Integer = 0
            Dim NewMajor As Integer = 0
            Dim NewMinor As Integer = 0
            Dim NewBuild As Integer = 0
            Dim ar() As String
            If CurrentVersion IsNot Nothing Then
                ' The limit of 3 keeps any further dots inside the third part, so only the first
                ' three fields are separated.
                ar = Split(CurrentVersion, ".", 3)
                CurrentMajor = CLng(ar(0))
                CurrentMinor = CLng(ar(1))
                CurrentBuild = CLng(ar(2))
            End If
            If NewVersion IsNot Nothing Then
                ar = Split(NewVersion, ".", 3)
                NewMajor = CLng(ar(0))
                NewMinor = CLng(ar(1))
                NewBuild = CLng(ar(2))
            End If
            If NewMajor > CurrentMajor Then
                Result = True
            Else
                If NewMajor = CurrentMajor Then
                    If NewMinor > CurrentMinor Then
                        Result = True
                    Else
                        If NewMinor = CurrentMinor Then
                            If NewBuild > CurrentBuild Then
                                Result = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return Result
    End Function

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' With Shown True the dialog is displayed whatever the outcome; with Shown False it opens only
    ''' when automatic checking is on and a strictly newer version was found. CheckBoxAutomatically
    ''' is ByRef so the caller gets back the checkbox state the user left in the dialog.
    ''' </summary>
    Public Sub RunAutoupdate(ByRef CheckBoxAutomatically As Boolean, Optional ByRef Shown As Boolean = False)
        Try
            ' Both lookups run before any branch, so even a silent check with automatic checking
            ' off still reads the registry and makes the network request.
            CurrentVersion = ReadRegistry()
            NewVersion = ReadVersionString()
            ' Created in every branch and disposed at the end even when it is never shown.
            Dim f As New AutoupdateForm
            If Shown Then
                With f
                    .Text = NameProduct & MLString.ml_string(16, " Autoupdate")
                    .CheckBoxAutomatically.Checked = CheckBoxAutomatically
                    .URLHomeDownload = URLHomeDownload
                    .URLHomeNews = URLHomeNews
                    ' Both versions are needed here, because IsNewVersionNewer treats a missing one as
                    ' 0.0.0.
                    If CurrentVersion IsNot Nothing And NewVersion IsNot Nothing Then
                        If IsNewVersionNewer() Then
                            .lblInfo.Text = vbNewLine & MLString.ml_string(17, "New version: ") & NewVersion & _
                                MLString.ml_string(18, " - a new version is ready for download.") & _
                                vbNewLine & vbNewLine & MLString.ml_string(19, "Click Download to open the download page") & _
                                vbNewLine & MLString.ml_string(20, "Click News to see what is new") & _
                                vbNewLine & vbNewLine & MLString.ml_string(21, "Click Cancel to continue")
                            .ButtonDownload.Visible = True
                        Else
                            .lblInfo.Text = vbNewLine & MLString.ml_string(22, "This version: ") & CurrentVersion & _
                                MLString.ml_string(23, ". Download the latest version of the Program is NOT necessary.") & _
                                vbNewLine & vbNewLine & MLString.ml_string(21, "Click Cancel to continue")
                            .ButtonDownload.Visible = False
                        End If
                    Else
                        ' Reached when at least one version is missing; a missing installed
                        ' version is reported before a missing server reply.
                        If CurrentVersion Is Nothing Then
                            .lblInfo.Text = vbNewLine & MLString.ml_string(24, "Unable to get information") & _
                                vbNewLine & MLString.ml_string(25, "Current version: unknown") & _
                                vbNewLine & vbNewLine & MLString.ml_string(19, "Click Download to open the download page") & _
                                vbNewLine & MLString.ml_string(20, "Click News to see what is new") & _
                                vbNewLine & vbNewLine & MLString.ml_string(21, "Click Cancel to continue")
                            .ButtonDownload.Visible = True
                        Else
                            .lblInfo.Text = vbNewLine & MLString.ml_string(26, "Unable to get information from the server") & _
                                vbNewLine & MLString.ml_string(27, "Verify your network connection or try again later.") & _
                                vbNewLine & vbNewLine & MLString.ml_string(19, "Click Download to open the download page") & _
                                vbNewLine & MLString.ml_string(20, "Click News to see what is new") & _
                                vbNewLine & vbNewLine & MLString.ml_string(21, "Click Cancel to continue")
                        End If
                    End If
                    ' Modal, so execution waits here until the user closes the dialog, and only
                    ' then is the checkbox read back.
                    .ShowDialog()
                    CheckBoxAutomatically = .CheckBoxAutomatically.Checked
                End With
            Else
                If CheckBoxAutomatically Then
                    If CurrentVersion IsNot Nothing And NewVersion IsNot Nothing Then
                        If IsNewVersionNewer() Then
                            With f
                                .Text = NameProduct & MLString.ml_string(16, " Autoupdate")
                                .CheckBoxAutomatically.Checked = CheckBoxAutomatically
                                .URLHomeDownload = URLHomeDownload
                                .URLHomeNews = URLHomeNews
                                .lblInfo.Text = vbNewLine & MLString.ml_string(17, "New version: ") & NewVersion & _
                                    MLString.ml_string(18, " - a new version is ready for download.") & _
                                    vbNewLine & vbNewLine & MLString.ml_string(19, "Click Download to open the download page") & _
                                    vbNewLine & MLString.ml_string(20, "Click News to see what is new") & _
                                    vbNewLine & vbNewLine & MLString.ml_string(21, "Click Cancel to continue")
                                .ButtonDownload.Visible = True
                                .ShowDialog()
                                CheckBoxAutomatically = .CheckBoxAutomatically.Checked
                            End With
                        End If
                    End If
                End If
            End If
            ' Disposing the form also removes its handler from the runtime's static language event.
            f.Dispose()
            f = Nothing
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
