Imports System.Linq
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Net.Sockets

''' <summary>Chat commands, the sent-message options and plugins.</summary>
<Collection("Messenger")>
Public Class CommandTests
    ''' <summary>
    ''' The test plays both ends around the relay: client is the messenger's side and server the
    ''' switchboard's, and each reader sees what the relay passes to that side.
    ''' </summary>
    Private client As TcpClient, server As TcpClient
    Private fromServer As MDStreamReader, fromClient As MDStreamReader
    ''' <summary>
    ''' The relay's connection object, for the places where a test calls into the program directly
    ''' with it.
    ''' </summary>
    Private connection As WLMConnection

    ''' <summary>A switchboard relay where alice talks with the given members, with default settings.</summary>
    Private Sub Open(ByVal ParamArray members() As String)
        UiMain()
        Dim s As New CurrentUserSettings
        CurrentUser.Email = "alice@example.com"
        connection = Relay(client, server)
        fromServer = New MDStreamReader(client.GetStream())
        fromClient = New MDStreamReader(server.GetStream())
        ' Waiting for the VER line to reach the client side shows that the relay is passing lines
        ' before any member joins.
        Send(server, "VER 1 MSNP15 CVR0" & vbCrLf)
        ReadUntil(fromServer, "VER")
        For Each m As String In members
            ' Each member joins as "JOI email name 0", with the name taken from the part before @.
            ' Waiting for each line to reach the client means the relay has taken that member in
            ' before anything is typed.
            Send(server, "JOI " & m & " " & m.Split("@"c)(0) & " 0" & vbCrLf)
            ReadUntil(fromServer, "JOI " & m)
        Next
    End Sub

    ''' <summary>
    ''' Sends text as alice typed it, followed by a PNG marker, and returns the first thing the
    ''' server side receives: "PNG" when the relay kept the message to itself, or otherwise the
    ''' forwarded message. Anything up to the PNG is then drained so the next call starts clean.
    ''' </summary>
    Private Function Typed(ByVal text As String) As String
        SendPayload(client, "MSG 5 A", TextMessage(text))
        Send(client, "PNG" & vbCrLf)
        Dim first As String = ReadUntil(fromClient, "")
        If first <> "PNG" Then ReadUntil(fromClient, "PNG")
        Return first
    End Function

    <Fact>
    Public Sub CommandsGoToTheBridgeOrAnswerInTheOwnWindowAndNeverReachTheContact()
        Open("bob@example.com")
        OpenBridge()
        ' !busy is swallowed, and the status change goes to the bridge instead.
        Assert.Equal("PNG", Typed("!busy"))
        Dim line As String
        ' The bridge may send other lines first, so lines are read until the status line arrives.
        Do
            line = BridgeLine()
        Loop Until line = "STATUS BSY"
        Assert.Equal("STATUS BSY", line)
        Assert.Equal("PNG", Typed("!nope at all"))
        ' An unknown command is also swallowed, and the relay answers in alice's own window with a
        ' message on the server-to-client side.
        Assert.EndsWith("Data: nope is not a known command." & vbCrLf & vbCrLf & vbCrLf, ReadUntil(fromServer, "MSG"))
        ' A doubled prefix escapes it: the contact gets the text with a single prefix left.
        Assert.EndsWith(vbCrLf & vbCrLf & "!hi", Typed("!!hi"))
    End Sub

    <Fact>
    Public Sub PrefixLengthCaseAndArgumentsSplitAsTyped()
        Open("bob@example.com")
        ' With # as the prefix, ! is plain text and goes to the contact unchanged.
        CurrentUser.Settings.CommandPrefix = "#"
        Assert.EndsWith(vbCrLf & "!nope", Typed("!nope"))
        Assert.Equal("PNG", Typed("#nope"))
        Assert.EndsWith(vbCrLf & "#x", Typed("#x"))  ' two characters or fewer are never commands
        ' "#Imitate Hello there" is the command imitate with "Hello there": bob's words go to him.
        Dim m As String = Typed("#Imitate Hello there")
        Assert.Contains("P4-Context: bob", m)
        Assert.EndsWith(vbCrLf & "Hello there", m)
    End Sub

    <Fact>
    Public Sub LocalisedCommandWordsWork()
        Open("bob@example.com")
        ' A throwaway language file whose [Commands] section renames Imitate to imiter.
        Dim ini As String = IO.Path.GetTempFileName()
        Dim before As String = Language.strLanguageFilePath
        IO.File.WriteAllText(ini, "[Commands]" & vbCrLf & "Imitate=imiter" & vbCrLf)
        Language.strLanguageFilePath = ini
        ' The Finally puts the language path back and deletes the file, so other tests see the
        ' usual command words even when the assert fails.
        Try
            Assert.Contains("P4-Context: bob", Typed("!imiter salut"))
        Finally
            Language.strLanguageFilePath = before
            IO.File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Public Sub WithMoreThanTwoMembersTheChooserPicksTheTarget()
        Open("bob@example.com", "carl@example.com")
        ' The current user is put first among the members, yet the chooser lists only bob and
        ' carl, so it leaves the user out.
        connection.Members.Insert(0, CurrentUser.AsContact)
        ' carl's last message gives the font that imitating him sends.
        SendPayload(server, "MSG carl@example.com Carl", TextMessage("hi"))
        ' Waiting for carl's message to reach the client means the relay has already seen it.
        ReadUntil(fromServer, "MSG carl")
        ' The command is raised on a worker task because, with more than two members, it opens the
        ' chooser and waits for it; meanwhile the test polls the open forms on the UI thread for
        ' up to 50 × 100 ms.
        Dim chosen As Task(Of Boolean) = Task.Run(Function() MessengerEvents.Raise_ParseCommand("imitate", "me", connection))
        Dim dialog As fContactChoose = Nothing
        For i As Integer = 1 To 50
            dialog = OnUi(Function() Application.OpenForms.OfType(Of fContactChoose)().FirstOrDefault())
            If dialog IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim listed As List(Of String) = OnUi(Function() dialog.Controls.OfType(Of ListBox)().First().Items.Cast(Of String)().ToList())
        Assert.Equal({"bob@example.com", "carl@example.com"}, listed)
        OnUi(Sub()
                 ' Picking index 1 (carl) and setting DialogResult closes the dialog, which lets
                 ' the task finish with True.
                 dialog.Controls.OfType(Of ListBox)().First().SelectedIndex = 1
                 dialog.DialogResult = DialogResult.OK
             End Sub)
        Assert.True(chosen.Result)
        ' The imitation goes to the switchboard under carl's name and with the font from his
        ' earlier message.
        Dim sent As String = ReadUntil(fromClient, "MSG")
        Assert.Contains("P4-Context: carl", sent)
        Assert.Contains("X-MMS-IM-Format: FN=Arial; EF=B; CO=ff; PF=22", sent)
    End Sub

    <Fact>
    Public Sub CopyDpSendsTheContactsCachedPictureToTheMessenger()
        Open("bob@example.com")
        ' The messenger's picture cache under local application data; the file is named exactly as
        ' the contact's DisplayPictureFileName so that !copydp finds it.
        Dim cache As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Temp", "MessengerCache")
        IO.Directory.CreateDirectory(cache)
        Using b As New Drawing.Bitmap(8, 8) : b.Save(IO.Path.Combine(cache, "pic2F1="), Drawing.Imaging.ImageFormat.Png) : End Using
        WLMAPI.HookEvents() ' as the program's start does
        ContactHandler.Find("bob@example.com", False).DisplayPictureFileName = "pic2F1="
        OpenBridge()
        Assert.Equal("PNG", Typed("!copydp"))
        Dim line As String
        Do
            line = BridgeLine()
        Loop Until line.StartsWith("DP ")
        ' The bridge gets DP followed by the full path of the cached file.
        Assert.Equal("DP " & IO.Path.Combine(cache, "pic2F1="), line)
    End Sub

    <Fact>
    Public Sub EachSentMessageOptionChangesWhatTheContactGets()
        Open("bob@example.com")
        Dim s As CurrentUserSettings = CurrentUser.Settings
        ' All the options are set at once, and one message shows them all: the chat name in
        ' P4-Context, RL=1 for right alignment, and "hey there  " capitalised and trimmed to "Hey
        ' there".
        s.ChatName = "Al" : s.RightAlignMessages = True : s.CapitalizeFirstLetter = True : s.MessageTrim = True
        Dim bob As Contact = ContactHandler.Find("bob@example.com", False)
        Dim sent As Integer = bob.SentMessageCount
        Dim m As String = Typed("hey there  ")
        Assert.Contains("P4-Context: Al", m)
        Assert.Contains("RL=1", m)
        Assert.EndsWith(vbCrLf & "Hey there", m)
        ' The font setting stays Arial, and bob's sent count rises by one for the message.
        Assert.Equal("Arial", s.FontName)
        Assert.Equal(sent + 1, bob.SentMessageCount)
        ' Capitalising comes before trimming: leading spaces keep the first letter as typed.
        Assert.EndsWith(vbCrLf & "hey", Typed("  hey"))

        ' With emoticon protection on, a custom emoticon's msnobj gains contenttype="P", and an
        ' existing contenttype="m" becomes "mp".
        s.EmoticonProtection = True
        Dim emoticon As String = "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/x-mms-emoticon" & vbCrLf & vbCrLf & ":x:" & vbTab & "<msnobj Creator=""a"" />"
        SendPayload(client, "MSG 6 A", emoticon)
        Assert.Contains("<msnobj contenttype=""P"" Creator", ReadUntil(fromClient, "MSG"))
        SendPayload(client, "MSG 7 A", emoticon.Replace("<msnobj ", "<msnobj contenttype=""m"" "))
        Assert.Contains("contenttype=""mp""", ReadUntil(fromClient, "MSG"))

        ' With these two settings on, the typing and recording notices are dropped: the PNG sent
        ' after them is the first line the server side sees.
        s.RemoveTypingMessage = True
        SendPayload(client, "MSG 8 U", "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/x-msmsgscontrol" & vbCrLf & "TypingUser: alice@example.com" & vbCrLf & vbCrLf & vbCrLf)
        s.NoRecordMessage = True
        SendPayload(client, "MSG 9 U", "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/x-msmsgscontrol" & vbCrLf & "RecordingUser: alice@example.com" & vbCrLf & vbCrLf & vbCrLf)
        Send(client, "PNG" & vbCrLf)
        Assert.Equal("PNG", ReadUntil(fromClient, ""))
    End Sub

    ''' <summary>A plugin as a plugin author writes one: it answers !greet.</summary>
    Public Class GreetPlugin
        Implements IMDPlugin
        Public Shared Asked As Integer
        Public Sub Initialize() Implements IMDPlugin.Initialize
        End Sub
        Public ReadOnly Property Author As String = "Tests" Implements IMDPlugin.Author
        Public ReadOnly Property Name As String = "Greet" Implements IMDPlugin.Name
        Public ReadOnly Property Icon As System.Drawing.Icon Implements IMDPlugin.Icon
        Public Function ParseCommand(ByVal Command As String, ByVal Params As String, ByVal Connection As WLMConnection) As Boolean Implements IMDPlugin.ParseCommand
            Asked += 1
            ' Other commands are left to the rest of the command handling.
            If Command <> "greet" Then Return False
            ' The greeting comes back into alice's own window, where the test sees it as a MSG on
            ' the server-to-client side ending in "Data: hi you".
            Connection.SendActionMessage("hi " & Params, True, False)
            Return True
        End Function
        Public Sub Delete() Implements IMDPlugin.Delete
        End Sub
        Public Sub Configure() Implements IMDPlugin.Configure
        End Sub
    End Class

    <Fact>
    Public Sub PluginsLoadFromTheirFolderAnswerCommandsAndAreDisabledOrDeletedByTheirXml()
        Dim dir As String = PluginHandler.PluginsDirectory
        Dim own As String = GetType(GreetPlugin).Assembly.Location
        Dim names() As String = {"zz-test-greet", "zz-test-off", "zz-test-gone"}
        ' The test assembly, which contains GreetPlugin, is copied under two names: one to load
        ' and one that its XML disables. The third name is a text file whose XML marks it for
        ' deletion.
        IO.File.Copy(own, dir & names(0) & ".dll", True)
        IO.File.Copy(own, dir & names(1) & ".dll", True)
        IO.File.WriteAllText(dir & names(1) & ".xml", "<LoadedPlugin><Enabled>false</Enabled><Name>Off</Name></LoadedPlugin>")
        IO.File.WriteAllText(dir & names(2) & ".dll", "not a plugin")
        IO.File.WriteAllText(dir & names(2) & ".xml", "<LoadedPlugin><DeleteOnStartup>true</DeleteOnStartup></LoadedPlugin>")
        Try
            ' Loading applies the XML files: the disabled plugin is listed under its XML name with
            ' no plugin object, and the marked one loses both its files.
            PluginHandler.LoadPlugins()
            Dim greet As LoadedPlugin = PluginHandler.Plugins.Find(Function(p) p.Path.EndsWith(names(0) & ".dll"))
            Dim off As LoadedPlugin = PluginHandler.Plugins.Find(Function(p) p.Path.EndsWith(names(1) & ".dll"))
            Assert.Equal("Greet", greet.Name)
            Assert.Null(off.PlugIn)
            Assert.Equal("Off", off.Name)
            Assert.False(IO.File.Exists(dir & names(2) & ".dll"))
            Assert.False(IO.File.Exists(dir & names(2) & ".xml"))

            Open("bob@example.com")
            Assert.Equal("PNG", Typed("!greet you"))
            Assert.EndsWith("Data: hi you" & vbCrLf & vbCrLf & vbCrLf, ReadUntil(fromServer, "MSG"))
            ' Disabled in the settings: the plugin is no longer asked, and its XML keeps that.
            greet.Enabled = False
            PluginHandler.RefreshLoadedPlugins()
            PluginHandler.SavePluginData()
            Assert.Equal("PNG", Typed("!greet you"))
            Assert.EndsWith("Data: greet is not a known command." & vbCrLf & vbCrLf & vbCrLf, ReadUntil(fromServer, "MSG"))
            Assert.Contains("<Enabled>false</Enabled>", IO.File.ReadAllText(dir & names(0) & ".xml"))
        Finally
            ' Cleanup runs even after a failed assert: the test plugins leave the list and their
            ' files are deleted, and File.Delete does nothing for a file that is already gone.
            PluginHandler.Plugins.RemoveAll(Function(p) p.Path.Contains("zz-test-"))
            For Each n As String In names
                IO.File.Delete(dir & n & ".dll") : IO.File.Delete(dir & n & ".xml")
            Next
        End Try
    End Sub
End Class
