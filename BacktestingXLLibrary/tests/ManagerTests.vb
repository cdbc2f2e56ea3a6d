Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports BacktestingXLLibrary
Imports Microsoft.Win32
Imports Xunit

''' <summary>Settings, registration (also from the report's licence gate) and update, as the add-in runs them.</summary>
Public Class ManagerTests

    ''' <summary>The library's My.Settings, read again from its file (what the next start sees).</summary>
    Private Shared Function SavedSettings() As ApplicationSettingsBase
        ' The settings class is Friend, so it is reached by reflection through its shared Default
        ' property; Reload rereads the saved file and drops unsaved in-memory values, so asserts
        ' see only what was written, as the next start would.
        Dim settings = CType(GetType(SettingsForm).Assembly.GetType("BacktestingXLLibrary.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings.Reload()
        Return settings
    End Function

    ''' <summary>
    ''' Pumps the message loop every 20 ms until done returns true or about 10 seconds pass; on
    ''' timeout it just returns, and the caller's later asserts fail instead.
    ''' </summary>
    Private Shared Sub Pump(done As Func(Of Boolean))
        Dim until = Now.AddSeconds(10)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>RunSettings, then the message loop until the (non-modal) dialog has loaded its fields.</summary>
    Private Shared Function OpenSettings() As SettingsForm
        TestHost.NewExcel()
        ' RunSettings returns while the dialog is still open, so the loop below has to pump
        ' messages before the form and its fields exist.
        Call New BacktestingXLManager().RunSettings()
        Dim f As SettingsForm = Nothing
        ' A found form is not enough: the wait goes on until TextBoxDate holds text, which shows
        ' the saved values have been loaded into the fields.
        Pump(Function()
                 f = Application.OpenForms.OfType(Of SettingsForm)().FirstOrDefault()
                 Return f IsNot Nothing AndAlso Field(Of TextBox)(f, "TextBoxDate").Text <> ""
             End Function)
        Return f
    End Function

    Private Shared Function Field(Of T As Control)(f As Form, name As String) As T
        ' Find searches nested containers, such as tab pages; an unknown name throws on index 0,
        ' and a control of another type fails the cast.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>When Mono's message box opens, keeps its text in seen and presses the button answer.</summary>
    Private Shared Sub WhenAsked(answer As String, seen As List(Of String))
        ' A Windows Forms timer ticks on the UI thread, so it still fires while a modal message
        ' box runs its own loop; it must be started before the call that shows the box, because
        ' that call blocks.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
                If box Is Nothing Then Return
                ' Disposing on the first visible box means each call answers exactly one message.
                timer.Dispose()
                ' The text is read from the box's private msgbox_text field, and First throws if
                ' no button carries the answer's text.
                seen.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.Controls.OfType(Of Button)().First(Function(b) b.Text = answer).PerformClick()
            End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub Settings_SavedValuesComeBackAndRestoreDefaultsRestores()
        Dim f = OpenSettings()
        Field(Of TextBox)(f, "TextBoxDate").Text = "Datum"
        Field(Of NumericUpDown)(f, "NumericUpDownZoom").Value = 120
        Field(Of CheckBox)(f, "CheckBoxOneDayDelay").Checked = False
        Field(Of CheckBox)(f, "CheckBoxDoNotLimitLongPositions").Checked = False
        Field(Of NumericUpDown)(f, "NumericUpDownDoNotLimitLongPositions").Value = 50
        Field(Of CheckBox)(f, "CheckBoxDoNotLimitShortPositions").Checked = False
        Field(Of NumericUpDown)(f, "NumericUpDownDoNotLimitShortPositions").Value = 7
        Field(Of Button)(f, "ButtonSave").PerformClick()
        Assert.True(f.IsDisposed)
        ' The reload discards the values still held in memory, so the second dialog can show only
        ' what Save wrote to the file.
        SavedSettings()

        f = OpenSettings()
        Assert.Equal("Datum", Field(Of TextBox)(f, "TextBoxDate").Text)
        Assert.Equal(120D, Field(Of NumericUpDown)(f, "NumericUpDownZoom").Value)
        Assert.False(Field(Of CheckBox)(f, "CheckBoxOneDayDelay").Checked)
        Assert.Equal({50D, 7D}, {Field(Of NumericUpDown)(f, "NumericUpDownDoNotLimitLongPositions").Value, Field(Of NumericUpDown)(f, "NumericUpDownDoNotLimitShortPositions").Value})

        Dim asked As New List(Of String)
        WhenAsked("Yes", asked)
        Dim restore = Field(Of Button)(f, "btnRestoreDefaultSettings")
        ' The restore button sits on a tab page; selecting that page makes it visible, since
        ' PerformClick acts only on a control that can be selected.
        Field(Of TabControl)(f, "TabControl1").SelectedTab = CType(restore.Parent, TabPage)
        restore.PerformClick()
        ' Exactly one confirmation is expected; answering Yes resets the fields to their defaults:
        ' Date, zoom 80, delay checked.
        Assert.Single(asked)
        Assert.Equal("Date", Field(Of TextBox)(f, "TextBoxDate").Text)
        Assert.Equal(80D, Field(Of NumericUpDown)(f, "NumericUpDownZoom").Value)
        Assert.True(Field(Of CheckBox)(f, "CheckBoxOneDayDelay").Checked)
        Field(Of Button)(f, "ButtonCancel").PerformClick()
        ' Cancel is pressed, yet the file holds the default header, so restoring defaults writes
        ' them out without Save.
        Assert.Equal("Date", SavedSettings()("HeadersDate"))
    End Sub

    <Fact>
    Public Sub Settings_EmptyHeaderOrCapitalBlocksSaveWithItsError()
        Dim f = OpenSettings()
        Dim saved = Field(Of TextBox)(f, "TextBoxClose").Text
        Field(Of TextBox)(f, "TextBoxClose").Text = ""
        ' Starting on the first tab shows that a failed save switches to the tab holding the
        ' faulty field, TabPage4 for the Close header.
        Field(Of TabControl)(f, "TabControl1").SelectedIndex = 0
        Field(Of Button)(f, "ButtonSave").PerformClick()

        Assert.False(f.IsDisposed)
        ' The ErrorProvider is a non-public property, read by reflection so the per-control error
        ' text can be compared.
        Dim errors = CType(GetType(SettingsForm).GetProperty("ErrorProvider", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ErrorProvider)
        Assert.Equal("'""Close"" column header:' field is mandatory ", errors.GetError(Field(Of TextBox)(f, "TextBoxClose")))
        Assert.Equal("TabPage4", Field(Of TabControl)(f, "TabControl1").SelectedTab.Name)

        ' Commissions must be a number as well; the error shows on the first tab.
        Field(Of TextBox)(f, "TextBoxClose").Text = saved
        Field(Of TextBox)(f, "TextBoxCommissions").Text = ""
        Field(Of Button)(f, "ButtonSave").PerformClick()
        Assert.False(f.IsDisposed)
        Assert.Equal("'Commissions' field is mandatory ", errors.GetError(Field(Of TextBox)(f, "TextBoxCommissions")))
        Assert.Equal("TabPage1", Field(Of TabControl)(f, "TabControl1").SelectedTab.Name)
        Field(Of Button)(f, "ButtonCancel").PerformClick()
        ' Both saves were refused and the form was cancelled, so the file must still hold the
        ' original Close header.
        Assert.Equal(saved, SavedSettings()("HeadersClose"))
    End Sub

    <Fact>
    Public Sub RunRegistration_EntryFormRefuses()
        TestHost.NewExcel()
        Dim asked As New List(Of String)
        TestHost.WhenOpen(Of RegistrationForm.RegistrationForm)(
            Sub(r)
                For Each box In r.Fields
                    box.Text = "x"
                Next
                ' The refusal comes as a modal box during the register click, so the answer is
                ' queued first; closing the form afterwards lets RunRegistration return.
                WhenAsked("OK", asked)
                r.ButtonRegister.PerformClick()
                r.Close()
            End Sub)
        Call New BacktestingXLManager().RunRegistration()
        Assert.Equal({"Sorry, your registration information is not valid!"}, asked)
    End Sub

    <Fact>
    Public Sub RunDetailedReport_ExpiredLicenceOpensRegistrationInstead()
        TestHost.NewExcel()
        Dim asked As New List(Of String), registration = False
        ' The expiry message is answered before the run, because it is shown before the
        ' registration form opens.
        WhenAsked("OK", asked)
        TestHost.WhenOpen(Of RegistrationForm.RegistrationForm)(
            Sub(r)
                registration = True
                r.Close()
            End Sub)
        Call New BacktestingXLManager().RunDetailedReport()
        Assert.Equal({"Your trial period is expired! Please, register your copy product."}, asked)
        Assert.True(registration)
        ' The licence gate must stop the report dialog from opening at all.
        Assert.Empty(Application.OpenForms.OfType(Of CreateDetailedReportForm)())
    End Sub

    <Fact>
    Public Sub RunAutoupdate_ShowsTheProductsUpdateAndWritesTheCheckboxBack()
        TestHost.NewExcel()
        ' The fake site mirrors a host and path under Home/www; the product's version file there
        ' says 2.0.0, newer than the 1.0.0 stored in the registry.
        Dim files = Path.Combine(TestHost.Home, "www", "www.vendor.example", "upload", "files")
        Directory.CreateDirectory(files)
        File.WriteAllText(Path.Combine(files, "TestProduct.version"), "2.0.0")
        Registry.CurrentUser.CreateSubKey("Software\BRAREREL\TestProduct\AutoUpdate\").SetValue("CurrentVersion", "1.0.0")
        Dim server As New WebServer.Server(Path.Combine(TestHost.Home, "www"))
        ' Pointing the default proxy at the local server sends each web request to it, so the
        ' update check reads the file written above.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", server.Port)
        Dim automatically = CBool(SavedSettings()("CheckBoxAutomatically"))
        Dim info As String = Nothing
        TestHost.WhenOpen(Of AboutLibrary.AutoupdateForm)(
            Sub(f)
                info = f.Text & ": " & f.Controls("lblInfo").Text
                ' The checkbox is flipped, so the final assert can tell that closing the form
                ' saved the new value.
                CType(f.Controls("CheckBoxAutomatically"), CheckBox).Checked = Not automatically
                f.Close()
            End Sub)
        Try
            Call New BacktestingXLManager().RunAutoupdate(True)
        Finally
            ' Later jobs check for updates too; they must not find this newer version.
            server.Stop()
            File.Delete(Path.Combine(files, "TestProduct.version"))
        End Try
        Assert.StartsWith("TestProduct Autoupdate: " & vbNewLine & "New version: 2.0.0", info)
        Assert.Equal(Not automatically, SavedSettings()("CheckBoxAutomatically"))
    End Sub

End Class
