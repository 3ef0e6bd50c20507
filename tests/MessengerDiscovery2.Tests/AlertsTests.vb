Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>Alerts and pinned contacts, drawn from the Default skin, on the UI thread.</summary>
Public Class AlertsTests
    ''' <summary>The open alerts, after closing those other tests left; the skin is copied where the program reads it.</summary>
    Private Shared Function Queue() As ArrayList
        ' The user's settings as sign-in makes them: the first use of UserSettings replaces them.
        Dim values As CurrentUserSettings = UserSettings.Values
        Dim m As MDMain = Main()
        Helpers.CopyDirectory(MDMain.DataPath & "/Alert Skins/", m.Alerts.AlertSkinsPath, True)
        ' AlertQueue is private, so it is read by reflection; the field holds a reference, so q is
        ' the live queue and later asserts see alerts being added and closed.
        Dim q As ArrayList = CType(GetType(Alerts).GetField("AlertQueue", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m.Alerts), ArrayList)
        ' Alerts are forms, so closing the ones left by other tests and resetting the style and
        ' sound settings happen on the UI thread, giving each test an empty queue.
        OnUi(Sub()
                 For Each a As Alert In q.ToArray() : a.Close() : Next
                 CurrentUser.Settings.AlertStyle = 0
                 CurrentUser.Settings.AlertSound = False
             End Sub)
        Return q
    End Function

    <Fact>
    Public Sub AnEventShowsAnAlertInTheChosenCornerAndStacksTheNext()
        Dim q As ArrayList = Queue()
        ' A fresh folder for each run; MD_ALERT_PNG_DIR points the program there, and the asserts
        ' below expect a file alert-<window handle>.png for each alert shown.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "md-alerts-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("MD_ALERT_PNG_DIR", dir)
        OnUi(Sub()
                 ' Position 3 is the corner the asserts below check: x = area.Width − 220 − 6 for
                 ' both alerts, y = area.Bottom − 100 for the first, and the second 100 pixels
                 ' higher at area.Bottom − 200.
                 CurrentUser.Settings.AlertPosition = 3
                 ' The working area of the screen that holds an empty rectangle at the origin,
                 ' against which both positions are checked.
                 Dim area As Rectangle = Screen.GetWorkingArea(New Rectangle())
                 MDMain.Instance.Alerts.ShowAlert(ContactHandler.Find("carol@example.com", True), "Signed in")
                 MDMain.Instance.Alerts.ShowAlert(ContactHandler.Find("dave@example.com", True), "Signed in")
                 ' A second event of carol updates her alert and takes no slot.
                 MDMain.Instance.Alerts.ShowAlert(ContactHandler.Find("carol@example.com", True), "Was Available, is now Busy")
                 ' There were three calls but there are two alerts: carol's second event went into
                 ' her existing alert, which stays first in the queue.
                 Assert.Equal(2, q.Count)
                 Dim first As Alert = q(0), second As Alert = q(1)
                 Assert.Equal("Was Available, is now Busy", first.strEvent)
                 Assert.Equal(New Point(area.Width - 220 - 6, area.Bottom - 100), first.Location)
                 Assert.Equal(New Point(area.Width - 220 - 6, area.Bottom - 200), second.Location)
                 Assert.True(File.Exists(Path.Combine(dir, "alert-" & first.Handle.ToInt64() & ".png")))
                 ' A closed alert frees its slot for the next one.
                 first.Close()
                 ' Closing removes the alert from the queue, which leaves dave's alert in region 1
                 ' and region 0 free.
                 Assert.Equal(1, q.Count)
                 MDMain.Instance.Alerts.ShowAlert(ContactHandler.Find("erin@example.com", True), "Signed in")
                 ' The queue is now dave then erin: erin takes the freed region 0, and dave stays
                 ' in region 1 rather than moving down.
                 Assert.Equal(0, CType(q(1), Alert).iRegion)
                 Assert.Equal(1, second.iRegion)
             End Sub)
        ' The alert shows on the screen, at its place, with its picture.
        Dim picture As Bitmap = Nothing, place As Point, shot As New Bitmap(1, 1)
        OnUi(Sub()
                 ' q(0) is now dave's alert, and its saved PNG is the reference for what should be
                 ' on screen.
                 picture = New Bitmap(Path.Combine(dir, "alert-" & CType(q(0), Alert).Handle.ToInt64() & ".png"))
                 place = CType(q(0), Alert).Location
             End Sub)
        ' Polls for up to 50 × 100 ms = 5 s, copying the single screen pixel at (5, 50) inside the
        ' alert until it matches the same pixel of the picture, because drawing may lag the show
        ' call; the assert after the loop reports a mismatch.
        For i As Integer = 1 To 50
            Using g As Graphics = Graphics.FromImage(shot) : g.CopyFromScreen(place.X + 5, place.Y + 50, 0, 0, New Size(1, 1)) : End Using
            If shot.GetPixel(0, 0).ToArgb() = picture.GetPixel(5, 50).ToArgb() Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(picture.GetPixel(5, 50).ToArgb(), shot.GetPixel(0, 0).ToArgb())
        ' A click on an alert opens the conversation in the messenger.
        OpenBridge()
        ' The click handler is private, so it is invoked by reflection with a single left click;
        ' the alert belongs to dave, so the bridge should receive OPENIM for him.
        OnUi(Sub() GetType(Alert).GetMethod("Alert_MouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(q(0), {Nothing, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)}))
        Dim line As String
        ' Other bridge lines may come first, so lines are skipped until one starts with OPENIM.
        Do
            line = BridgeLine()
        Loop Until line.StartsWith("OPENIM")
        Assert.Equal("OPENIM dave@example.com", line)
    End Sub

    <Fact>
    Public Sub FilteredContactsAndTheUsersStatusSuppressAlerts()
        Dim q As ArrayList = Queue()
        OnUi(Sub()
                 Dim frank As Contact = ContactHandler.Find("frank@example.com", True)
                 ' A filter entry is the email followed by a semicolon; with it in place, frank's
                 ' event shows no alert.
                 CurrentUser.Settings.AlertFilter.Add("frank@example.com;")
                 MDMain.Instance.Alerts.ShowAlert(frank, "Signed in")
                 Assert.Equal(0, q.Count)
                 CurrentUser.Settings.AlertFilter.Clear()
                 ' With both settings on, neither BSY nor HDN as the user's status lets an alert
                 ' through.
                 CurrentUser.Settings.NoAlertBusy = True
                 CurrentUser.Settings.NoAlertAppearOffline = True
                 For Each code As String In {"BSY", "HDN"}
                     CurrentUser.StatusCode = code
                     MDMain.Instance.Alerts.ShowAlert(frank, "Signed in")
                     Assert.Equal(0, q.Count)
                 Next
                 ' Away alerts are only kept off when that setting is on.
                 CurrentUser.StatusCode = "AWY"
                 MDMain.Instance.Alerts.ShowAlert(frank, "Signed in")
                 Assert.Equal(1, q.Count)
                 ' Restores the status and settings, because other tests share and read them.
                 CurrentUser.StatusCode = "NLN"
                 CurrentUser.Settings.NoAlertBusy = False
                 CurrentUser.Settings.NoAlertAppearOffline = False
             End Sub)
    End Sub

    <Fact>
    Public Sub PinningKeepsTheContactInTheSettingsAndItsPlaceWhenUnloaded()
        Dim q As ArrayList = Queue()
        OnUi(Sub()
                 Dim grace As Contact = ContactHandler.Find("grace@example.com", True)
                 Dim pins As PinnedContacts = MDMain.Instance.PinnedContacts
                 ' Pin takes the email and records it in the settings' PinnedContactList.
                 pins.Pin(grace.Email)
                 Assert.Contains(grace.Email, CurrentUser.Settings.PinnedContactList)
                 ' An event of a pinned contact updates its pinned window and shows no alert.
                 MDMain.Instance.Alerts.ShowAlert(grace, "Signed in")
                 Assert.Equal(0, q.Count)
                 ' The pinned windows are held in a private list, which is read by reflection.
                 Dim list As List(Of Alert) = CType(GetType(PinnedContacts).GetField("_pinnedContactAlerts", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pins), List(Of Alert))
                 Dim pinned As Alert = list.Single(Function(a) a.Contact Is grace)
                 Assert.Equal("Signed in", pinned.strEvent)
                 ' After the move, unloading stores the window's place on the contact as PinX and
                 ' PinY, so (321, 123) outlives the window.
                 pinned.Location = New Point(321, 123)
                 pins.UnloadPinnedContacts()
                 Assert.Equal(New Point(321, 123), New Point(grace.PinX, grace.PinY))
                 ' Signing in again restores the window at its place.
                 pins.Load()
                 Assert.Equal(New Point(321, 123), list.Single(Function(a) a.Contact Is grace).Location)
                 ' UnPin takes the contact, not the email, and removes both the window and the
                 ' settings entry.
                 pins.UnPin(grace)
                 Assert.DoesNotContain(list, Function(a) a.Contact Is grace)
                 Assert.DoesNotContain(grace.Email, CurrentUser.Settings.PinnedContactList)
             End Sub)
    End Sub
End Class
