Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>The event log window and the contacts window, on the UI thread.</summary>
Public Class ContactsEventLogTests
    ''' <summary>
    ''' Returns the text of one column for every row, in display order, so asserts can compare
    ''' order.
    ''' </summary>
    Private Shared Function Texts(ByVal list As ListView, ByVal column As Integer) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(column).Text).ToArray()
    End Function

    <Fact>
    Public Sub EventsAreLoggedSortedByAColumnAndSearchedByContact()
        Main()
        OnUi(Sub()
                 Dim log As frmEventLog = frmEventLog.Instance
                 log.Show()
                 ' The log is one shared window, so it is cleared first and the asserts see only
                 ' these two events.
                 log.lstEvents.Items.Clear()
                 EventLog.Log(ContactHandler.Find("zed@example.com", True), "Signed in", frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
                 EventLog.Log(ContactHandler.Find("amy@example.com", True), "Signed out", frmEventLog.MD_EVENTLOG_ICON.MD_OFFLINE_ICON)
                 ' Rows keep the order in which events were logged until a column is clicked.
                 Assert.Equal({"zed@example.com", "amy@example.com"}, Texts(log.lstEvents, 1))
                 ' A column click sorts by it; a second click on it reverses the order.
                 Dim click As MethodInfo = GetType(frmEventLog).GetMethod("lstEvents_ColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                 ' The column-click handler is private and is invoked by reflection; column 1
                 ' holds the contact.
                 click.Invoke(log, {log.lstEvents, New ColumnClickEventArgs(1)})
                 Assert.Equal({"amy@example.com", "zed@example.com"}, Texts(log.lstEvents, 1))
                 click.Invoke(log, {log.lstEvents, New ColumnClickEventArgs(1)})
                 Assert.Equal({"zed@example.com", "amy@example.com"}, Texts(log.lstEvents, 1))
                 ' The search matches the contact column, ignoring case.
                 log.ShowEventsFor("AMY")
                 Assert.True(log.lstResults.Visible)
                 Assert.Equal({"Signed out"}, Texts(log.lstResults, 2))
                 log.ShowEventsFor("nobody")
                 ' When nothing matches, the results list carries a "No events found." row,
                 ' checked at row 1, column 1.
                 Assert.Equal("No events found.", log.lstResults.Items(1).SubItems(1).Text)
                 ' Closing only hides the window.
                 log.Close()
                 Assert.False(log.IsDisposed)
                 Assert.False(log.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub ContactsWindowShowsTheVersionFiltersByEmailAndRemovesAContact()
        Main()
        OnUi(Sub()
                 Dim kim As Contact = ContactHandler.Find("kim@example.com", True)
                 Dim lou As Contact = ContactHandler.Find("lou@example.com", True)
                 ' 268435456 is 2^28, and the client id's bits from 28 up give the version. Kim's
                 ' gives 2, shown as 6.1, and lou's 7 × 2^28 \ 2 = 939524096 gives 3, shown as
                 ' 6.2.
                 kim.ClientID = 2L * 268435456
                 lou.ClientID = 7L * 268435456 \ 2
                 Dim w As New frmContacts
                 ' The email is matched ignoring case. The list loads asynchronously, so messages
                 ' are pumped for up to 10 s until loading is done.
                 w.ShowContact("KIM@example.com")
                 Dim until As Date = Now.AddSeconds(10)
                 Do While w.Contacts.AsyncLoading AndAlso Now < until
                     Pump(20)
                 Loop
                 Assert.Same(kim, w.SelectedContact)
                 Assert.EndsWith(" 6.1", w.MessengerVersion.Text)
                 ' Pinning or unpinning the shown contact elsewhere (its alert) relabels the pin button.
                 Helpers.CopyDirectory(MDMain.DataPath & "/Alert Skins/", Main().Alerts.AlertSkinsPath, True)
                 Main().CurrentContactsWindow = w
                 Main().PinnedContacts.Pin(kim.Email)
                 Assert.Equal("Unpin", w.ContactButton(3).Text)
                 Main().PinnedContacts.UnPin(kim)
                 Assert.Equal("Pin", w.ContactButton(3).Text)
                 ' The version is the top bits: 3.5 gives 3.
                 w.Contacts.Items.Cast(Of ListViewItem).Single(Function(i) i.Tag Is lou).Selected = True
                 Assert.EndsWith(" 6.2", w.MessengerVersion.Text)
                 Dim names() As String = Texts(w.Contacts, 0)
                 ' Rows are ordered by the first column in the current culture's sort order.
                 Assert.Equal(names.OrderBy(Function(n) n, StringComparer.CurrentCulture).ToArray(), names)
                 ' The filter matches emails ignoring case.
                 w.Contacts.Filter = "LOU@"
                 Assert.Equal({"lou@example.com"}, Texts(w.Contacts, 0))
                 w.Contacts.Filter = ""
                 ' Removing kim leaves lou's row in place.
                 w.Contacts.RemoveFromList(kim)
                 Assert.DoesNotContain(w.Contacts.Items.Cast(Of ListViewItem), Function(i) i.Tag Is kim)
                 Assert.Contains(w.Contacts.Items.Cast(Of ListViewItem), Function(i) i.Tag Is lou)
                 w.Close()
                 ' A window that cannot be built (here the messenger's colour is unreadable) reports why.
                 CurrentUser.Email = "me@example.com"
                 Dim key As String = "Software\Microsoft\MSNMessenger\PerPassportSettings\" & Helpers.getUserId(CurrentUser.Email)
                 Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key).SetValue("MainWndLastColor", "blue")
                 Try
                     Assert.ThrowsAny(Of Exception)(Function() New frmContacts)
                 Finally
                     Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(key)
                 End Try
             End Sub)
    End Sub
End Class
