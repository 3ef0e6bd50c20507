Imports System.Configuration
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Threading
Imports System.Windows.Forms

''' <summary>The URL check, the update check and the Today window.</summary>
Public Class UrlCheckUpdateTests
    ''' <summary>
    ''' Shared by all the tests: http is the one listener of the moment, and Posted holds the body
    ''' of the last request any listener received.
    ''' </summary>
    Private Shared http As HttpListener, Posted As String

    ''' <summary>Serves one fixed answer at an address (the URL check's by default) of this project's app.config.</summary>
    Private Shared Sub Serve(ByVal body As String, Optional ByVal key As String = "URLCheckUrl")
        ' Closing the old listener frees the address for the new one, and makes the old thread's
        ' GetContext throw, which ends its loop through the empty Catch.
        If http IsNot Nothing Then http.Close()
        http = New HttpListener
        http.Prefixes.Add(ConfigurationManager.AppSettings(key))
        http.Start()
        ' The thread keeps its own reference, so a later Serve that replaces http does not change
        ' the listener this loop waits on.
        Dim listener As HttpListener = http
        Dim t As New Thread(Sub()
                                Try
                                    ' Every request gets the same body until the listener is
                                    ' closed.
                                    Do
                                        Dim c As HttpListenerContext = listener.GetContext()
                                        ' Posted is overwritten by each request, so it shows only
                                        ' the most recent one.
                                        Posted = New StreamReader(c.Request.InputStream).ReadToEnd()
                                        Dim data() As Byte = Encoding.UTF8.GetBytes(body)
                                        c.Response.ContentLength64 = data.Length ' as the services send: the client then keeps the connection
                                        c.Response.OutputStream.Write(data, 0, data.Length)
                                        c.Response.Close()
                                    Loop
                                Catch
                                End Try
                            End Sub)
        ' A background thread does not keep the test process alive once the tests are done.
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>Puts the xdg-open stand-in first on the PATH and returns its fresh log file.</summary>
    Private Shared Function OpenLog() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' The search walks up from the base directory; TrimEnd makes GetDirectoryName drop a whole
        ' folder, so "/a/b/bin/" becomes "/a/b".
        Do Until Directory.Exists(Path.Combine(dir, "stubs/bin"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        ' The folder is put in front, with ":" as the separator, so its xdg-open is found before
        ' any other on the PATH.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(dir, "stubs/bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
        ' GetTempFileName creates an empty file, so the tests wait on the number of lines in it
        ' rather than on whether it exists.
        Dim log As String = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log)
        Return log
    End Function

    ''' <summary>
    ''' The condition is polled up to 100 times, 50 ms apart, which is about 5 s; DoEvents lets
    ''' forms on the calling thread handle their messages in between.
    ''' </summary>
    Private Shared Function WaitFor(ByVal cond As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 100
            Application.DoEvents()
            If cond() Then Return True
            Thread.Sleep(50)
        Next
        Return False
    End Function

    Private Shared Function Check(ByVal answer As String, ByVal url As String) As frmURLCheck
        ' The answer is served before the check starts, so the request finds a listener already
        ' waiting.
        Serve(answer)
        Dim checker As New frmURLCheck(TestHost.Main())
        checker.strURL = url
        checker.Check()
        Return checker
    End Function

    <Fact>
    Public Sub ListedUrlWarnsWithMoreInformationAndCleanOrUnverifiedOpens()
        ' MDMain is made here, outside OnUi; a later Main call inside the UI action then finds the
        ' instance and skips its own OnUi, which would otherwise wait on the very thread it runs
        ' on.
        TestHost.Main()
        OnUi(Sub() CheckListedCleanAndUnverified())
    End Sub

    Private Shared Sub CheckListedCleanAndUnverified()
        Dim log As String = OpenLog()
        ' The answer says the URL is both listed and verified, which is expected to open the
        ' warning form instead of the URL.
        Check("<response><in_database>true</in_database><verified>true</verified><phish_detail_page>http://x/detail</phish_detail_page></response>", "http://evil.example/~~~")
        Dim warning As frmURLCheckPositive = Nothing
        Assert.True(WaitFor(Function()
                                warning = Application.OpenForms.OfType(Of frmURLCheckPositive).FirstOrDefault()
                                Return warning IsNot Nothing
                            End Function))
        ' The warning keeps the phish_detail_page address as its more-information link.
        Assert.Equal("http://x/detail", warning.strURLMI)
        ' Its Base64 form holds + and =, which the form-encoded field keeps.
        Assert.Equal("http://evil.example/~~~", Encoding.UTF8.GetString(Convert.FromBase64String(Web.HttpUtility.ParseQueryString(Posted)("url"))))
        warning.Close()

        ' An unlisted URL is expected to be opened, which writes the first log line.
        Check("<response><in_database>false</in_database></response>", "http://clean.example/")
        Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length = 1))
        ' A URL that is listed but not verified is opened as well.
        Check("<response><in_database>true</in_database><verified>false</verified></response>", "http://unverified.example/")
        Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length = 2))
        ' The log lines keep the order in which the checks ran.
        Assert.Equal({"http://clean.example/", "http://unverified.example/"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Public Sub EveryCheckOfASessionAnswers()
        TestHost.Main()
        OnUi(Sub()
                 Dim log As String = OpenLog()
                 Serve("<response><in_database>false</in_database></response>")
                 ' Five checks run in one session against the same server, and each one must open
                 ' its URL before the next starts.
                 For i As Integer = 1 To 5
                     Dim checker As New frmURLCheck(TestHost.Main())
                     checker.strURL = "http://clean" & i & ".example/"
                     checker.Check()
                     ' The loop variable is read while the loop is still on that pass, so each
                     ' wait expects exactly i lines.
                     Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length = i), "check " & i)
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub AnExeUpdateIsSavedInTheProgramsFolderBeforeSignIn()
        Dim m As MDMain = TestHost.Main()
        Serve("installer bytes", "UpdateUrl")
        Dim download = Function(url As String) As String
                           ' The form is made on the UI thread; the rest of the lambda runs on the
                           ' test thread.
                           Dim f As frmUpdate = OnUi(Function() New frmUpdate(m, url, "", False))
                           ' What "Download now" starts after its message.
                           f.GetType().GetMethod("DownloadUpdateFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
                           Dim box As Form = Nothing
                           Assert.True(WaitFor(Function()
                                                   ' The message box is found by its type name, since
                                                   ' its type is not referenced here.
                                                   box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.GetType().Name = "MessageBoxForm")
                                                   Return box IsNot Nothing
                                               End Function), url)
                           ' The box belongs to the UI thread, so it is closed through Invoke.
                           box.Invoke(Sub() box.Close())
                           ' The private msgbox_text field still holds the box's text after the
                           ' box is closed.
                           Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                       End Function
        ' The file is saved; these bytes won't start, and that is reported.
        Assert.StartsWith("The update could not be downloaded and started: ", download(ConfigurationManager.AppSettings("UpdateUrl") & "Update.exe"))
        ' The served body is written as Update.exe in CurrentUser.StorePath, even though starting
        ' it then fails.
        Assert.Equal("installer bytes", File.ReadAllText(Path.Combine(CurrentUser.StorePath, "Update.exe")))
        ' So is a download that fails.
        Assert.StartsWith("The update could not be downloaded and started: ", download("http://127.0.0.1:1/Update.exe"))
    End Sub

    <Fact>
    Public Sub OnlyAGreaterBuildIsNewer()
        ' Only the Build part of the assembly version is compared: build + 1 is newer, while equal
        ' and lower builds are not.
        Dim build As Integer = GetType(MDMain).Assembly.GetName().Version.Build
        Assert.True(MDMain.IsNewer(New Update With {.VersionBuild = build + 1}))
        Assert.False(MDMain.IsNewer(New Update With {.VersionBuild = build}))
        Assert.False(MDMain.IsNewer(New Update With {.VersionBuild = build - 1}))
    End Sub

    <Fact>
    Public Sub StartUpCheckShowsANewerUpdateWhoseLinksOpen()
        Dim m As MDMain = TestHost.Main()
        Dim log As String = OpenLog()
        ' The served build is one above the program's, so the update counts as newer.
        Serve("<Update><VersionBuild>" & GetType(MDMain).Assembly.GetName().Version.Build + 1 & "</VersionBuild><DownloadURL>http://dl.example/md.zip</DownloadURL><WhatsNewURL>http://dl.example/new</WhatsNewURL></Update>", "UpdateUrl")
        ' The call runs on the test thread; by the time OnUi runs, Single expects exactly one
        ' frmUpdate to be open.
        m.CheckForUpdate() ' what the start-up thread runs
        OnUi(Sub()
                 Dim f As frmUpdate = Application.OpenForms.OfType(Of frmUpdate).Single()
                 Assert.True(f.Button2.Enabled) ' "Later" is offered: not forced
                 ' Label2's click handler is private and is invoked directly; it is expected to
                 ' open WhatsNewURL as the first log line.
                 f.GetType().GetMethod("Label2_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.Label2, EventArgs.Empty})
                 Assert.True(WaitFor(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length = 1))
                 ' Button1 is expected to dispose the form and open DownloadURL as the second
                 ' line.
                 f.Button1.PerformClick()
                 Assert.True(f.IsDisposed)
                 Assert.True(WaitFor(Function() File.ReadAllLines(log).Length = 2))
                 Assert.Equal({"http://dl.example/new", "http://dl.example/md.zip"}, File.ReadAllLines(log))
             End Sub)
    End Sub

    <Fact>
    Public Sub TodayWindowOpensAndCloseMDTodayClosesIt()
        Dim m As MDMain = TestHost.Main()
        OnUi(Sub()
                 m.ShowMDToday()
                 Assert.True(m.MDTodayWindow.Visible)
                 m.CloseMDToday()
                 ' Closing is expected to dispose the Today window, not just hide it.
                 Assert.True(m.MDTodayWindow.IsDisposed)
             End Sub)
    End Sub
End Class
