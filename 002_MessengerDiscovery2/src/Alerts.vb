' Shows pop-up alerts for messenger contacts and Facebook chat contacts, placing each new alert in
' one of a fixed set of screen slots. Both entry points move to the UI thread of MDMain.Instance
' and apply the user's suppression settings. They then either hand off to WLMAPI or reuse an open
' alert for the same contact. Otherwise they create an Alert in the lowest free slot. TakenRegions
' and AlertQueue are shared state: each is set when an alert opens and cleared in AlertClose when
' that alert raises its AlertClose event.
Imports System.ComponentModel

Public Class Alerts
    ''' <summary>
    ''' Eleven slots, indexes 0 to 10; an entry is True while an open Alert occupies it, and that
    ''' index is stored in the alert's iRegion.
    ''' </summary>
    Dim TakenRegions(0 To 10) As Boolean
    ''' <summary>
    ''' Open Alert instances, searched so that a repeat event for the same contact updates the
    ''' existing alert instead of opening a second one.
    ''' </summary>
    Private AlertQueue As New ArrayList
    Private WLMAlerts As Boolean = True
    Private Delegate Sub DS_ShowAlert(ByVal Contact As Contact, ByVal strEvent As String)
    Private Delegate Sub DS_ShowFacebookAlert(ByVal Contact As FacebookChat.FacebookContact, ByVal strEvent As String, ByVal SoundFile As String)
    Public ReadOnly Property AlertSkinsPath() As String
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "/MessengerDiscovery 2/Alert Skins/"
        End Get
    End Property

    Public Sub ShowAlert(ByVal [Contact] As Contact, ByVal strEvent As String)
        Try

            ' BeginInvoke queues the call and returns without waiting, so the checks below always
            ' run on the UI thread.
            If MDMain.Instance.InvokeRequired Then
                MDMain.Instance.BeginInvoke(New DS_ShowAlert(AddressOf ShowAlert), [Contact], strEvent)
                Exit Sub
            End If
            If [Contact] Is Nothing Then Exit Sub
            If strEvent Is Nothing Then Exit Sub

            ' Pinned contacts take precedence, ahead of the blocked, filter and status checks.
            If MDMain.Instance.PinnedContacts IsNot Nothing AndAlso MDMain.Instance.PinnedContacts.IsPinned(Contact) Then
                MDMain.Instance.PinnedContacts.UpdateContactEvent(Contact, strEvent) : Exit Sub
            ElseIf CurrentUser.Settings IsNot Nothing AndAlso CurrentUser.Settings.AlertStyle = 1 Then
                WLMAPI.ShowNativeWLMAlert(strEvent, Contact)
                Exit Sub
            End If

            Dim strSkin As String = "Default"

            If CurrentUser.Settings IsNot Nothing Then
                If CurrentUser.Settings.AlertBlocked AndAlso [Contact].Blocked Then Exit Sub

                ' A filter entry matches when it contains the contact's email anywhere as a
                ' substring; empty entries are skipped.
                For Each strFilteredContact As String In CurrentUser.Settings.AlertFilter
                    If strFilteredContact.Length > 0 AndAlso strFilteredContact.Contains(Contact.Email) Then Exit Sub
                Next
                ' Status codes AWY, BSY and HDN each suppress alerts only when the matching
                ' setting is on.
                If CurrentUser.Settings.NoAlertAway And CurrentUser.StatusCode = "AWY" Then Exit Sub
                If CurrentUser.Settings.NoAlertBusy And CurrentUser.StatusCode = "BSY" Then Exit Sub
                If CurrentUser.Settings.NoAlertAppearOffline And CurrentUser.StatusCode = "HDN" Then Exit Sub
                strSkin = CurrentUser.Settings.AlertSkin
            End If

            ' With no settings loaded, sound defaults to on.
            Dim PlaySound As Boolean = CurrentUser.Settings Is Nothing OrElse CurrentUser.Settings.AlertSound

            ' Matching is by Email, so a second event for an open alert replaces its text, unpins
            ' it and redraws it.
            For Each AlertS As Alert In AlertQueue
                If AlertS IsNot Nothing AndAlso AlertS.Contact IsNot Nothing AndAlso AlertS.Contact.Email = [Contact].Email Then
                    AlertS.strEvent = strEvent
                    AlertS.bPinned = False
                    AlertS.Redraw()
                    If PlaySound Then AlertS.PlayAlertSound(Nothing, True)
                    Exit Sub
                End If
            Next
            Dim Alert As New Alert(MDMain.Instance)
            ' Takes the lowest free slot. If all 11 are taken, the new Alert is never queued or
            ' shown and the event is dropped.
            For i As Integer = 0 To UBound(TakenRegions, 1)
                If Not TakenRegions(i) Then
                    Alert.Contact = [Contact]
                    Alert.strEvent = strEvent
                    Alert.strSkin = strSkin
                    Alert.tmrClose.Dispose()
                    Alert.tmrClose.Start()
                    AlertQueue.Add(Alert)
                    Alert.iRegion = i
                    Alert.bPinned = False
                    TakenRegions(i) = True
                    Alert.ShowAlert(True)
                    ' Without this handler the slot would stay marked as taken after the alert
                    ' closes.
                    AddHandler Alert.AlertClose, AddressOf AlertClose
                    If Not PlaySound Then Exit For
                    Alert.PlayAlertSound(Nothing, True)
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox("Exception on Alerts.ShowAlert: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ShowAlert, this uses Invoke, so the calling thread waits. It also skips the blocked
    ''' and filter checks, and it applies status suppression before the AlertStyle check.
    ''' </summary>
    Public Sub ShowFacebookAlert(ByVal Contact As FacebookChat.FacebookContact, ByVal strEvent As String, Optional SoundFile As String = Nothing)
        Try
            If MDMain.Instance.InvokeRequired Then
                MDMain.Instance.Invoke(New DS_ShowFacebookAlert(AddressOf ShowFacebookAlert), Contact, strEvent, SoundFile)
                Exit Sub
            End If
            If Contact Is Nothing Then Exit Sub
            If strEvent Is Nothing Then Exit Sub
            If Contact.Name Is Nothing Then Exit Sub

            Dim strSkin As String = "Default"

            If CurrentUser.Settings IsNot Nothing Then
                If CurrentUser.Settings.NoAlertAway And CurrentUser.StatusCode = "AWY" Then Exit Sub
                If CurrentUser.Settings.NoAlertBusy And CurrentUser.StatusCode = "BSY" Then Exit Sub
                If CurrentUser.Settings.NoAlertAppearOffline And CurrentUser.StatusCode = "HDN" Then Exit Sub
                strSkin = CurrentUser.Settings.AlertSkin
            End If

            If CurrentUser.Settings IsNot Nothing AndAlso CurrentUser.Settings.AlertStyle = 1 Then
                WLMAPI.ShowNativeWLMAlert(strEvent, Contact)
            Else

                For Each AlertS As Alert In AlertQueue
                    ' Facebook alerts are matched by contact ID rather than email, and sound is
                    ' always played with the supplied SoundFile.
                    If AlertS IsNot Nothing AndAlso AlertS.FBContact IsNot Nothing AndAlso AlertS.FBContact.ID = Contact.ID Then
                        AlertS.strEvent = strEvent
                        AlertS.bPinned = False
                        AlertS.Redraw()
                        AlertS.PlayAlertSound(SoundFile, False)
                        Exit Sub
                    End If
                Next
                Dim Alert As New Alert(MDMain.Instance)
                For i As Integer = 0 To UBound(TakenRegions, 1)
                    If Not TakenRegions(i) Then
                        Alert.FBContact = Contact
                        Alert.strEvent = strEvent
                        Alert.strSkin = strSkin
                        Alert.tmrClose.Dispose()
                        Alert.tmrClose.Start()
                        AlertQueue.Add(Alert)
                        Alert.iRegion = i
                        Alert.bPinned = False
                        TakenRegions(i) = True
                        AddHandler Alert.AlertClose, AddressOf AlertClose
                        Alert.ShowAlert(True)
                        Alert.PlayAlertSound(SoundFile, False)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox("Exception on Alerts.ShowFacebookAlert: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The alert's slot becomes reusable and the alert leaves the queue.
    ''' </summary>
    Private Sub AlertClose(ByVal Alert As Alert)
        Try
            TakenRegions(Alert.iRegion) = False
            AlertQueue.Remove(Alert)
        Catch ex As Exception
            MsgBox("AlertClose.Exception", MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the bundled skins from DataPath to AlertSkinsPath once, then saves the
    ''' CopyV2102AlertSkin flag so that later constructions skip the copy. Exceptions are swallowed,
    ''' and a failure before the flag is set leaves it False, so the copy is retried next time.
    ''' </summary>
    Public Sub New()
        Try
            If MessengerDiscovery2Core.Settings.values.CopyV2102AlertSkin = False Then
                Helpers.CopyDirectory(MDMain.DataPath & "\Alert Skins\", AlertSkinsPath, True)
                MessengerDiscovery2Core.Settings.values.CopyV2102AlertSkin = True
                MessengerDiscovery2Core.Settings.SaveSettings()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
