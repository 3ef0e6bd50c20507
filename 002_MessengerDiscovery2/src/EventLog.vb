''' <summary>
''' Writes contact events to the event log window, and to the log file when that is on.
''' </summary>
Public Class EventLog
    ''' <summary>
    ''' Matches Log's signature so that Log can post itself to the window's thread.
    ''' </summary>
    Private Delegate Sub DS_Log(ByVal Contact As Contact, ByVal strEvent As String, ByVal Icon As frmEventLog.MD_EVENTLOG_ICON)

    Public Shared Sub Log(ByVal Contact As Contact, ByVal strEvent As String, ByVal Icon As frmEventLog.MD_EVENTLOG_ICON)
        If frmEventLog.Instance Is Nothing OrElse Contact Is Nothing Then Exit Sub
        ' A call from another thread is queued to the window's thread and returns at once. The
        ' queued call re-enters Log and then passes this check.
        If frmEventLog.Instance.InvokeRequired Then
            frmEventLog.Instance.BeginInvoke(New DS_Log(AddressOf Log), Contact, strEvent, Icon)
            Exit Sub
        End If
        Dim strContact As String = Contact.Email
        ' The email is the fallback whenever the display name is empty, even with the display-name
        ' setting on.
        If CurrentUser.Settings.ShowContactBy = MessengerDiscovery2Core.Settings.ShowContactByTypes.DisplayName AndAlso Not String.IsNullOrEmpty(Contact.DisplayFriendlyName) Then strContact = Contact.DisplayFriendlyName
        Dim item As New ListViewItem(Now.ToString("T"))
        item.SubItems.Add(strContact)
        item.SubItems.Add(strEvent)
        item.ImageIndex = Icon
        ' The tag keeps the email whatever text the row shows.
        item.Tag = Contact.Email
        frmEventLog.Instance.lstEvents.Items.Add(item)
        frmEventLog.Instance.RefreshColumns()
        If CurrentUser.Settings.EventLogFile AndAlso Not String.IsNullOrEmpty(CurrentUser.Settings.EventLogFilePath) Then
            Try
                ' Writes one tab-separated line per event: time, shown contact, event. Write
                ' failures are dropped, so logging to the window goes on.
                IO.File.AppendAllText(CurrentUser.Settings.EventLogFilePath, String.Format("{0}" & vbTab & "{1}" & vbTab & "{2}" & vbNewLine, Now, strContact, strEvent))
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' AppearOffline maps to the offline icon, and Idle, BeRightBack and OutToLunch map to the away
    ''' icon. An unknown or Nothing code gives the offline icon.
    ''' </summary>
    Public Shared Function StatusCodeToIcon(ByVal strStatusCode As String) As frmEventLog.MD_EVENTLOG_ICON
        Select Case Contact.CodeToStatus(strStatusCode)
            Case Contact.Statuses.Online : Return frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON
            Case Contact.Statuses.Busy, Contact.Statuses.OnThePhone : Return frmEventLog.MD_EVENTLOG_ICON.MD_BUSY_ICON
            Case Contact.Statuses.Offline, Contact.Statuses.AppearOffline : Return frmEventLog.MD_EVENTLOG_ICON.MD_OFFLINE_ICON
            Case Else : Return frmEventLog.MD_EVENTLOG_ICON.MD_AWAY_ICON
        End Select
    End Function
End Class
