Imports System.IO
Imports System.Net
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each case sets up the installed version in the registry and the served version as a file, runs
''' the update check, and reads what its dialog shows.
''' </summary>
Public Class AutoUpdateTests

    Private Shared ReadOnly Home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The folder path mirrors the host and path of URLHomeVersion.
    ''' </summary>
    Private Shared ReadOnly Files As String = Path.Combine(Home, "www.vendor.example", "upload", "files")
    Private Shared ReadOnly Server As WebServer.Server

    Shared Sub New()
        Directory.CreateDirectory(Files)
        Environment.SetEnvironmentVariable("HOME", Home)
        Server = New WebServer.Server(Home)
        ' Requests made through WebRequest go to the local server as a proxy.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Server.Port)
    End Sub

    <Theory>
    <InlineData("Newer", "1.9.0", "1.10.0", "New version: 1.10.0 - a new version is ready for download.", True)>
    <InlineData("Equal", "2.0.1", "2.0.1", "This version: 2.0.1. Download the latest version of the Program is NOT necessary.", False)>
    <InlineData("Unknown", Nothing, "2.0.1", "Current version: unknown", True)>
    <InlineData("Offline", "2.0.1", Nothing, "Unable to get information from the server", True)>
    Public Sub RunAutoupdate_ShowsWhatTheVersionsSay(product As String, installed As String, served As String, expected As String, download As Boolean)
        ' The key is per product, so the cases do not share a stored version.
        Dim key = "Software\BRAREREL\" & product & "\AutoUpdate\"
        ' The Unknown case writes no version value.
        If installed IsNot Nothing Then Registry.CurrentUser.CreateSubKey(key).SetValue("CurrentVersion", installed)
        ' The Offline case serves no version file.
        If served IsNot Nothing Then File.WriteAllText(Path.Combine(Files, product & ".version"), served)
        Dim text As String = Nothing, downloadShown As Boolean
        ' RunAutoupdate blocks until its form closes, so this timer reads the form's label and
        ' Download button, unchecks the automatic box, and closes the form.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If TypeOf f Is AutoupdateForm Then
                        text = f.Controls("lblInfo").Text
                        downloadShown = f.Controls("ButtonDownload").Visible
                        CType(f.Controls("CheckBoxAutomatically"), CheckBox).Checked = False
                        f.Close()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        ' This starts True, and the last assertion expects RunAutoupdate to have cleared it after
        ' the box was unchecked.
        Dim automatically = True
        Dim update As New AutoUpdate With {
            .NameProduct = product,
            .URLHomeVersion = "http://www.vendor.example/upload/files/" & product & ".version",
            .HKEYCU = key,
            .KeyReestr = "CurrentVersion"}
        update.RunAutoupdate(automatically, True)
        timer.Dispose()

        Assert.Contains(expected, text)
        Assert.Equal(download, downloadShown)
        Assert.False(automatically)
    End Sub

End Class
