''' <summary>
''' Keeps one pinned alert window per contact on the desktop, in step with the pinned e-mail list in
''' the user settings. Pin and UnPin change the saved list and create or close the matching alert.
''' Load reconciles the tracked alerts with that list, and UpdateContactEvent refreshes an alert's
''' event text and visibility. Pin, UpdateContactEvent and Load re-invoke themselves on MDMain's UI
''' thread when called from another thread. Alerts are found by e-mail in a private list, and when
''' OnlyPinOnline is set, an offline contact's alert is hidden rather than closed.
''' </summary>
Public Class PinnedContacts
    Private Delegate Sub DS_Pin(ByVal strEmail As String)

    Public Sub Pin(ByVal strEmail As String)
        ' Invoke runs Pin again on the UI thread and waits for it, so the code below only ever
        ' runs on that thread.
        If MDMain.Instance.InvokeRequired Then
            Dim d As New DS_Pin(AddressOf Pin)
            MDMain.Instance.Invoke(d, New Object() {strEmail})
            Exit Sub
        End If


        Dim Contact As Contact = ContactHandler.Find(strEmail, True)
        ' A contact already on the saved list is left alone, so repeated calls create no second
        ' alert.
        If IsPinned(Contact) Then Exit Sub

        CurrentUser.Settings.PinnedContactList.Add(Contact.Email)
        UserSettings.Save()

        Dim nextAlert As New Alert(MDMain.Instance)
        nextAlert.Visible = False
        nextAlert.Contact = Contact
        nextAlert.mMain = MDMain.Instance
        nextAlert.strEvent = ""
        nextAlert.strSkin = CurrentUser.Settings.AlertSkin
        nextAlert.Left = 0
        nextAlert.Top = 0
        nextAlert.bPinned = True
        _pinnedContactAlerts.Add(nextAlert)

        ' Random location
        Dim WorkingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' Rnd() is in [0,1), so Left lands between 1 and the screen width before clamping. With a
        ' 1920-wide area, a 300-wide alert and Rnd() = 0.9, Left is 1729 and is clamped to 1620,
        ' keeping the alert fully on screen.
        nextAlert.Left = CInt(Rnd() * WorkingArea.Width + 1)
        nextAlert.Top = CInt(Rnd() * WorkingArea.Height + 1)
        If nextAlert.Left < 0 Then nextAlert.Left = 0
        If nextAlert.Left > WorkingArea.Width - nextAlert.Width Then nextAlert.Left = WorkingArea.Width - nextAlert.Width
        If nextAlert.Top < 0 Then nextAlert.Top = 0
        If nextAlert.Top > WorkingArea.Height - nextAlert.Height Then nextAlert.Top = WorkingArea.Height - nextAlert.Height

        nextAlert.ShowAlert(False)

        ' The alert is shown first and then hidden while the contact is offline, so
        ' UpdateContactEvent or Load can reveal it later.
        If CurrentUser.Settings.OnlyPinOnline = True Then
            If Contact.Status = Contact.Statuses.Offline Then
                nextAlert.Visible = False
            End If
        End If

        Try
            If Not MDMain.Instance.CurrentContactsWindow Is Nothing Then
                If MDMain.Instance.CurrentContactsWindow.IsDisposed = False Then
                    ' Only a live contacts window that has this contact selected is relabelled; if
                    ' nothing is selected the access throws and the Catch ignores it.
                    If MDMain.Instance.CurrentContactsWindow.SelectedContact.Email = strEmail Then
                        MDMain.Instance.CurrentContactsWindow.ContactButton(3).Text = Language.Contacts("Unpin", "Unpin")
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UnPin(ByVal Contact As Contact)
        ' Unlike Pin, this runs on the calling thread. The first alert with a matching e-mail is
        ' closed, and the e-mail leaves the saved list only after the button label is updated.
        If IsPinned(Contact.Email) = False Then Exit Sub

        Dim nextPinnedContactAlert As Alert = Nothing
        For Each Alert As Alert In _pinnedContactAlerts
            If Alert.Contact.Email = Contact.Email Then
                nextPinnedContactAlert = Alert
                Exit For
            End If
        Next

        If nextPinnedContactAlert IsNot Nothing Then
            _pinnedContactAlerts.Remove(nextPinnedContactAlert)
            nextPinnedContactAlert.Close()
        End If

        Try
            If Not MDMain.Instance.CurrentContactsWindow Is Nothing Then
                If MDMain.Instance.CurrentContactsWindow.IsDisposed = False Then
                    If MDMain.Instance.CurrentContactsWindow.SelectedContact.Email = Contact.Email Then
                        MDMain.Instance.CurrentContactsWindow.ContactButton(3).Text = Language.Contacts("Pin", "Pin")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        CurrentUser.Settings.PinnedContactList.Remove(Contact.Email)
        UserSettings.Save()
    End Sub

    ''' <summary>
    ''' Drops an alert from the tracked list without closing it or changing the saved e-mail list.
    ''' </summary>
    Public Sub RemovePinnedContactFromList(ByVal aAlert As Alert)
        _pinnedContactAlerts.Remove(aAlert)
    End Sub

    Public Function IsPinned(ByVal Contact As Contact) As Boolean
        ' Nothing converts to False for a Boolean, so a null contact counts as not pinned.
        If Contact Is Nothing Then Return Nothing
        Return CurrentUser.Settings.PinnedContactList.Contains(Contact.Email)
    End Function

    Public Function IsPinned(ByVal strEmail As String) As Boolean
        Return CurrentUser.Settings.PinnedContactList.Contains(strEmail)
    End Function

    Private Delegate Sub DS_UpdateContactEvent(ByVal Contact As Contact, ByVal strEvent As String)

    ''' <summary>
    ''' Every tracked alert for the contact gets the new event text and is redrawn and shown. An
    ''' offline contact's alert is hidden instead when OnlyPinOnline is set, and errors are reported
    ''' in a message box.
    ''' </summary>
    Public Function UpdateContactEvent(ByVal Contact As Contact, ByVal strEvent As String) As Boolean
        Try
            If MDMain.Instance.InvokeRequired Then
                Dim d As New DS_UpdateContactEvent(AddressOf UpdateContactEvent)
                MDMain.Instance.Invoke(d, New Object() {Contact, strEvent})
                Exit Function
            End If

            For Each Alert As Alert In _pinnedContactAlerts
                If Alert.Contact.Email = Contact.Email Then
                    Alert.strEvent = strEvent
                    Alert.Redraw()
                    If Contact.Status = Contact.Statuses.Offline Then
                        If CurrentUser.Settings.OnlyPinOnline = True Then Alert.Visible = False
                    Else
                        Alert.Visible = True
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("UpdateContactEvent error: " + ex.Message + ex.StackTrace)
        End Try
    End Function

    Private Delegate Sub DS_LoadPinnedContacts()

    Public Sub Load()
        Try
            If MDMain.Instance.InvokeRequired Then
                Dim d As New DS_LoadPinnedContacts(AddressOf Load)
                MDMain.Instance.Invoke(d)
                Exit Sub
            End If

            If CurrentUser.Settings Is Nothing Then Exit Sub
            If CurrentUser.Settings.PinnedContactList Is Nothing Then Exit Sub

            ' Unpin removed
            Dim arrayRemove As New ArrayList
            ' Alerts whose e-mail has left the saved list are collected first and closed after the
            ' scan, so Close never runs inside the enumeration of the tracked list.
            For Each Alert As Alert In _pinnedContactAlerts
                ' Unpin removed contact
                If IsPinned(Alert.Contact.Email) = False Then
                    arrayRemove.Add(Alert)
                End If
            Next
            For Each Alert As Alert In arrayRemove
                Alert.Close()
            Next

            ' For each saved e-mail, existing alerts only get their visibility refreshed; an
            ' e-mail with no alert gets a new one.
            For Each strEmail As String In CurrentUser.Settings.PinnedContactList
                Dim Found As Boolean = False
                For Each Alert As Alert In _pinnedContactAlerts
                    If Alert.Contact.Email = strEmail Then
                        Dim PinnedContact As Contact = ContactHandler.Find(strEmail, True)
                        If PinnedContact.Status = Contact.Statuses.Offline Then
                            If CurrentUser.Settings.OnlyPinOnline = True Then
                                Alert.Visible = False
                            Else
                                Alert.Visible = True
                            End If
                        Else
                            Alert.Visible = True
                        End If

                        Found = True
                    End If
                Next

                ' Not found, create new
                If Found = False Then
                    Dim nextAlert As New Alert(MDMain.Instance)
                    Dim nextContact As Contact = ContactHandler.Find(strEmail, True)
                    nextAlert.Contact = nextContact
                    nextAlert.mMain = MDMain.Instance
                    nextAlert.strEvent = Nothing

                    ' random location
                    nextAlert.Left = nextContact.PinX
                    nextAlert.Top = nextContact.PinY

                    ' PinX and PinY both -1 means no saved position, so the same random placement
                    ' as in Pin is used; any other pair is used as is.
                    If nextAlert.Left = -1 And nextAlert.Top = -1 Then
                        Dim WorkingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
                        nextAlert.Left = CInt(Rnd() * WorkingArea.Width + 1)
                        nextAlert.Top = CInt(Rnd() * WorkingArea.Height + 1)
                        If nextAlert.Left < 0 Then nextAlert.Left = 0
                        If nextAlert.Left > WorkingArea.Width - nextAlert.Width Then _
                           nextAlert.Left = WorkingArea.Width - nextAlert.Width
                        If nextAlert.Top < 0 Then nextAlert.Top = 0
                        If nextAlert.Top > WorkingArea.Height - nextAlert.Height Then _
                           nextAlert.Top = WorkingArea.Height - nextAlert.Height
                    End If
                    ' Unlike Pin, which uses the user's alert skin, a restored alert takes the
                    ' contact's own skin.
                    nextAlert.strSkin = nextContact.Skin
                    nextAlert.bPinned = True
                    nextAlert.ShowAlert(False)

                    If CurrentUser.Settings.OnlyPinOnline = True Then
                        If nextContact.Status = Contact.Statuses.Offline Then
                            nextAlert.Visible = False
                        End If
                    End If
                    _pinnedContactAlerts.Add(nextAlert)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub UnloadPinnedContacts()
        ' The copy is iterated so closing an alert cannot alter the list being enumerated; the
        ' tracked list is then emptied regardless.
        Dim arrayUnpin As New List(Of Alert)(_pinnedContactAlerts)
        For Each Alert As Alert In arrayUnpin
            Alert.Close()
        Next
        arrayUnpin.Clear()
        _pinnedContactAlerts.Clear()
    End Sub

    Private _pinnedContactAlerts As New List(Of Alert)
End Class
