Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports FacebookChat
Imports FacebookChat.Messages

''' <summary>
''' The Facebook bar and chat windows (issue 9) against the web services stand-in, started here
''' on a free port; alice signs in through the program, bob acts on the stand-in through its HTTP
''' pages and state (the library keeps one session a process). Then the webcam recorder (issue 10).
''' </summary>
Public Class FacebookBarTests
    Private Shared Service As WebServices.FacebookService

    Private Shared Function StandIn() As WebServices.FacebookService
        If Service Is Nothing Then
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Service = New WebServices.FacebookService(New String() {"alice@example.com:secret:Alice Smith", "bob@example.com:pw:Bob Jones"})
            WebServices.Program.Start(port, Service)
            Dim coll As NameValueCollection = ConfigurationManager.AppSettings
            GetType(NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(coll, False)
            coll.Set("FacebookBaseUrl", "http://127.0.0.1:" & port)
        End If
        Return Service
    End Function

    ''' <summary>Bob online (kept so for minutes) or not, idle or not.</summary>
    Private Shared Sub SetBob(ByVal online As Boolean, ByVal idle As Boolean)
        SyncLock Service
            Dim bob As WebServices.FacebookService.Account = Service.Accounts(1)
            bob.Visible = online
            bob.LastSeen = DateTime.UtcNow.AddMinutes(5)
            bob.LastAction = If(idle, DateTime.UtcNow.AddHours(-1), DateTime.UtcNow)
        End SyncLock
    End Sub

    Private Shared Sub AsBob(ByVal page As String, ByVal form As String)
        Using c As New WebClient
            c.Headers.Add(HttpRequestHeader.Cookie, "c_user=100002")
            c.Headers.Add(HttpRequestHeader.ContentType, "application/x-www-form-urlencoded")
            c.UploadString(ConfigurationManager.AppSettings("FacebookBaseUrl") & page, form)
        End Using
        SetBob(True, False)
    End Sub

    Private Shared Function WaitFor(ByVal cond As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 300
            Application.DoEvents()
            If cond() Then Return True
            Thread.Sleep(50)
        Next
        Return False
    End Function

    Private Shared Function [Call](ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>A contact as the library fills it from the buddy list.</summary>
    Private Shared Function Contact(ByVal id As Long, ByVal name As String, ByVal status As FacebookStatus) As FacebookContact
        Dim c As New FacebookContact(id)
        GetType(FacebookContact).GetField("iName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(c, name)
        GetType(FacebookContact).GetField("iFirstName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(c, If(name Is Nothing, Nothing, name.Split(" "c)(0)))
        GetType(FacebookContact).GetProperty("_Status", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(c, status)
        Return c
    End Function

    <Fact>
    Public Sub SignInFollowBobChatAndSignOutFromTheMenu()
        StandIn()
        Dim m As MDMain = Main()
        m.Online = True
        With CurrentUser.Settings
            .FBEmail = "alice@example.com" : .FBPassword = "secret" : .FBContactRefresh = 1
            .FBAlert_SignIn = False : .FBAlert_SignOut = False : .FBAlert_MessageReceived = False : .FBSounds = 2
        End With
        SetBob(True, False)
        If m.FBWindow Is Nothing Then [Call](m, "MDMain_CreateFacebookBar", m, EventArgs.Empty)
        Dim bar As FacebookWindow = m.FBWindow

        m.SignInOutToolStripMenuItem.PerformClick()
        Assert.True(WaitFor(Function() bar.FBChat IsNot Nothing AndAlso bar.FBChat.Online AndAlso bar.ContactListView.Items.Count = 1))
        Assert.Equal("Bob Jones", bar.ContactListView.Items(0).Text)
        Assert.Equal(CurrentUser.Settings.FacebookHeight, bar.Height)

        SetBob(True, True)
        Assert.True(WaitFor(Function() bar.ContactListView.Items.Count = 1 AndAlso bar.ContactListView.Items(0).ImageIndex = 2))

        AsBob("/ajax/chat/send.php", "to=100001&msg_id=77&msg_text=Hi+*there*")
        Assert.True(WaitFor(Function() bar.IMWindows.Windows.Count = 1 AndAlso bar.IMWindows.Windows(0).History.Text.Contains("Hi there")))
        Dim chat As FacebookIMWindow = bar.IMWindows.Windows(0)

        SetBob(False, False)
        Assert.True(WaitFor(Function() bar.ContactListView.Items.Count = 0))

        m.SignInOutToolStripMenuItem.PerformClick()
        Assert.Null(bar.FBChat)
        Assert.Null(bar.IMWindows)
        Assert.True(chat.IsDisposed)
        Assert.Equal(35, bar.Height)
    End Sub

    ''' <summary>The bar's list: added, changed in place, removed when offline; no ID or no name is left out.</summary>
    <Fact>
    Public Sub ListFollowsStatusChanges()
        Main()
        Dim bar As New FacebookWindow
        Dim list As ListView = bar.ContactListView
        [Call](bar, "UpdateContactListContact", Contact(5, "Carol King", FacebookStatus.Available))
        Assert.Equal(0, list.Items(0).ImageIndex)
        [Call](bar, "UpdateContactListContact", Contact(5, "Carol K", FacebookStatus.Away))
        Assert.Equal(1, list.Items.Count)
        Assert.Equal("Carol K", list.Items(0).Text)
        Assert.Equal(2, list.Items(0).ImageIndex)
        [Call](bar, "UpdateContactListContact", Contact(0, "Nobody", FacebookStatus.Available))
        [Call](bar, "UpdateContactListContact", Contact(6, Nothing, FacebookStatus.Available))
        Assert.Equal(1, list.Items.Count)
        [Call](bar, "UpdateContactListContact", Contact(5, "Carol K", FacebookStatus.Offline))
        Assert.Equal(0, list.Items.Count)
        bar.Dispose()
    End Sub

    ''' <summary>
    ''' A message typed here is shown once: its echo from the service is matched by ID and dropped,
    ''' while one sent from elsewhere is shown. Messages of one side share a header; *bold* and
    ''' _underline_ lose their markers and are formatted, and an emoticon key becomes a picture.
    ''' </summary>
    <Fact>
    Public Sub EchoMatchingAndMessageFormatting()
        Dim m As MDMain = Main()
        CurrentUser.Settings.FacebookEmoticons = True
        Dim w As New FacebookIMWindow(m, Contact(7, "Dave Brown", FacebookStatus.Available), Drawing.Color.White)
        w.Input.Text = "typed here"
        [Call](w, "Input_KeyDown", w.Input, New KeyEventArgs(Keys.Enter))
        Dim sent As IDictionary = CType(w.GetType().GetField("SentMessageList", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w), IDictionary)
        Dim id As Long = sent.Keys.Cast(Of Long)().Single()
        w.MessageSent(New SentMessage(w.Contact, "typed here", id))
        w.MessageSent(New SentMessage(w.Contact, "from elsewhere", id + 1))
        Dim text As String = w.History.Text
        Assert.Equal(1, text.Split(New String() {"typed here"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("from elsewhere", text)

        w.MessageReceived(New ReceivedMessage(w.Contact, "a *bold* word", 0, 1))
        w.MessageReceived(New ReceivedMessage(w.Contact, "and _under_ :)", 0, 2))
        text = w.History.Text
        Assert.Equal(1, text.Split(New String() {"Dave ("}, StringSplitOptions.None).Length - 1)
        Assert.Contains("a bold word", text)
        Assert.DoesNotContain(":)", text)
        w.History.Select(text.IndexOf("bold"), 4)
        Assert.True(w.History.SelectionFont.Bold)
        w.History.Select(text.IndexOf("under"), 5)
        Assert.True(w.History.SelectionFont.Underline)
        w.Dispose()
    End Sub

    ''' <summary>Record a dragged region of the messenger window, pause, resume, stop: the AVI's header.</summary>
    <Fact>
    Public Sub WebcamRecordingWritesAnAviOfTheRegion()
        Main()
        CurrentUser.Settings.WCRecordPath = Path.Combine(Path.GetTempPath(), "md-webcam-" & Guid.NewGuid().ToString("N"))
        Dim rec As New WebcamRecorder(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle.ToInt64, "carol@example.com")
        rec.Show()
        ' Dragged up and to the left: 151x99 from (160,120) to (9,21).
        [Call](rec, "pbPreview_MouseDown", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 160, 120, 0))
        [Call](rec, "pbPreview_MouseMove", Nothing, New MouseEventArgs(MouseButtons.Left, 0, 9, 21, 0))
        rec.btnRecord.PerformClick()
        Dim recording As WebcamRecorderRecording = Nothing
        Assert.True(WaitFor(Function()
                                recording = Application.OpenForms.OfType(Of WebcamRecorderRecording)().FirstOrDefault()
                                Return recording IsNot Nothing
                            End Function))
        Thread.Sleep(600)
        recording.PauseButton.PerformClick()
        Thread.Sleep(300)
        recording.PauseButton.PerformClick()
        Thread.Sleep(400)
        recording.btnStop.PerformClick()
        Dim finished As WebcamRecorderFinished = Nothing
        Assert.True(WaitFor(Function()
                                finished = Application.OpenForms.OfType(Of WebcamRecorderFinished)().FirstOrDefault()
                                Return finished IsNot Nothing AndAlso rec.IsDisposed AndAlso IO.File.Exists(rec.strPath)
                            End Function))
        finished.Close()
        Thread.Sleep(300)
        Dim avi() As Byte = File.ReadAllBytes(rec.strPath)
        Dim avih As Integer = Encoding.ASCII.GetString(avi).IndexOf("avih") + 8
        Assert.Equal("RIFF", Encoding.ASCII.GetString(avi, 0, 4))
        Assert.InRange(BitConverter.ToInt32(avi, avih + 16), 2, 20)
        Assert.Equal(152, BitConverter.ToInt32(avi, avih + 32))
        Assert.Equal(100, BitConverter.ToInt32(avi, avih + 36))
        Assert.EndsWith("carol@example.com webcam recording.avi", rec.strPath)
    End Sub
End Class
