' The status strip as GenericExtensions fills it (user and customer labels, the cloud login
' button), the login kept in Cloud.config, and the menu texts from the resource table.
Imports ISH.PlugInLib
Imports ISH.PlugInLib.Infrastructure

''' <summary>
''' xUnit builds a new instance of this class for each test and disposes it afterwards, so Dispose
''' runs after every test below.
''' </summary>
Public Class StatusCloudTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        ' CurrentUser is shared state set by a cloud login and by constructing GenericExtensions;
        ' clearing it keeps one test's login out of the next test's assertions.
        CloudServices.CloudServices.CurrentUser = Nothing
    End Sub

    Private Shared Sub Text(ByVal key As String, ByVal lang As String, ByVal value As String)
        ' Keys follow "GarlaRen.GenericExtensions.{control type}${control name}" per language; the
        ' values are spliced into the SQL as they stand, so they must not contain a single quote.
        TestEnv.Exec(String.Format("INSERT INTO rkvview.t_resources VALUES ('GarlaRen.GenericExtensions.{0}', '{1}', '{2}')", key, lang, value))
    End Sub

    ''' <summary>Announces a status strip laid out as the host's (user, customer, two more items).</summary>
    Private Shared Function AnnounceStatusStrip() As StatusStrip
        Dim strip As New StatusStrip
        For Each name As String In {"tlblUserInfo", "tlblCustomerInfo", "tlblStatus", "tlblDrawing"}
            ' The names match the host's labels, since the extension looks items up by name.
            strip.Items.Add(New ToolStripLabel("") With {.Name = name})
        Next
        ' The tests assert on the strip right after this call, so the extension fills it during
        ' registration, and StartGenericExtensions must already have run.
        PlugInManager.Instance.RegisterExtensionPoint(ExtensionPoints.RKVView_StatusStrip, strip)
        Return strip
    End Function

    ''' <summary>Clicks the cloud button; the login dialog gets the action and is closed with OK or Cancel.</summary>
    Private Shared Sub Login(ByVal cloudButton As ToolStripItem, ByVal action As Action(Of CloudServices.FLoginDialog), ByVal ok As Boolean)
        ' A Windows Forms timer ticks on the UI thread; it is started before the click because the
        ' click shows a modal dialog and blocks until it closes, while the dialog's message loop
        ' keeps the timer ticking.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dlg As CloudServices.FLoginDialog = Application.OpenForms.OfType(Of CloudServices.FLoginDialog).FirstOrDefault(Function(x) x.Visible)
                                   If dlg Is Nothing Then Return
                                   ' Stopping before the action keeps a later tick from handling
                                   ' the same dialog twice.
                                   timer.Stop()
                                   timer.Dispose()
                                   action(dlg)
                                   If ok Then
                                       ' The OK button is found by its caption; First throws if
                                       ' the dialog has none.
                                       dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                   Else
                                       ' Closing without OK is the cancel path, so nothing from
                                       ' the action is kept.
                                       dlg.Close()
                                   End If
                               End Sub
        timer.Start()
        cloudButton.PerformClick()
    End Sub

    Private Shared ReadOnly Property CloudConfig As String
        Get
            ' AppDataPath points into the test directory that TestEnv.Reset deletes, so each test
            ' starts without a Cloud.config.
            Return IO.Path.Combine(PlugInManager.AppDataPath, "Cloud\Cloud.config")
        End Get
    End Property

    <Fact>
    Public Sub StatusStripShowsUserAndCustomerWithTheirTexts()
        TestEnv.Reset({}, "RKVView.Costumer = Stadtwerke")
        Text("ToolStripLabel$tlblUserInfo", "de-AT", "Benutzer:")
        Text("ToolStripLabel$tlblCustomerInfo", "de-AT", "Kunde:")
        ' The en-GB row must not be used: without a language setting the de-AT texts are expected.
        Text("ToolStripLabel$tlblUserInfo", "en-GB", "User:")
        TestEnv.StartGenericExtensions()
        Dim strip As StatusStrip = AnnounceStatusStrip()

        ' The label joins the resource text, the name of the user from Reset and that user's id 1
        ' in parentheses.
        Assert.Equal("Benutzer: Test Benutzer (1)", strip.Items("tlblUserInfo").Text)
        Assert.Equal("Kunde: Stadtwerke", strip.Items("tlblCustomerInfo").Text)
        ' the cloud button sits before the last two items
        Assert.Equal({"tlblUserInfo", "tlblCustomerInfo", "", "tlblStatus", "tlblDrawing"}, strip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Name))
        ' The unnamed item at index 2 is the cloud login button.
        Assert.IsType(Of ToolStripButton)(strip.Items(2))
    End Sub

    <Fact>
    Public Sub SettingsMenuTextsComeInTheSetLanguage()
        TestEnv.Reset({"VELDALIX_Raumliste_Inventarvergleich:rw"}, "RKVView.Core.Language = en-GB")
        Text("ToolStripMenuItem$mnuSettings", "en-GB", "Settings")
        Text("ToolStripDropDownItem$mnuVELDALIXRaumliste", "en-GB", "Export room list")
        Text("ToolStripDropDownItem$mnuVELDALIXInventarVergl", "en-GB", "Compare inventory")
        ' The de-AT row for the same key checks that the language setting picks the en-GB text.
        Text("ToolStripDropDownItem$mnuVELDALIXRaumliste", "de-AT", "Raumliste exportieren")
        TestEnv.StartGenericExtensions()
        Dim menu As MenuStrip = TestEnv.AnnounceMainMenu()

        ' Single throws on zero or several matches, so this also shows the Settings menu is added
        ' exactly once.
        Dim settings = menu.Items.OfType(Of ToolStripMenuItem).Single(Function(i) i.Text = "Settings")
        Dim entries = settings.DropDownItems.OfType(Of ToolStripMenuItem).Select(Function(i) i.Text).ToArray
        Assert.Contains("Export room list", entries)
        Assert.Contains("Compare inventory", entries)
    End Sub

    <Fact>
    Public Sub CloudLoginIsSavedEncryptedAndRegisteredAtTheNextStart()
        TestEnv.Reset({})
        TestEnv.StartGenericExtensions()
        ' The settings object is kept to check later that a second start does not replace it.
        Dim cef As Object = CefSharp.Cef.Settings
        Assert.EndsWith("CefSharp.BrowserSubprocess.exe", CefSharp.Cef.Settings.BrowserSubprocessPath)
        Dim strip As StatusStrip = AnnounceStatusStrip()
        Login(strip.Items(2), Sub(d)
                                  d.CloudUrl = "https://cloud.example.org"
                                  d.Username = "anna"
                                  d.Passwort = "geheim"
                              End Sub, True)
        Assert.Equal("anna", CloudServices.CloudServices.CurrentUser.UserName)
        ' The user name must not appear in the file, so the login is not stored as plain text.
        Assert.DoesNotContain("anna", IO.File.ReadAllText(CloudConfig))
        ' the fixed password and salt in the code do not open the file
        Dim fixedKey = Function(n As String) CStr(GetType(GarlaRen.GenericExtensions).GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
        Assert.Equal("", ISH.Crypto.AESCrypto.DecryptByPassword(IO.File.ReadAllText(CloudConfig), fixedKey("CryptoPwd"), fixedKey("CryptoSalt")))

        ' the dialog comes preset with the current login; Cancel changes nothing
        Dim preset As String = Nothing
        ' Cancel path: the dialog's preset values are captured and a changed user name is
        ' discarded.
        Login(strip.Items(2), Sub(d)
                                  preset = d.CloudUrl & " " & d.Username
                                  d.Username = "otto"
                              End Sub, False)
        Assert.Equal("https://cloud.example.org anna", preset)

        CloudServices.CloudServices.CurrentUser = Nothing
        ' Constructing the extension alone reads Cloud.config and sets CurrentUser again, without
        ' a plug-in manager.
        Dim restarted As New GarlaRen.GenericExtensions
        Dim user As CloudServices.CloudUser = CloudServices.CloudServices.CurrentUser
        Assert.Equal({"https://cloud.example.org", "anna", "geheim"}, {user.URL, user.UserName, user.Password})
        ' CefSharp is set up only once per process
        Assert.Same(cef, CefSharp.Cef.Settings)
    End Sub

    <Fact>
    Public Sub PlainTextCloudConfigIsReadAsItStands()
        TestEnv.Reset({})
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(CloudConfig))
        ' Unencrypted form: URL, user and password separated by semicolons.
        IO.File.WriteAllText(CloudConfig, "https://plain.example.org;bert;pw")
        TestEnv.StartGenericExtensions()
        Dim user As CloudServices.CloudUser = CloudServices.CloudServices.CurrentUser
        Assert.Equal({"https://plain.example.org", "bert", "pw"}, {user.URL, user.UserName, user.Password})
    End Sub
End Class
