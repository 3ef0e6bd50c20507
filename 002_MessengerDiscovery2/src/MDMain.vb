Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Configuration

''' <summary>
''' The hidden main form: it owns the tray icon and its menus, and relays every messenger client
''' connection made to the discovery port to the server, through a WLMConnection.
''' </summary>
Public Class MDMain
    ''' <summary>
    ''' Set by the constructor, so other classes reach the single main form through it once the form
    ''' is made.
    ''' </summary>
    Public Shared Instance As MDMain
    ''' <summary>The Data folder shipped beside the program.</summary>
    Public Shared ReadOnly DataPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(MDMain).Assembly.Location), "Data")

    Public Alerts As Alerts
    Public PinnedContacts As PinnedContacts
    Public FBWindow As FacebookWindow
    Public FBChat As FacebookChat.FacebookChat
    Public FBContacts As FacebookChat.FacebookContacts
    Public CurrentSettingsWindow As frmSettings
    Public CurrentContactsWindow As frmContacts
    Public MainConnection As WLMConnection
    ''' <summary>
    ''' The auto-unblock timer does nothing while this is False.
    ''' </summary>
    Public Property Online As Boolean
    Public MSNPVer As Integer
    Public AllowEvents As Boolean
    Public USROKStart As Boolean
    ''' <summary>Where the next accepted connection goes; DataParser moves it on XFR and RNG.</summary>
    Public CacheIP As String = ConfigurationManager.AppSettings("ServerHost")
    ''' <summary>
    ''' ServerHost and ServerPort give the default destination; AcceptClients returns to it after
    ''' each accepted connection.
    ''' </summary>
    Public CachePort As Integer = CInt(ConfigurationManager.AppSettings("ServerPort"))
    ''' <summary>Minutes left of appearing offline after sign-in; 0 is none.</summary>
    Public SignInOfflineInterval As Integer

    Private Listener As TcpListener
    ''' <summary>
    ''' Ticks once a minute from creation, and each tick takes one minute off SignInOfflineInterval.
    ''' </summary>
    Friend WithEvents tmrSignInOffline As New System.Windows.Forms.Timer With {.Interval = 60000, .Enabled = True}

    Public Sub New()
        InitializeComponent()
        ' Instance is set right after the designer setup, so it is ready before Load runs.
        Instance = Me
    End Sub

    Private Sub MDMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        TrayMenu.Icon = My.Resources.TrayIcon_Offline
        TrayMenu.Visible = MessengerDiscovery2Core.Settings.values.MDTrayMenu
        Alerts = New Alerts
        PinnedContacts = New PinnedContacts
        Dim EventLogWindow As New frmEventLog
        Language.Refreshlanguage()
        WLMAPI.HookEvents()
        PluginHandler.LoadPlugins()
        ' Only loopback connections are taken, so only programs on this machine reach the relay.
        Listener = New TcpListener(IPAddress.Loopback, MessengerDiscovery2Core.SharedValues.DiscoveryPort)
        Listener.Start()
        ' Accepting blocks, so it runs on its own background thread, which does not keep the
        ' process alive at exit.
        Dim AcceptThread As New Thread(AddressOf AcceptClients)
        AcceptThread.IsBackground = True
        AcceptThread.Start()
        StartUpdateCheck()
        CreateFacebookBar()
    End Sub

    Private Sub MDMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' The form is hidden as soon as it is shown, so only the tray icon is seen.
        Hide()
    End Sub

    ''' <summary>
    ''' Each client gets its own connection to where CacheIP and CachePort point now. A redirect holds
    ''' for the one connection it announces; the next (a sign-in) goes to the server in the settings.
    ''' </summary>
    Private Sub AcceptClients()
        ' The loop never ends. A failure to accept or to reach the server is written to the
        ' console, and the next client is awaited.
        Do
            Try
                Dim Client As TcpClient = Listener.AcceptTcpClient()
                ' The server is dialed with the redirect target before the values are reset. After
                ' a redirect to host H and port P, this client goes to H:P and the next one goes
                ' back to ServerHost:ServerPort.
                Dim Server As New TcpClient(CacheIP, CachePort)
                CacheIP = ConfigurationManager.AppSettings("ServerHost")
                CachePort = CInt(ConfigurationManager.AppSettings("ServerPort"))
                ' The connection is started but not kept here; its own threads carry the traffic.
                Dim Connection As New WLMConnection(Client, Server)
                Connection.StartTransferTheads()
            Catch ex As Exception
                Console.WriteLine("Relay: " & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>Counts down the minutes of appearing offline after sign-in (RaiseSignIn restarts it), then comes online.</summary>
    Private Sub tmrSignInOffline_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrSignInOffline.Tick
        ' With 0 or less the tick does nothing. Starting from 3, the ticks leave 2, then 1, then
        ' 0, and that third tick, about three minutes in, sets the status online.
        If SignInOfflineInterval <= 0 Then Exit Sub
        SignInOfflineInterval -= 1
        If SignInOfflineInterval = 0 Then WLMAPI.ChangeStatus(MessengerDiscovery2Core.MessengerAPI.Wrapper.WLMStatus.WLMStatus_Online)
    End Sub

    Public Sub ShowSettings(ByVal intCategory As Integer, ByVal intSubCategory As Integer)
        ' A closed window is disposed, so a new one is made; an open one is reused and brought
        ' forward.
        If CurrentSettingsWindow Is Nothing OrElse CurrentSettingsWindow.IsDisposed Then CurrentSettingsWindow = New frmSettings
        CurrentSettingsWindow.ShowSettings(intCategory, intSubCategory)
        CurrentSettingsWindow.Show()
        CurrentSettingsWindow.BringToFront()
    End Sub

    ''' <summary>Marks this window as holding a Facebook session, so another instance does not sign in twice.</summary>
    Public Sub SetCurrentFacebook(ByVal strEmail As String, ByVal blSignedIn As Boolean)
        ' The flag is a window property on this form's handle. It is named by the lowercased
        ' email, so the match ignores case, and 1 means signed in.
        SetProp(Handle.ToInt32, "MDFacebook:" & strEmail.ToLower, If(blSignedIn, 1, 0))
    End Sub

    Public Function GetCurrentFacebook(ByVal hwnd As IntPtr, ByVal strEmail As String) As Boolean
        ' Reads the same property from any window handle, so another instance's main form can be
        ' asked. Zero, including a missing property, counts as not signed in.
        Return GetProp(hwnd.ToInt32, "MDFacebook:" & strEmail.ToLower) <> 0
    End Function

    Public Sub CloseMDToday()
        If MDTodayWindow IsNot Nothing AndAlso Not MDTodayWindow.IsDisposed Then MDTodayWindow.Close()
    End Sub

    Private Sub Menu_EventLog_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Menu_EventLog.Click
        frmEventLog.Instance.Show()
        frmEventLog.Instance.BringToFront()
    End Sub

    Private Sub ContactsToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContactsToolStripMenuItem1.Click
        If CurrentContactsWindow Is Nothing OrElse CurrentContactsWindow.IsDisposed Then CurrentContactsWindow = New frmContacts
        CurrentContactsWindow.Show()
        CurrentContactsWindow.BringToFront()
    End Sub

    Private Sub GeneralSettingsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GeneralSettingsToolStripMenuItem.Click
        ShowSettings(SettingsForms.General_settings, 0)
    End Sub

    Private Sub AccountSettingsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AccountSettingsToolStripMenuItem.Click
        ShowSettings(SettingsForms.Facebook_settings, 1)
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem1.Click
        ' The recorder is tied to the messenger contact list window and to the user's own email.
        Dim Recorder As New WebcamRecorder(MessengerDiscovery2Core.MessengerWindows.ContactListWindowHandle.ToInt64, CurrentUser.Email)
        Recorder.Show()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AboutToolStripMenuItem.Click
        Dim About As New frmEasterEgg
        About.Show()
    End Sub

    ''' <summary>The Today window, shown at each sign-in and from the tray menu.</summary>
    Public MDTodayWindow As frmMDToday

    Public Sub ShowMDToday()
        If MDTodayWindow Is Nothing OrElse MDTodayWindow.IsDisposed Then MDTodayWindow = New frmMDToday
        MDTodayWindow.Show()
        MDTodayWindow.BringToFront()
    End Sub

    Private Sub MessengerDiscoveryTodayToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MessengerDiscoveryTodayToolStripMenuItem.Click
        ShowMDToday()
    End Sub

    Private Sub HomeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HomeToolStripMenuItem.Click, MessengerDiscoveryHomeToolStripMenuItem.Click
        Helpers.OpenURL(ConfigurationManager.AppSettings("HomeUrl"))
    End Sub

    Private Sub MessenegrDiscoveryTodayToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MessenegrDiscoveryTodayToolStripMenuItem.Click
        Helpers.OpenURL(ConfigurationManager.AppSettings("TodayUrl"))
    End Sub

    Private Sub MessengerDisToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MessengerDisToolStripMenuItem.Click
        Helpers.OpenURL(ConfigurationManager.AppSettings("ForumsUrl"))
    End Sub

    Private Sub StartUpdateCheck()
        Dim UpdateThread As New Thread(AddressOf CheckForUpdate)
        UpdateThread.IsBackground = True
        UpdateThread.Start()
    End Sub

    ''' <summary>Fetches the update record and offers it (forced when ForceUpdate) when its build is newer than this one.</summary>
    Public Sub CheckForUpdate()
        Try
            Dim Record As Global.MessengerDiscovery2.Update
            ' Runs on the background thread started by StartUpdateCheck. Any network or XML error
            ' is written to the console and ends the check.
            Using Response As WebResponse = WebRequest.Create(ConfigurationManager.AppSettings("UpdateUrl")).GetResponse()
                Record = CType(New Xml.Serialization.XmlSerializer(GetType(Global.MessengerDiscovery2.Update)).Deserialize(Response.GetResponseStream()), Global.MessengerDiscovery2.Update)
            End Using
            ' The update form is made through Invoke, so it belongs to the UI thread that owns
            ' this form.
            If IsNewer(Record) Then Invoke(New MethodInvoker(Sub() Call New frmUpdate(Me, Record.DownloadURL, Record.WhatsNewURL, Record.ForceUpdate).Show()))
        Catch ex As Exception
            Console.WriteLine("Update check: " & ex.Message)
        End Try
    End Sub

    Public Shared Function IsNewer(ByVal Record As Global.MessengerDiscovery2.Update) As Boolean
        ' Only build numbers are compared, whatever the other version parts are. A record with
        ' build 120 is newer than a running build 118; an equal build is not.
        Return Record.VersionBuild > My.Application.Info.Version.Build
    End Function

    Private Sub MDMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Hiding the tray icon on close keeps it from lingering in the notification area.
        TrayMenu.Visible = False
    End Sub

    ''' <summary>
    ''' Ticks each second, so an unblock happens close to its stored time.
    ''' </summary>
    Private WithEvents tmrAutoUnblock As New System.Windows.Forms.Timer With {.Interval = 1000, .Enabled = True}

    ''' <summary>Unblocks each contact of the user's AutoUnblockList (filled by frmUnblock) once its UnblockDateTime has passed.</summary>
    Private Sub tmrAutoUnblock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAutoUnblock.Tick
        If Not Online OrElse CurrentUser.Settings Is Nothing Then Exit Sub
        ' ToArray copies the list first, because entries are removed inside the loop.
        For Each strEmail As String In CurrentUser.Settings.AutoUnblockList.ToArray()
            ' Find with create True adds an unknown email to the contacts, so it never returns
            ' Nothing here. A new contact's UnblockDateTime is Date's default, which has passed,
            ' so such a contact is unblocked at once.
            If ContactHandler.Find(strEmail, True).UnblockDateTime <= Now Then
                WLMAPI.Block(strEmail, False)
                CurrentUser.Settings.AutoUnblockList.Remove(strEmail)
                ' Saved after each removal, so an address already unblocked is not tried again
                ' after a restart.
                UserSettings.Save()
            End If
        Next
    End Sub

    ''' <summary>The Facebook bar, made at start while the bar setting is on; the messenger window sets its height.</summary>
    Private Sub CreateFacebookBar()
        If Not MessengerDiscovery2Core.Settings.values.ShowMDBar Then Exit Sub
        FBWindow = New FacebookWindow
        ' Placed manually at the screen's top-left with a starting height of 35 pixels, until
        ' MDBarHeightChanged reports the real height.
        FBWindow.StartPosition = FormStartPosition.Manual
        FBWindow.Location = New Point(0, 0)
        FBWindow.Height = 35
        AddHandler MessengerDiscovery2Core.SharedValues.MDBarHeightChanged, AddressOf MDBarHeightChanged
        FBWindow.Show()
    End Sub

    Private Sub MDBarHeightChanged(ByVal Height As Integer)
        If FBWindow Is Nothing OrElse FBWindow.IsDisposed Then Exit Sub
        ' The event may arrive off the UI thread. The call is then queued to the bar's thread and
        ' re-enters with the same height.
        If FBWindow.InvokeRequired Then FBWindow.BeginInvoke(New Action(Of Integer)(AddressOf MDBarHeightChanged), Height) : Exit Sub
        FBWindow.Height = Height
    End Sub

    ''' <summary>Signs in to Facebook, or signs out (or cancels a sign-in under way).</summary>
    Private Sub SignInOutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SignInOutToolStripMenuItem.Click
        If FBWindow Is Nothing Then Exit Sub
        ' FBChat being Nothing means no session or sign-in is under way, so the click signs in.
        ' Otherwise HasClickedSignOut is set before FBChatSignOut runs.
        If FBWindow.FBChat Is Nothing Then
            FBWindow.FBChatSignIn()
        Else
            FBWindow.HasClickedSignOut = True
            FBWindow.FBChatSignOut()
        End If
    End Sub
End Class
