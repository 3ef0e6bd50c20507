Imports System.Reflection
Imports System.Windows.Forms
Imports FacebookChat
Imports FacebookChat.Messages

''' <summary>The Facebook bar's list and chat window rules (issue 9).</summary>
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
        w.Dispose()
    End Sub
End Class
