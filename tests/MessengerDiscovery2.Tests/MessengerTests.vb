Imports System.Windows.Forms
Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>The messenger side through the relay: presence, conversations, messages, own status, blocking.</summary>
<Collection("Messenger")>
Public Class MessengerTests
    ''' <summary>
    ''' client is the messenger client's end of the relay and server the messenger server's end.
    ''' Each Open fills both through Relay and replaces the previous pair.
    ''' </summary>
    Private client As TcpClient, server As TcpClient
    ''' <summary>
    ''' fromServer reads what the relay passes on to the client, and fromClient reads what it passes
    ''' on to the server. Each name says which side wrote the original line.
    ''' </summary>
    Private fromServer As MDStreamReader, fromClient As MDStreamReader
    Private connection As WLMConnection

    ''' <summary>A relay with defaults for the user's settings, speaking MSNP15 (so events are allowed).</summary>
    Private Sub Open(Optional ByVal version As String = "MSNP15")
        UiMain()
        OnUi(Sub()
                 Dim s As New CurrentUserSettings
                 ' The event log is emptied first, so Rows() holds only this test's events.
                 frmEventLog.Instance.lstEvents.Items.Clear()
             End Sub)
        ' Rows about the user's own changes carry this address, as in the rename row of the idle
        ' test.
        CurrentUser.Email = "alice@example.com"
        connection = Relay(client, server)
        fromServer = New MDStreamReader(client.GetStream())
        fromClient = New MDStreamReader(server.GetStream())
        Send(server, "VER 1 " & version & " CVR0" & vbCrLf)
        ' The server's VER line is read through, so later ReadUntil calls start after the
        ' handshake.
        ReadUntil(fromServer, "VER")
    End Sub

    <Fact>
    Public Sub RelayRewritesXfrAndRngToTheDiscoveryPortAndKeepsTheRealAddress()
        Open()
        ' Any switchboard address passed to the client is expected to be replaced with this local
        ' endpoint.
        Dim local As String = "127.0.0.1:" & MessengerDiscovery2Core.SharedValues.DiscoveryPort
        Send(server, "XFR 5 SB 10.1.2.3:1870 CKI 17.2" & vbCrLf)
        Assert.Equal("XFR 5 SB " & local & " CKI 17.2", ReadUntil(fromServer, "XFR"))
        Assert.Equal("10.1.2.3", MDMain.Instance.CacheIP)
        Assert.Equal(1870, MDMain.Instance.CachePort)
        Send(server, "RNG 9 10.4.5.6:1871 CKI 1.2 bob@example.com Bob U messenger.msn.com" & vbCrLf)
        Assert.Equal("RNG 9 " & local & " CKI 1.2 bob@example.com Bob U messenger.msn.com", ReadUntil(fromServer, "RNG"))
        ' RNG is rewritten the same way and overwrites the cached port: 1870 becomes 1871.
        Assert.Equal(1871, MDMain.Instance.CachePort)
        ' Other redirects and payloads pass unchanged both ways.
        Send(server, "XFR 6 XX 10.1.2.3:1870" & vbCrLf)
        ' An XFR whose type is not SB keeps its real address.
        Assert.Equal("XFR 6 XX 10.1.2.3:1870", ReadUntil(fromServer, "XFR"))
        SendPayload(client, "UUX 7", "<Data><PSM>é</PSM></Data>")
        ' é takes two bytes, so the 25-character body is announced as 26. ReadUntil reads exactly
        ' those 26 bytes after the UUX line.
        Assert.Equal("UUX 7 " & Encoding.UTF8.GetByteCount("<Data><PSM>é</PSM></Data>") & vbCrLf & "<Data><PSM>é</PSM></Data>", ReadUntil(fromClient, "UUX"))
    End Sub

    ''' <summary>A redirect holds for the connection it announces; the next sign-in goes to the server in the settings.</summary>
    <Fact>
    Public Sub ARedirectHoldsForOneConnection()
        Dim m As MDMain = Main()
        ' The redirect listener takes any free port. The server listener sits on the ServerPort
        ' from the app settings, which the second connection must reach.
        Dim redirect As New TcpListener(IPAddress.Loopback, 0), server As New TcpListener(IPAddress.Loopback, CInt(ConfigurationManager.AppSettings("ServerPort")))
        redirect.Start()
        server.Start()
        Dim discovery As New TcpListener(IPAddress.Loopback, 0)
        discovery.Start()
        ' MDMain's private Listener is swapped through reflection for one on a free port, so no
        ' fixed discovery port is needed.
        GetType(MDMain).GetField("Listener", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m, discovery)
        ' The private AcceptClients loop runs on a background thread, so it neither blocks the
        ' test nor keeps the process alive.
        Dim accept As New Threading.Thread(Sub() GetType(MDMain).GetMethod("AcceptClients", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m, Nothing))
        accept.IsBackground = True
        accept.Start()
        ' Filling the cache, as a relayed XFR or RNG would, points the next connection at the
        ' redirect.
        m.CacheIP = "127.0.0.1"
        m.CachePort = CType(redirect.LocalEndpoint, IPEndPoint).Port
        Dim port As Integer = CType(discovery.LocalEndpoint, IPEndPoint).Port
        Dim switchboard As New TcpClient("127.0.0.1", port)
        Assert.True(redirect.AcceptTcpClientAsync().Wait(5000))
        Dim signIn As New TcpClient("127.0.0.1", port)
        ' The cache is spent by the first connection, so the second goes to the configured server.
        Assert.True(server.AcceptTcpClientAsync().Wait(5000))
    End Sub

    <Fact>
    Public Sub SignInLoadsTheUsersSettingsAndSignOutSavesThemAndClearsTheLog()
        UiMain()
        ' A fresh address per run gives a settings folder no earlier run wrote, and the Finally
        ' removes it again.
        CurrentUser.Email = "si-" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
        Dim m As MDMain = MDMain.Instance
        Try
            OnUi(Sub() MessengerEvents.RaiseSignIn())
            Assert.True(m.Online)
            Assert.Equal("MessengerDiscovery 2 - " & CurrentUser.Email, m.TrayMenu.Text)
            Assert.Contains(CurrentUser.Email & ": Signed in", Rows())
            ' SignOutClear makes the next sign-out empty the log. The SignInOffline value is saved
            ' with the settings at that sign-out.
            CurrentUser.Settings.SignOutClear = True
            CurrentUser.Settings.SignInOffline = 2
            MessengerEvents.RaiseSignOut()
            Assert.False(m.Online)
            Assert.Empty(Rows())
            Assert.True(IO.File.Exists(UserSettings.Path))
            ' The saved choice to appear offline after sign-in is read back at the next sign-in.
            MessengerEvents.RaiseSignIn()
            Assert.Equal(5, m.SignInOfflineInterval)
            CurrentUser.Settings.SignInOffline = 1
            CurrentUser.Settings.MDToday = False
            MessengerEvents.RaiseSignOut()
            ' Sign-out sets the interval back to 0.
            Assert.Equal(0, m.SignInOfflineInterval)
            ' The minutes count from the sign-in (here a "minute" of 2 s), not from the program's start.
            OnUi(Sub()
                     ' The timer is restarted at 0 s, so if the count ran from this start, its
                     ' tick at 2 s would fall before the first check below.
                     m.tmrSignInOffline.Interval = 2000
                     m.tmrSignInOffline.Stop()
                     m.tmrSignInOffline.Start()
                 End Sub)
            Threading.Thread.Sleep(1500)
            MessengerEvents.RaiseSignIn()
            ' The Today window is locked on: a stored False does not keep it away.
            Assert.True(OnUi(Function() m.MDTodayWindow.Visible))
            ' Timeline: restart at 0 s, sign-in at 1.5 s, check at 2.5 s. The value must still be
            ' 1, so the tick at 2 s did not count.
            Threading.Thread.Sleep(1000)
            Assert.Equal(1, m.SignInOfflineInterval)
            Threading.Thread.Sleep(1500)
            ' At 4 s the first tick 2 s after the sign-in, at 3.5 s, has brought the interval to
            ' 0.
            Assert.Equal(0, m.SignInOfflineInterval)
            MessengerEvents.RaiseSignOut()
        Finally
            ' Backslashes become slashes so GetDirectoryName finds the user's folder when the path
            ' is separated with /. The whole folder is deleted.
            IO.Directory.Delete(IO.Path.GetDirectoryName(UserSettings.Path.Replace("\", "/")), True)
        End Try
    End Sub

    <Fact>
    Public Sub ContactPresenceIsLogged()
        Open()
        ' The expected rows hold nothing for carol, so presence arriving in an ILN is not logged.
        Send(server, "ILN 8 NLN carol@example.com 1 Carol 0 0" & vbCrLf)
        Send(server, "NLN NLN bob@example.com 1 Bob 0 0" & vbCrLf)
        Send(server, "NLN BSY bob@example.com 1 Bob 0 0" & vbCrLf)
        ' Same status with a new name gives only a rename row.
        Send(server, "NLN BSY bob@example.com 1 Bobby 0 0" & vbCrLf)
        ' The first personal message sets the value without a row; only the change to two is
        ' logged.
        SendPayload(server, "UBX bob@example.com 1", "<Data><PSM>one</PSM><CurrentMedia></CurrentMedia></Data>")
        SendPayload(server, "UBX bob@example.com 1", "<Data><PSM>two</PSM><CurrentMedia></CurrentMedia></Data>")
        ' With the text unchanged, the format field {0} - {1} is filled from the fields after it,
        ' giving Song - Artist. The last payload adds {2} for the album.
        SendPayload(server, "UBX bob@example.com 1", "<Data><PSM>two</PSM><CurrentMedia>P\0Music\01\0{0} - {1}\0Song\0Artist\0</CurrentMedia></Data>")
        SendPayload(server, "UBX bob@example.com 1", "<Data><PSM>two</PSM><CurrentMedia>P\0Music\01\0{0} - {1}\0Tune\0Other\0</CurrentMedia></Data>")
        SendPayload(server, "UBX bob@example.com 1", "<Data><PSM>two</PSM><CurrentMedia>P\0Music\01\0{0} - {1} ({2})\0Tune\0Other\0Album\0</CurrentMedia></Data>")
        Send(server, "FLN bob@example.com" & vbCrLf)
        ' A second FLN for a contact already offline adds no row, so the list ends with a single
        ' Signed out.
        Send(server, "FLN bob@example.com" & vbCrLf)
        ' Waiting for both FLN lines at the client means every earlier line was handled before the
        ' rows are read.
        ReadUntil(fromServer, "FLN") : ReadUntil(fromServer, "FLN")
        Assert.Equal({"bob@example.com: Signed in as Available", "bob@example.com: Was Available, is now Busy", "bob@example.com: Is now called ""Bobby""",
                      "bob@example.com: Changed thier personal message to: ""two""", "bob@example.com: Is now listening to ""Song - Artist""", "bob@example.com: Is now listening to ""Tune - Other""", "bob@example.com: Is now listening to ""Tune - Other (Album)""", "bob@example.com: Signed out"}, Rows())
    End Sub

    <Fact>
    Public Sub ConversationsOpenCloseAndTimeOutWithTheirOwnTexts()
        Open()
        ' Erin is online, so her ring is an ordinary open. Dave announced no presence, so his ring
        ' is logged as possibly appearing offline.
        Send(server, "NLN NLN erin@example.com 1 Erin 0 0" & vbCrLf)
        Send(server, "RNG 1 10.0.0.1:1863 CKI 1.1 erin@example.com Erin U x" & vbCrLf)
        Send(server, "RNG 2 10.0.0.1:1863 CKI 1.1 dave@example.com Dave U x" & vbCrLf)
        ' A BYE with a trailing 1 is logged as a timeout; one without it is logged as a plain
        ' close.
        Send(server, "BYE erin@example.com 1" & vbCrLf)
        Send(server, "BYE dave@example.com" & vbCrLf)
        ReadUntil(fromServer, "BYE dave")
        Assert.Equal({"erin@example.com: Signed in as Available", "erin@example.com: A conversation connection has opened", "dave@example.com: Is possibly appearing offline",
                      "erin@example.com: Conversation connection timed out", "dave@example.com: Conversation connection closed"}, Rows())
    End Sub

    <Fact>
    Public Sub ReceivedMessagesLoseTheirFormatAndFloodsAreDropped()
        Open()
        CurrentUser.Settings.MessageFlood = True
        CurrentUser.Settings.RemoveReceiveFormat = True
        CurrentUser.Settings.RAContactMessages = True
        ' The count is read first because the contact may already exist from earlier tests that
        ' share the statics.
        Dim frank As Contact = ContactHandler.Find("frank@example.com", True)
        Dim count As Integer = frank.ReceivedMessageCount
        Dim received As Integer = 0
        ' This counts MessageReceived raises, to show that a dropped message is still reported.
        Dim h As New MessengerEvents.MessageReceivedEventHandler(Sub(c, m) received += 1)
        AddHandler MessengerEvents.MessageReceived, h
        Try
            SendPayload(server, "MSG frank@example.com Frank", TextMessage("one"))
            SendPayload(server, "MSG frank@example.com Frank", TextMessage("two"))
            Send(server, "OUT" & vbCrLf)
            Dim first As String = ReadUntil(fromServer, "MSG")
            ' The format header lost its effect and colour: EF=B; CO=ff became EF=; CO=0.
            Assert.Contains("EF=; CO=0;", first)
            Assert.Contains("RL=1", first)
            Assert.EndsWith(vbCrLf & vbCrLf & "one", first)
            ' An empty prefix makes ReadUntil return the very next line. OUT arriving right after
            ' the first MSG proves the second MSG was dropped.
            Assert.Equal("OUT", ReadUntil(fromServer, "")) ' the second came too soon after the first
            ' Both messages count for the contact and raise the event, though only one reached the
            ' client.
            Assert.Equal(count + 2, frank.ReceivedMessageCount)
            Assert.Equal(2, received)
        Finally
            RemoveHandler MessengerEvents.MessageReceived, h
        End Try
    End Sub

    <Fact>
    Public Sub OwnIdleIsUndoneWithNoIdleAndNameChangesShiftTheHistory()
        Open()
        ' MDMain is shared by every test, so Online is True only inside this block and the Finally
        ' resets it.
        MDMain.Instance.Online = True
        Try
            CurrentUser.Settings.NoIdle = True
            ' With no name known, the first MFN below only sets the name.
            CurrentUser.FriendlyName = Nothing
            CurrentUser.StatusCode = "NLN"
            ' Three lines arrive in one write: the IDL must be removed while the lines around it
            ' pass.
            Send(client, "CHG 1 NLN 0 0" & vbCrLf & "CHG 2 IDL 0 0" & vbCrLf & "PNG" & vbCrLf)
            Assert.Equal("CHG 1 NLN 0 0", ReadUntil(fromClient, "CHG"))
            ' The line after CHG 1 is the PNG, so CHG 2 IDL never reached the server and the
            ' status stays NLN.
            Assert.Equal("PNG", ReadUntil(fromClient, ""))
            Assert.Equal("NLN", CurrentUser.StatusCode)
            ' Trace: LastNN is Old. PRP 3 sets the name from nothing without shifting the history.
            ' PRP 4 renames Alice to Alice W (%20 decoded), so LastNN becomes Alice W, LastNN2
            ' keeps Old, and only one row is logged.
            MessengerDiscovery2Core.Settings.values.LastNN = "Old"
            Send(client, "PRP 3 MFN Alice" & vbCrLf & "PRP 4 MFN Alice%20W" & vbCrLf)
            ReadUntil(fromClient, "PRP 4")
            Assert.Equal("Alice W", MessengerDiscovery2Core.Settings.values.LastNN)
            Assert.Equal("Old", MessengerDiscovery2Core.Settings.values.LastNN2)
            Assert.Equal({"alice@example.com: Is now called ""Alice W"""}, Rows())
        Finally
            MDMain.Instance.Online = False
        End Try
        ' ShowAsMobile marks the client id on MSNP18.
        Open("MSNP18")
        CurrentUser.Settings.ShowAsMobile = True
        ' With ShowAsMobile the client id 48 is sent on as 49.
        Send(client, "CHG 5 NLN 48:0 0" & vbCrLf)
        Assert.Equal("CHG 5 NLN 49:0 0", ReadUntil(fromClient, "CHG"))
        ' A going idle that NoIdle undoes stays undone with ShowAsMobile.
        CurrentUser.Settings.NoIdle = True
        MDMain.Instance.Online = True
        Try
            Send(client, "CHG 6 IDL 48:0 0" & vbCrLf & "PNG" & vbCrLf)
            ' The IDL is still dropped: the next line the server gets is the PNG.
            Assert.Equal("PNG", ReadUntil(fromClient, ""))
        Finally
            MDMain.Instance.Online = False
        End Try
    End Sub

    <Fact>
    Public Sub BlockingInTheClientIsLoggedAndTheUnblockTimeUnblocks()
        Open()
        CurrentUser.Settings.AutoUnblock = False
        ' Removing an address and then adding it with l=4 is logged as a block.
        SendPayload(client, "RML 1", "<ml l=""1""><d n=""example.com""><c n=""gina"" l=""2"" t=""1"" /></d></ml>")
        SendPayload(client, "ADL 2", "<ml l=""1""><d n=""example.com""><c n=""gina"" l=""4"" t=""1"" /></d></ml>")
        ' An ADL to the block list of an address not just removed is no block.
        SendPayload(client, "ADL 3", "<ml l=""1""><d n=""example.com""><c n=""hank"" l=""4"" t=""1"" /></d></ml>")
        ' Reading through ADL 3 makes sure all three lines were handled before the rows are read.
        ReadUntil(fromClient, "ADL 3")
        Assert.Equal({"gina@example.com: was blocked"}, Rows())

        ' The bridge is opened before the tick, so the BLOCK line sent to the messenger client can
        ' be read.
        OpenBridge()
        Dim gina As Contact = ContactHandler.Find("gina@example.com", True)
        ' The private tick handler is invoked directly on the UI thread instead of waiting for the
        ' timer.
        Dim tick As Reflection.MethodInfo = GetType(MDMain).GetMethod("tmrAutoUnblock_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        MDMain.Instance.Online = True
        Try
            CurrentUser.Settings.AutoUnblockList.Add(gina.Email)
            ' An unblock time one minute ahead leaves the address in the list.
            gina.UnblockDateTime = Now.AddMinutes(1)
            OnUi(Sub() tick.Invoke(MDMain.Instance, {Nothing, EventArgs.Empty}))
            Assert.Contains(gina.Email, CurrentUser.Settings.AutoUnblockList)
            ' One second in the past the unblock is due: the tick removes the address and sends a
            ' line over the bridge.
            gina.UnblockDateTime = Now.AddSeconds(-1)
            OnUi(Sub() tick.Invoke(MDMain.Instance, {Nothing, EventArgs.Empty}))
            Assert.Empty(CurrentUser.Settings.AutoUnblockList)
            Dim line As String
            Do
                ' Other bridge lines are skipped until the BLOCK line arrives.
                line = BridgeLine()
            Loop Until line.StartsWith("BLOCK")
            Assert.Equal("BLOCK gina@example.com 0", line)
        Finally
            MDMain.Instance.Online = False
        End Try
    End Sub

    <Fact>
    Public Sub ParseEmailDropsTheNetworkPrefixAndTheEndpoint()
        ' The 1: prefix and the ;{...} endpoint are dropped; a bare address comes back as it is.
        Assert.Equal("bob@example.com", Helpers.ParseEmail("1:bob@example.com;{0f1e}"))
        Assert.Equal("bob@example.com", Helpers.ParseEmail("bob@example.com"))
    End Sub

    <Fact>
    Public Sub NotifyCommandCopiesStatusNameAndPersonalMessage()
        UiMain()
        Dim payload As String = "Routing: 1.0" & vbCrLf & "From: ivy@example.com" & vbCrLf & vbCrLf & "Reliability: 1.0" & vbCrLf & vbCrLf & "Notification: 1.0" & vbCrLf & "Content-Type: application/user+xml" & vbCrLf & vbCrLf &
            "<user><sep /><s n=""IM""><Status>AWY</Status></s><s n=""PE""><FriendlyName>Ivy &amp; Co</FriendlyName><PSM>out</PSM></s></user>"
        ' Building the command parses the payload and updates the contact. The header blocks end
        ' with blank lines before the XML.
        Dim n As New NotifyCommand(Nothing, "NFY PUT 1", Encoding.UTF8.GetBytes(payload))
        Dim ivy As Contact = ContactHandler.Find("ivy@example.com", False)
        Assert.Equal("AWY", ivy.StatusCode)
        ' The &amp; entity comes back as &.
        Assert.Equal("Ivy & Co", ivy.FriendlyNameEncoded)
        Assert.Equal("out", ivy.PersonalMessage)
        ' Another content type leaves the contact as it was.
        Dim other As New NotifyCommand(Nothing, "NFY PUT 1", Encoding.UTF8.GetBytes(payload.Replace("application/user+xml", "text/plain").Replace("AWY", "BSY")))
        Assert.Equal("AWY", ivy.StatusCode)
    End Sub

    <Fact>
    Public Sub EachAlertSettingGatesItsAlertAndTheLogRowStays()
        UiMain()
        Dim s As New CurrentUserSettings
        s.AlertStyle = 1
        ' Shown toasts are counted through WLMAPI's private WLMToasts dictionary.
        Dim toasts As IDictionary = GetType(WLMAPI).GetField("WLMToasts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim c As Contact = ContactHandler.Find("jo@example.com", True)
        c.StatusCode = "NLN"
        ' Each setting field name maps to the event call it gates; both conversation-open settings
        ' use the same call.
        Dim cases As New Dictionary(Of String, Action) From {
            {"Alert_SignIn", Sub() MessengerEvents.Event_ContactSignIn(Nothing, c)},
            {"Alert_StatusChange", Sub() MessengerEvents.Event_ContactPropertyChange(Nothing, c, MessengerEvents.ContactProperty.Status)},
            {"Alert_ContactNickName", Sub() MessengerEvents.Event_ContactPropertyChange(Nothing, c, MessengerEvents.ContactProperty.FriendlyName)},
            {"Alert_ContactPSM", Sub() MessengerEvents.Event_ContactPropertyChange(Nothing, c, MessengerEvents.ContactProperty.PersonalMessage)},
            {"Alert_ConversationOpen", Sub() MessengerEvents.Event_ConversationConnectionOpen(Nothing, c)},
            {"Alert_ConversationClosed", Sub() MessengerEvents.Event_ConversationConnectionClose(Nothing, c, True)},
            {"Alert_SignOut", Sub() MessengerEvents.Event_ContactSignOut(Nothing, c)},
            {"Alert_ConversationOpenOffline", Sub() MessengerEvents.Event_ConversationConnectionOpen(Nothing, c)}}
        For Each kv In cases
            Dim field As Reflection.FieldInfo = GetType(CurrentUserSettings).GetField(kv.Key)
            For Each setting As Boolean In {False, True}
                field.SetValue(s, setting)
                ' Every event must add one log row whatever the setting, and a toast only when the
                ' setting is True.
                Dim rowsBefore As Integer = Rows().Count, toastsBefore As Integer = toasts.Count
                OnUi(kv.Value)
                ' DoEvents lets the work the event queued on the UI thread run before counting.
                OnUi(Sub() Application.DoEvents())
                Assert.Equal(rowsBefore + 1, Rows().Count)
                Assert.Equal(toastsBefore + If(setting, 1, 0), toasts.Count)
            Next
            ' The setting is turned off again so it adds no toasts in the next case.
            field.SetValue(s, False)
        Next
    End Sub
End Class
