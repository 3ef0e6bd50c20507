Imports System.Reflection
Imports FacebookChat.Tests
Imports System.Windows.Forms
Imports FacebookChat
Imports FacebookChat.Messages

''' <summary>The Facebook bar and chat windows: a whole chat against the web stand-in, and the list and chat window rules.</summary>
Public Class FacebookBarTests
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
    ''' _underline_ lose their markers and are formatted; an emoticon key stays text where the box shows
    ''' no pictures (Mono).
    ''' </summary>
    <Fact>
    Public Sub EchoMatchingAndMessageFormatting()
        Dim m As MDMain = Main()
        CurrentUser.Settings.FacebookEmoticons = True
        CurrentUser.Settings.FBAlert_MessageReceived = False
        CurrentUser.Settings.FBSounds = 2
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
        Assert.Contains("and under :)", text)
        w.History.Select(text.IndexOf("bold"), 4)
        Assert.True(w.History.SelectionFont.Bold)
        w.History.Select(text.IndexOf("under"), 5)
        Assert.True(w.History.SelectionFont.Underline)

        ' Read later while signed out of chat: activating the window stops its flashing.
        [Call](w, "FacebookIMWindow_Activated", w, EventArgs.Empty)
        Assert.False(CType(w.GetType().GetProperty("tmrFlash", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(w), Timer).Enabled)
        ' A drag of the input's grip that keeps its height leaves the form's layout running.
        w.GetType().GetField("InputResize", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(w, True)
        Cursor.Position = w.PointToScreen(New Drawing.Point(0, w.ClientSize.Height + 20))
        [Call](w, "FacebookIMWindow_MouseMove", w, Nothing)
        Dim laidOut As Boolean = False
        AddHandler w.Layout, Sub() laidOut = True
        w.PerformLayout()
        Assert.True(laidOut)
        ' Escape in the history closes the window.
        [Call](w.History, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.True(w.IsDisposed)
    End Sub

    Private Shared Function Until(ByVal done As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 250
            If done() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Alice signs in from the bar's menu with the account in her settings and sees Bob online;
    ''' double-clicking him opens a chat window, her message reaches him, his answer arrives with his
    ''' alert, and signing out closes the window and shrinks the bar. Bob is a session in a child process.
    ''' </summary>
    <Fact>
    Public Sub SignInChatAndSignOutThroughTheStandIn()
        Dim m As MDMain = Main()
        ' The stand-in on the port of FacebookBaseUrl in this project's app.config and in the peer's.
        Dim web As Net.HttpListener = WebServices.Program.Start(18090, New WebServices.FacebookService({"alice@example.com:secret:Alice", "bob@example.com:pw:Bob"}))
        Using bob As New Peer("bob@example.com", "pw")
            CurrentUser.Settings.FBEmail = "alice@example.com"
            CurrentUser.Settings.FBPassword = "secret"
            CurrentUser.Settings.FBContactRefresh = 1
            CurrentUser.Settings.FBSounds = 2
            MessengerDiscovery2Core.Settings.values.ShowMDBar = True
            m.Online = True ' signed in to the messenger
            OnUi(Sub()
                     [Call](m, "CreateFacebookBar")
                     [Call](m, "SignInOutToolStripMenuItem_Click", m, EventArgs.Empty)
                 End Sub)
            Dim list As ListView = m.FBWindow.ContactListView
            Assert.True(Until(Function() OnUi(Function() list.Items.Count = 1 AndAlso list.Items(0).Text = "Bob")), "Bob in the list")
            Assert.True(Session.ChannelConnected(m.FBChat), "Alice's channel connected")

            Dim w As FacebookIMWindow = Nothing
            OnUi(Sub()
                     list.Items(0).Selected = True
                     [Call](m.FBWindow, "ContactListView_DoubleClick", list, EventArgs.Empty)
                     w = m.FBWindow.IMWindows.Windows.Single()
                     w.Input.Text = "hello bob"
                     [Call](w, "Input_KeyDown", w.Input, New KeyEventArgs(Keys.Enter))
                 End Sub)
            Assert.True(bob.Wait("received Alice hello bob"), bob.ToString())
            bob.Do("send " & m.FBChat.User.ID & " hi alice")
            Assert.True(Until(Function() OnUi(Function() w.History.Text.Contains("hi alice"))), "Bob's answer in the window")
            OnUi(Sub()
                     Dim q As ArrayList = CType(GetType(Alerts).GetField("AlertQueue", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m.Alerts), ArrayList)
                     Assert.Equal("Sent you a message", CType(q(q.Count - 1), Alert).strEvent)
                 End Sub)

            OnUi(Sub() [Call](m, "SignInOutToolStripMenuItem_Click", m, EventArgs.Empty))
            Assert.True(Until(Function() OnUi(Function() w.IsDisposed AndAlso m.FBWindow.Height = 35 AndAlso list.Items.Count = 0)), "signed out")
        End Using
        web.Stop()
    End Sub
End Class
