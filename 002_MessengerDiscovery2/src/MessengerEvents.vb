' Receives notifications from the messenger connections, applies the signed-in user's settings to
' them (event log entries, alerts, message rewriting or cancelling), and then, in most methods,
' raises a matching Shared event for other subscribers. Several methods check InvokeRequired and,
' through a private delegate of the same signature, rerun themselves on the main window's thread.
' RaiseSignIn and RaiseSignOut are guarded by MDMain.Instance.Online, so each body runs once per
' change of that flag. They copy the nickname history between the per-user settings and the shared
' core settings in opposite directions. Raise_ParseCommand handles chat commands and passes
' unknown ones to PluginHandler.
Imports System.Runtime.InteropServices
Public Class MessengerEvents
    ''' <summary>
    ''' Says which property changed; used both for the user's own changes and for contacts' changes.
    ''' </summary>
    Enum ContactProperty
        Status = 1
        FriendlyName = 2
        PersonalMessage = 3
        CurrentMusic = 4
    End Enum

    Private Declare Auto Function SetWindowText Lib "user32" (ByVal hWnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByVal lpstring As String) As Boolean

    ''' <summary>
    ''' Used by Event_BlockContact to push the unblock window in front of other applications.
    ''' </summary>
    Private Declare Auto Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean


    Public Shared Event SignIn()

    Public Shared Event BeginSignIn()

    Public Shared Event CancelSignIn()

    Public Shared Event FacebookSignIn()

    Public Shared Event FacebookSignOut()

    Public Shared Event FacebookIMWindowOpened(ByVal window As FacebookIMWindow)

    ''' <summary>
    ''' Matches RaiseSignIn's signature so that method can pass itself to Invoke.
    ''' </summary>
    Private Delegate Sub DS_Event_SignIn()


    ''' <summary>
    ''' RaiseEvent calls the handlers in order, so an exception from one handler stops the later
    ''' ones; here that exception is discarded instead of reaching the caller.
    ''' </summary>
    Friend Shared Sub RaiseFacebookSignIn()
        Try
            RaiseEvent FacebookSignIn()
        Catch ex As Exception

        End Try
    End Sub

    Friend Shared Sub RaiseFacebookSignOut()
        Try
            RaiseEvent FacebookSignOut()
        Catch ex As Exception

        End Try
    End Sub

    Friend Shared Sub RaiseFacebookIMWindowOpened(ByVal window As FacebookIMWindow)
        Try
            RaiseEvent FacebookIMWindowOpened(window)
        Catch ex As Exception

        End Try
    End Sub

    Friend Shared Sub Event_ContactSignOut(ByVal Connection As WLMConnection, ByVal Contact As Contact)

        Try
            ' The user's own sign-out leaves before anything else, so ContactSignOut is not raised
            ' for the user.
            If Contact.Email = CurrentUser.Email Then Exit Sub
            ' The status is cleared before logging.
            Contact.StatusCode = Nothing

            Contact.LogEvent(Language.EventLog("SignedOut", "Signed out"), frmEventLog.MD_EVENTLOG_ICON.MD_OFFLINE_ICON)
            If CurrentUser.Settings.Alert_SignOut Then Contact.ShowAlert(Language.EventLog("SignedOut", "Signed out"))
        Catch ex As Exception
            MsgBox("Event_ContactSignOut error: " & ex.Message, MsgBoxStyle.Critical)
        End Try

        ' Outside the Try, so subscribers still hear of the sign-out after a logging or alert
        ' failure has been shown.
        RaiseEvent ContactSignOut(Connection, Contact)
    End Sub

    Public Shared Event ContactSignOut(ByVal Connection As WLMConnection, ByVal Contact As Contact)


    Friend Shared Sub Event_ContactJoinConversation(ByVal Connection As WLMConnection, ByVal Contact As Contact)
        ' Same self filter as the sign-in and sign-out handlers; only other contacts reach
        ' subscribers.
        If Contact.Email = CurrentUser.Email Then Exit Sub
        RaiseEvent ContactJoinConversation(Connection, Contact)
    End Sub

    Public Shared Event ContactJoinConversation(ByVal Connection As WLMConnection, ByVal Contact As Contact)


    Friend Shared Sub Event_ContactSignIn(ByVal Connection As WLMConnection, ByVal Contact As Contact)
        If Contact.Email = CurrentUser.Email Then Exit Sub
        Try
            ' The status code is turned into text for the "{0}" slot. The same text goes to the
            ' log and, if enabled, to the alert.
            Contact.LogEvent(String.Format(Language.EventLog("SignedInAs", "Signed in as {0}"), Language.StatusCodeToString(Contact.StatusCode)), EventLog.StatusCodeToIcon(Contact.StatusCode))
            If CurrentUser.Settings.Alert_SignIn Then Contact.ShowAlert(String.Format(Language.EventLog("SignedInAs", "Signed in as {0}"), Language.StatusCodeToString(Contact.StatusCode)))
        Catch ex As Exception
            MsgBox("Event_ContactSignIn error: " & ex.Message, MsgBoxStyle.Critical)
        End Try
        RaiseEvent ContactSignIn(Connection, Contact)
    End Sub

    Public Shared Event ContactSignIn(ByVal Connection As WLMConnection, ByVal Contact As Contact)


    Friend Shared Sub Event_BlockContact(ByVal Connection As WLMConnection, ByVal Contact As MessengerDiscovery2.Contact)
        Try
            ' From another thread, the call is repeated on the main window's thread with the same
            ' two arguments; Invoke waits until that call ends.
            If MDMain.Instance.InvokeRequired Then
                Dim d As New DS_Event_BlockContact(AddressOf Event_BlockContact)
                MDMain.Instance.Invoke(d, New Object() {Connection, Contact})
            Else
                ' The self check runs only on the UI-thread pass, after marshalling.
                If Contact.Email = CurrentUser.Email Then Exit Sub
                Try

                    Contact.LogEvent(Language.EventLog("UserBlocked", "was blocked"), frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
                    ' With AutoUnblock on, a frmUnblock window for this contact is shown, brought
                    ' to front, and then forced to the foreground through its window handle.
                    If CurrentUser.Settings.AutoUnblock Then
                        Dim wnd As New frmUnblock(MDMain.Instance, Contact)
                        wnd.Show()
                        wnd.BringToFront()
                        SetForegroundWindow(wnd.Handle)
                    End If
                Catch ex As Exception
                    MsgBox("Event_BlockContact error: " & ex.Message, MsgBoxStyle.Critical)
                End Try
                ' Raised even if logging or the window failed. The outer Try discards any
                ' exception a handler throws.
                RaiseEvent BlockContact(Connection, Contact)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Event BlockContact(ByVal Connection As WLMConnection, ByVal Contact As MessengerDiscovery2.Contact)

    Private Delegate Sub DS_Event_BlockContact(ByVal Connection As WLMConnection, ByVal Contact As MessengerDiscovery2.Contact)


    ''' <summary>
    ''' Applies the user's outgoing-message settings before MessageSent is raised. Changes made to
    ''' Message here are what subscribers see.
    ''' </summary>
    Friend Shared Sub Event_MessageSent(ByVal Connection As WLMConnection, ByVal Message As Message)
        Select Case Message.Type
            Case Message.ContentType.Text_Plain
                If CurrentUser.Settings.ChatName <> Nothing Then Message.ChatName = CurrentUser.Settings.ChatName
                If CurrentUser.Settings.RightAlignMessages Then Message.FontRightAlign = True
                ' Capitalizing runs before trimming. " hi" keeps its space as the first character,
                ' so nothing is capitalized, and trimming then gives "hi".
                If CurrentUser.Settings.CapitalizeFirstLetter AndAlso Message.DecodedMessage.Length > 0 Then Message.DecodedMessage = Message.DecodedMessage.Substring(0, 1).ToUpper & Message.DecodedMessage.Substring(1)
                If CurrentUser.Settings.MessageTrim AndAlso Message.DecodedMessage.Length > 0 Then Message.DecodedMessage = Message.DecodedMessage.Trim
                ' The font of each plain-text message sent is stored as the user's current font
                ' settings.
                CurrentUser.Settings.FontName = Message.Font
                CurrentUser.Settings.FontEffect = Message.FontEffect
                CurrentUser.Settings.FontColor = Message.FontColor
                Dim Mem As Contact
                ' Each member listed on the connection has its sent count raised by one per
                ' message.
                For Each Mem In Connection.Members
                    Mem.SentMessageCount += 1
                Next
            Case Message.ContentType.Emoticon, Message.ContentType.AniEmoticon
                If CurrentUser.Settings.EmoticonProtection Then
                    ' Only the exact, case-sensitive attribute text is matched. `<msnobj
                    ' Creator=...` becomes `<msnobj contenttype="P" Creator=...`. A tag already
                    ' holding contenttype="m" has that value changed to "mp" instead. A tag
                    ' already holding "P" is left as is.
                    If Not Message.DecodedMessage.Contains("contenttype=""m""") Then
                        If Not Message.DecodedMessage.Contains("contenttype=""P""") Then Message.DecodedMessage = Message.DecodedMessage.Replace("<msnobj ", "<msnobj contenttype=""P"" ")
                    Else
                        Message.DecodedMessage = Message.DecodedMessage.Replace("contenttype=""m""", "contenttype=""mp""")
                    End If
                End If

            Case Message.ContentType.Control
                ' Recording and typing notices can each be cancelled by their own setting; other
                ' control messages pass unchanged.
                If Message.ControlType = Message.MSGControlType.RecordingUser AndAlso CurrentUser.Settings.NoRecordMessage Then
                    Message.Cancel()
                End If
                If Message.ControlType = Message.MSGControlType.TypingUser AndAlso CurrentUser.Settings.RemoveTypingMessage Then
                    Message.Cancel()
                End If
        End Select

        ' Raised for every message type, including one just cancelled above.
        RaiseEvent MessageSent(Connection, Message)
    End Sub

    ''' <summary>
    ''' The received-message options, then the public event. Flooding is a message from the same
    ''' contact less than half a second after the previous one.
    ''' </summary>
    Friend Shared Sub Event_MessageReceived(ByVal Connection As WLMConnection, ByVal Message As Message)
        ' Only plain text is processed here; every other type goes straight to MessageReceived.
        If Message.Type = Message.ContentType.Text_Plain Then
            Dim From As Contact = ContactHandler.Find(Message.FromEmail, True)
            ' The font of the last plain-text message received is kept on its sender.
            From.FontName = Message.Font
            From.FontEffect = Message.FontEffect
            From.FontColor = Message.FontColor
            From.FontPitch = Message.FontPitch
            From.FontRightAlign = Message.FontRightAlign
            If CurrentUser.Settings.MessageFlood Then
                ' The dictionary is shared across connections, so reads and writes are serialized
                ' on it.
                SyncLock LastReceived
                    Dim Last As Date
                    ' The time is updated even when the message is cancelled. With messages at 0,
                    ' 300 and 900 ms, the second is cancelled (300 < 500) and the third passes
                    ' (900 - 300 = 600).
                    If LastReceived.TryGetValue(From.Email, Last) AndAlso Now.Subtract(Last).TotalMilliseconds < 500 Then Message.Cancel()
                    LastReceived(From.Email) = Now
                End SyncLock
            End If
            ' Drops the sender's effect and sets the colour to "0" on this message only; the
            ' sender's stored font above keeps the original values.
            If CurrentUser.Settings.RemoveReceiveFormat Then
                Message.FontEffect = ""
                Message.FontColor = "0"
            End If
            If CurrentUser.Settings.RAContactMessages Then Message.FontRightAlign = True
            If CurrentUser.Settings.FlashScroll Then
                Helpers.SetScrollLock()
                Helpers.SetScrollLock()
            End If
            ' Counted even when the flood check cancelled the message.
            From.ReceivedMessageCount += 1
        End If

        RaiseEvent MessageReceived(Connection, Message)
    End Sub

    ''' <summary>
    ''' Last plain-text arrival time per sender address. Keys follow the dictionary's default,
    ''' case-sensitive comparison, and no code in this class removes entries.
    ''' </summary>
    Private Shared ReadOnly LastReceived As New Dictionary(Of String, Date)

    Public Shared Event MessageReceived(ByVal Connection As WLMConnection, ByVal Message As Message)

    Public Shared Event MessageSent(ByVal Connection As WLMConnection, ByVal Message As Message)


    ''' <summary>
    ''' Returns True only when an idle status was reverted. In that case nothing is logged and
    ''' UserPropertyChange is not raised. Every other path returns False after raising the event.
    ''' </summary>
    Friend Shared Function Event_UserPropertyChange(ByVal Connection As WLMConnection, ByVal ContactProperty As ContactProperty) As Boolean
        Try
            Select Case ContactProperty
                Case ContactProperty.Status
                    ' With NoIdle set, an automatic change to Idle is undone by restoring the
                    ' previous status code.
                    If CurrentUser.Status = CurrentUser.Statuses.Idle And CurrentUser.Settings.NoIdle Then
                        CurrentUser.StatusCode = CurrentUser.PreviousStatusCode
                        Return True
                    Else
                        ' Logged against the user's own contact entry, as "Was X, is now Y".
                        EventLog.Log(CurrentUser.AsContact, String.Format(Language.EventLog("WasIsNow", "Was {0}, is now {1}"), Language.StatusCodeToString(CurrentUser.PreviousStatusCode), Language.StatusCodeToString(CurrentUser.StatusCode)), EventLog.StatusCodeToIcon(CurrentUser.StatusCode))
                    End If

                Case ContactProperty.FriendlyName
                    EventLog.Log(CurrentUser.AsContact, String.Format(Language.EventLog("FriendlyNameChange", "Is now called ""{0}"""), MessengerDiscovery2.Helpers.RemoveBBCode(CurrentUser.FriendlyName)), frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
                    ' Shifts the nickname history by one, oldest slot first, so each slot copies
                    ' its neighbour before that neighbour is overwritten. For example, history A,
                    ' B, C, D, E, F becomes Z, A, B, C, D, E after renaming to Z; F is dropped.
                    MessengerDiscovery2Core.Settings.values.LastNN6 = MessengerDiscovery2Core.Settings.values.LastNN5
                    MessengerDiscovery2Core.Settings.values.LastNN5 = MessengerDiscovery2Core.Settings.values.LastNN4
                    MessengerDiscovery2Core.Settings.values.LastNN4 = MessengerDiscovery2Core.Settings.values.LastNN3
                    MessengerDiscovery2Core.Settings.values.LastNN3 = MessengerDiscovery2Core.Settings.values.LastNN2
                    MessengerDiscovery2Core.Settings.values.LastNN2 = MessengerDiscovery2Core.Settings.values.LastNN
                    MessengerDiscovery2Core.Settings.values.LastNN = CurrentUser.FriendlyName

            End Select

        Catch ex As Exception
            MsgBox("UserPropertyChange error: " & ex.Message, MsgBoxStyle.Critical)
        End Try

        RaiseEvent UserPropertyChange(Connection, ContactProperty)
    End Function

    Public Shared Event UserPropertyChange(ByVal Connection As WLMConnection, ByVal ContactProperty As ContactProperty)


    ''' <summary>
    ''' blForced picks the "timed out" text over the "closed" text. The alert depends on a setting,
    ''' but the log entry is always written.
    ''' </summary>
    Friend Shared Sub Event_ConversationConnectionClose(ByVal Connection As WLMConnection, ByVal Contact As Contact, ByVal blForced As Boolean)
        Try
            If blForced Then
                If CurrentUser.Settings.Alert_ConversationClosed Then Contact.ShowAlert(Language.EventLog("ConverstionConnectionCloseForced", "Conversation connection timed out"))
                Contact.LogEvent(Language.EventLog("ConverstionConnectionCloseForced", "Conversation connection timed out"), frmEventLog.MD_EVENTLOG_ICON.MD_MSN_CONVERSATION)
            Else
                If CurrentUser.Settings.Alert_ConversationClosed Then Contact.ShowAlert(Language.EventLog("ConverstionConnectionClose", "Conversation connection closed"))
                Contact.LogEvent(Language.EventLog("ConverstionConnectionClose", "Conversation connection closed"), frmEventLog.MD_EVENTLOG_ICON.MD_MSN_CONVERSATION)
            End If

        Catch ex As Exception
            MsgBox("Event_ConversationConnectionClose error: " & ex.Message, MsgBoxStyle.Critical)
        End Try

        RaiseEvent ConversationConnectionClose(Connection, Contact, blForced)
    End Sub

    Public Shared Event ConversationConnectionClose(ByVal Connection As WLMConnection, ByVal Contact As Contact, ByVal blForced As Boolean)


    Friend Shared Sub Event_ConversationConnectionOpen(ByVal Connection As WLMConnection, ByVal Contact As Contact)
        Try
            ' A contact known as offline who opens a conversation is reported as possibly
            ' appearing offline; any other status gets the plain "opened" text.
            If Contact.Status = Contact.Statuses.Offline Then
                If CurrentUser.Settings.Alert_ConversationOpenOffline Then Contact.ShowAlert(Language.EventLog("PossibleOffline", "Is possibly appearing offline"))
                Contact.LogEvent(Language.EventLog("PossibleOffline", "Is possibly appearing offline"), frmEventLog.MD_EVENTLOG_ICON.MD_MSN_CONVERSATION)
            Else
                If CurrentUser.Settings.Alert_ConversationOpen Then Contact.ShowAlert(Language.EventLog("ConverstionConnectionOpen", "A conversation connection has opened"))
                Contact.LogEvent(Language.EventLog("ConverstionConnectionOpen", "A conversation connection has opened"), frmEventLog.MD_EVENTLOG_ICON.MD_MSN_CONVERSATION)
            End If

        Catch ex As Exception
            MsgBox("Event_ConversationConnection error: " & ex.Message, MsgBoxStyle.Critical)
        End Try

        RaiseEvent ConversationConnectionOpen(Connection, Contact)
    End Sub

    Public Shared Event ConversationConnectionOpen(ByVal Connection As WLMConnection, ByVal Contact As Contact)


    Friend Shared Sub Event_ContactInitialize(ByVal Connection As WLMConnection, ByVal Contact As Contact)
        ' Pinned contacts get their display refreshed when their contact is initialized; others
        ' are left alone.
        If MDMain.Instance.PinnedContacts.IsPinned(Contact.Email) Then MDMain.Instance.PinnedContacts.UpdateContactEvent(Contact, Nothing)
        RaiseEvent ContactInitialize(Connection, Contact)
    End Sub

    Public Shared Event ContactInitialize(ByVal Connection As WLMConnection, ByVal Contact As Contact)


    ''' <summary>
    ''' Undoes what RaiseSignOut does: the user's settings load, the tray shows the user, the event
    ''' log and pinned contacts come back, and SignIn is raised for the Facebook bar.
    ''' </summary>
    Friend Shared Sub RaiseSignIn()
        Try
            If MDMain.Instance.InvokeRequired Then
                ' The marshalled call reruns this whole method on the UI thread, and Exit Sub
                ' stops the original call from running it a second time.
                MDMain.Instance.Invoke(New DS_Event_SignIn(AddressOf RaiseSignIn))
                Exit Sub
            End If
            ' A repeated sign-in while already online does nothing.
            If MDMain.Instance.Online Then Exit Sub
            ' Must come first: every CurrentUser.Settings value read below comes from this load.
            UserSettings.Load(CurrentUser.Email)
            MDMain.Instance.Online = True
            ' The reverse of the copy in RaiseSignOut: the saved per-user nickname history is put
            ' into the shared settings that Event_UserPropertyChange shifts.
            MessengerDiscovery2Core.Settings.values.LastNN6 = CurrentUser.Settings.LastNN6
            MessengerDiscovery2Core.Settings.values.LastNN5 = CurrentUser.Settings.LastNN5
            MessengerDiscovery2Core.Settings.values.LastNN4 = CurrentUser.Settings.LastNN4
            MessengerDiscovery2Core.Settings.values.LastNN3 = CurrentUser.Settings.LastNN3
            MessengerDiscovery2Core.Settings.values.LastNN2 = CurrentUser.Settings.LastNN2
            MessengerDiscovery2Core.Settings.values.LastNN = CurrentUser.Settings.LastNN

            CurrentUser.AsContact.LogEvent(Language.EventLog("SignedIn", "Signed in"), frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
            ' A tray text is at most 63 characters, so a long address is cut.
            MDMain.Instance.TrayMenu.Text = Left("MessengerDiscovery 2 - " & CurrentUser.Email, 63)
            MDMain.Instance.TrayMenu.Icon = My.Resources.TrayIcon_Online
            frmEventLog.Instance.TopMost = CurrentUser.Settings.EventLogOnTop
            If CurrentUser.Settings.EventLogOnTop Then frmEventLog.Instance.Show()
            MDMain.Instance.PinnedContacts.Load()

            ' Appearing offline for the chosen time: 1, 5, 10, 15 or 30 minutes.
            Dim Minutes() As Integer = {0, 1, 5, 10, 15, 30}
            ' The setting is an index into Minutes. A value of 3 passes 0 < 3 <= 5 and gives an
            ' interval of 10. A value of 0, or one above 5, leaves the status and timer alone.
            If CurrentUser.Settings.SignInOffline > 0 AndAlso CurrentUser.Settings.SignInOffline <= UBound(Minutes) Then
                MDMain.Instance.SignInOfflineInterval = Minutes(CurrentUser.Settings.SignInOffline)
                ' Stopping first makes the timer count again from the start.
                MDMain.Instance.tmrSignInOffline.Stop()
                MDMain.Instance.tmrSignInOffline.Start()
                WLMAPI.ChangeStatus(MessengerDiscovery2Core.MessengerAPI.Wrapper.WLMStatus.WLMStatus_InvisibleAppearingOffline)
            End If

            ' The Today window is locked on (see the settings window), whatever value is stored.
            MDMain.Instance.ShowMDToday()
            ' Raised only when the whole sign-in ran without an exception; a failure shows a
            ' message box and SignIn is not raised.
            RaiseEvent SignIn()
        Catch ex As Exception
            MsgBox("RaiseSignIn error: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Friend Shared Sub RaiseSignOut()
        Try
            If MDMain.Instance.InvokeRequired Then
                Dim d As New DS_Event_SignOut(AddressOf RaiseSignOut)
                ' Unlike RaiseSignIn, the Else branch keeps this call from running the body again
                ' after Invoke returns.
                MDMain.Instance.Invoke(d)
            Else
                ' A sign-out while already offline does nothing, so a second notice is harmless.
                If Not MDMain.Instance.Online Then Exit Sub
                MDMain.Instance.MainConnection = Nothing
                MDMain.Instance.Online = False
                ' The shared nickname history is copied into the per-user settings before
                ' UserSettings.Save below, so the history is saved with them.
                CurrentUser.Settings.LastNN6 = MessengerDiscovery2Core.Settings.values.LastNN6
                CurrentUser.Settings.LastNN5 = MessengerDiscovery2Core.Settings.values.LastNN5
                CurrentUser.Settings.LastNN4 = MessengerDiscovery2Core.Settings.values.LastNN4
                CurrentUser.Settings.LastNN3 = MessengerDiscovery2Core.Settings.values.LastNN3
                CurrentUser.Settings.LastNN2 = MessengerDiscovery2Core.Settings.values.LastNN2
                CurrentUser.Settings.LastNN = MessengerDiscovery2Core.Settings.values.LastNN


                CurrentUser.AsContact.LogEvent(Language.EventLog("SignedOut", "Signed out"), frmEventLog.MD_EVENTLOG_ICON.MD_OFFLINE_ICON)
                MDMain.Instance.TrayMenu.Text = "MessengerDiscovery 2"
                MessengerDiscovery2Core.SharedValues.CLCaption = Nothing
                MDMain.Instance.TrayMenu.Icon = My.Resources.TrayIcon_Offline

                ' Each window is closed only if it exists and has not already been disposed.
                If Not IsNothing(MDMain.Instance.CurrentSettingsWindow) AndAlso Not MDMain.Instance.CurrentSettingsWindow.IsDisposed Then MDMain.Instance.CurrentSettingsWindow.Close()
                If Not IsNothing(MDMain.Instance.CurrentContactsWindow) AndAlso Not MDMain.Instance.CurrentContactsWindow.IsDisposed Then MDMain.Instance.CurrentContactsWindow.Close()
                ' With SignOutClear set, the event-log list is emptied. The sign-out entry logged
                ' just above is removed with it.
                If CurrentUser.Settings.SignOutClear Then frmEventLog.Instance.lstEvents.Items.Clear()
                If Not MDMain.Instance.PinnedContacts Is Nothing Then MDMain.Instance.PinnedContacts.UnloadPinnedContacts()
                ' Saves after the history copy and after pinned contacts are unloaded.
                UserSettings.Save()
                frmEventLog.Instance.TopMost = False
                frmEventLog.Instance.Hide()

                MDMain.Instance.CloseMDToday()
                MDMain.Instance.SignInOfflineInterval = 0

                ' Any exception, including one from a SignOut handler, is discarded by the empty
                ' Catch below.
                RaiseEvent SignOut()
            End If
        Catch ex As Exception

        End Try
        ' Runs on every call, whichever branch was taken. When the call was marshalled, the rerun
        ' on the UI thread runs these too.
        GC.Collect()
        GC.Collect()
    End Sub

    Public Shared Event SignOut()

    Private Delegate Sub DS_Event_SignOut()


    ''' <summary>
    ''' A music format that can't be filled is skipped and ContactPropertyChange is still raised.
    ''' Any other failing format or alert reaches the caller and ContactPropertyChange is not raised.
    ''' </summary>
    Public Shared Sub Event_ContactPropertyChange(ByVal Connection As WLMConnection, ByVal Contact As Contact, ByVal ContactProperty As ContactProperty)
        ' Unlike the other handlers this one is Public. The user's own changes are ignored here
        ' and go through Event_UserPropertyChange instead.
        If Contact.Email = CurrentUser.Email Then Exit Sub
        Select Case ContactProperty
            Case ContactProperty.Status
                ' Status, nickname and personal-message changes each use the same text for the
                ' optional alert and for the log entry.
                If CurrentUser.Settings.Alert_StatusChange Then Contact.ShowAlert(String.Format(Language.EventLog("WasIsNow", "Was {0}, is now {1}"), Language.StatusCodeToString(Contact.PreviousStatusCode), Language.StatusCodeToString(Contact.StatusCode)))
                Contact.LogEvent(String.Format(Language.EventLog("WasIsNow", "Was {0}, is now {1}"), Language.StatusCodeToString(Contact.PreviousStatusCode), Language.StatusCodeToString(Contact.StatusCode)), EventLog.StatusCodeToIcon(Contact.StatusCode))
            Case ContactProperty.FriendlyName
                If CurrentUser.Settings.Alert_ContactNickName Then Contact.ShowAlert(String.Format(Language.EventLog("FriendlyNameChange", "Is now called ""{0}"""), Contact.DisplayFriendlyName))
                Contact.LogEvent(String.Format(Language.EventLog("FriendlyNameChange", "Is now called ""{0}"""), Contact.DisplayFriendlyName), frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
            Case ContactProperty.PersonalMessage
                If CurrentUser.Settings.Alert_ContactPSM Then Contact.ShowAlert(String.Format(Language.EventLog("PSMChange", "Changed thier personal message to: ""{0}"""), Contact.PersonalMessage))
                Contact.LogEvent(String.Format(Language.EventLog("PSMChange", "Changed thier personal message to: ""{0}"""), Contact.PersonalMessage), frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
            Case ContactProperty.CurrentMusic
                Try
                    If CurrentUser.Settings.Alert_ContactMusic Then
                        ' The template is formatted twice. First CurrentMediaFormat fills {0}, then
                        ' song, artist and album fill the placeholders that format brings in. With
                        ' the default template and a format of "{0} - {1}", song X and artist Y
                        ' give: Is now listening to "X - Y". A format they can't fill shows and
                        ' logs nothing.
                        Contact.ShowAlert(String.Format(String.Format(Language.EventLog("MusicChange", "Is now listening to ""{0}"""), Contact.CurrentMediaFormat), Contact.CurrentMediaSong, Contact.CurrentMediaArtist, Contact.CurrentMediaAlbum))
                    End If
                    Contact.LogEvent(String.Format(String.Format(Language.EventLog("MusicChange", "Is now listening to ""{0}"""), Contact.CurrentMediaFormat), Contact.CurrentMediaSong, Contact.CurrentMediaArtist, Contact.CurrentMediaAlbum), frmEventLog.MD_EVENTLOG_ICON.MD_ONLINE_ICON)
                Catch ex As FormatException
                End Try
        End Select

        RaiseEvent ContactPropertyChange(Connection, Contact, ContactProperty)
    End Sub

    Public Shared Event ContactPropertyChange(ByVal Connection As WLMConnection, ByVal Contact As Contact, ByVal ContactProperty As ContactProperty)


    ''' <summary>
    ''' From another thread, the call is rerun on the UI thread and its Boolean result is passed
    ''' back. True means the command was handled here. Any unknown command goes to the plugins,
    ''' whose answer is returned.
    ''' </summary>
    Friend Shared Function Raise_ParseCommand(ByVal strCommand As String, ByVal strParams As String, ByVal Connection As WLMConnection) As Boolean
        If MDMain.Instance.InvokeRequired Then
            Dim d As New DS_Raise_ParseCommand(AddressOf Raise_ParseCommand)
            Return CBool(MDMain.Instance.Invoke(d, New Object() {strCommand, strParams, Connection}))
        End If
        Select Case strCommand
            ' Each case matches either the fixed English command or its localized name from
            ' Language.Commands; the first case that matches wins.
            Case "error", Language.Commands("Error", "error")
                ' The parameters are sent as an action message with "(M) " in front.
                Connection.SendActionMessage("(M) " & strParams, True, True)
                Return True
            Case "dp", "stealdp", "copydp", Language.Commands("CopyDP", "copydp"), Language.Commands("StealDP", "stealdp")
                ' Target selection needs at least one member. With exactly two, the one who is not
                ' the user is chosen. With more than two, a dialog asks. With one member, that
                ' member is taken.
                Dim Target As Contact = Connection.Members(0)
                If Connection.Members.Count = 2 AndAlso Target.Email = CurrentUser.Email Then Target = Connection.Members(1)
                If Connection.Members.Count > 2 Then
                    Dim fChoose As New fContactChoose(Connection)

                    ' The dialog may return Nothing, and the check below then skips the copy.
                    Target = fChoose.Choose(Language.ChooseDialog("CopyDP", "Please choose which contact whose display pic you wish to copy:"), True)

                End If
                If Not Target Is Nothing Then Target.CopyDisplayPicture()
                Return True
            Case "copy", Language.Commands("Copy", "copy")
                Dim Target As Contact = Connection.Members(0)
                If Connection.Members.Count = 2 AndAlso Target.Email = CurrentUser.Email Then Target = Connection.Members(1)
                If Connection.Members.Count > 2 Then
                    Dim fChoose As New fContactChoose(Connection)
                    Target = fChoose.Choose(Language.ChooseDialog("CopyAll", "Please choose which contact whose properties you wish to copy:"), True)
                End If

                If Not Target Is Nothing Then Target.CopyAllProperties()
                Return True

            Case "available", Language.Commands("Available", "available")
                WLMAPI.ChangeStatus(MessengerDiscovery2Core.MessengerAPI.Wrapper.WLMStatus.WLMStatus_Online)
                Return True
            Case "busy", Language.Commands("Busy", "busy")
                WLMAPI.ChangeStatus(MessengerDiscovery2Core.MessengerAPI.Wrapper.WLMStatus.WLMStatus_Busy)
                Return True
            Case "away", Language.Commands("Away", "away")
                WLMAPI.ChangeStatus(MessengerDiscovery2Core.MessengerAPI.Wrapper.WLMStatus.WLMStatus_Away)
                Return True
            Case "offline", Language.Commands("Offline", "offline")
                WLMAPI.ChangeStatus(MessengerDiscovery2Core.MessengerAPI.Wrapper.WLMStatus.WLMStatus_InvisibleAppearingOffline)
                Return True
            Case "signout", Language.Commands("SignOut", "signout")
                WLMAPI.SignOut()
                Return True
            Case "imitate", Language.Commands("Imitate", "imitate")

                Dim Target As Contact = Connection.Members(0)
                If Connection.Members.Count = 2 AndAlso Target.Email = CurrentUser.Email Then Target = Connection.Members(1)

                If Connection.Members.Count > 2 Then
                    Dim fChoose As New fContactChoose(Connection)
                    Target = fChoose.Choose(Language.ChooseDialog("Imitate", "Please choose which contact you wish to imitate:"), True)
                End If

                If Not Target Is Nothing Then
                    ' Sends the parameters with the target's font, colour, effect, pitch and
                    ' alignment. The target's URL-decoded full friendly name is used as the name,
                    ' or the target's address when that name is empty.
                    If String.IsNullOrEmpty(Target.FullFriendlyName) Then Connection.SendMessage(strParams, Target.FontName, Target.FontColor, Target.FontEffect, Target.Email, True, True, Target.FontPitch, Target.FontRightAlign) Else Connection.SendMessage(strParams, Target.FontName, Target.FontColor, Target.FontEffect, MessengerDiscovery2.Helpers.URLDecode(Target.FullFriendlyName), True, True, Target.FontPitch, Target.FontRightAlign)
                End If
                Return True
        End Select
        ' Reached only when no built-in case matched.
        Return PluginHandler.Raise_ParseCommand(strCommand, strParams, Connection)
    End Function

    Private Delegate Function DS_Raise_ParseCommand(ByVal strCommand As String, ByVal strParams As String, ByVal Connection As WLMConnection) As Boolean

End Class
