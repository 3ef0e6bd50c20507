Imports FacebookChat
''' <summary>
''' Dialog for a contact the user has blocked. It can delete the contact and schedule an automatic
''' unblock time, which is stored on the contact and in the current user's settings.
''' </summary>
Public Class frmUnblock
    Private Contact As Contact
    Private mMain As MDMain

    Sub New(ByVal oMain As MDMain, ByVal oContact As Contact)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = My.Resources.MainIcon

        Me.Contact = oContact
        Me.mMain = oMain

        ' The label shows "Name (email)" when a friendly name exists and only the email otherwise,
        ' so a contact with no name never shows empty parentheses.
        If String.IsNullOrEmpty(Me.Contact.DisplayFriendlyName) = True Then
            Me.lblEmail.Text = Me.Contact.Email
        Else
            Me.lblEmail.Text = Me.Contact.DisplayFriendlyName & " (" & Me.Contact.Email & ")"
        End If

        ' The title fills both placeholders even when the friendly name is empty, so the default
        ' text then reads "You have blocked:  (email)".
        Me.Text = String.Format(Language.AutoUnblock("YouHaveBlocked", "You have blocked: {0} ({1})"), Me.Contact.DisplayFriendlyName, Me.Contact.Email)

        Me.cbUnblock.Items.Clear()
        ' The order of these items is significant: Button1_Click maps SelectedIndex 0 to 10
        ' directly to these durations. Inserting or reordering an item means changing that Select
        ' Case as well.
        Me.cbUnblock.Items.Add(Language.AutoUnblock("Never", "Never"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("30Seconds", "30 seconds"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("1Minute", "1 minute"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("5Minutes", "5 minutes"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("15Minutes", "15 minutes"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("30Minutes", "30 minutes"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("1Hour", "1 hour"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("2Hours", "2 hours"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("12Hours", "12 hours"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("1Day", "1 day"))
        Me.cbUnblock.Items.Add(Language.AutoUnblock("5Days", "5 days"))
        ' Index 0 is Never, so no unblock time is recorded unless the user picks another entry.
        Me.cbUnblock.SelectedIndex = 0
    End Sub

    Private Sub frmUnblock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Each lookup passes the designer text as the fallback, so a missing translation leaves
        ' the caption unchanged.
        Me.Label5.Text = Language.AutoUnblock("Label5", Me.Label5.Text)
        Me.cbDelete.Text = Language.AutoUnblock("cbDelete", Me.cbDelete.Text)
        Me.Label2.Text = Language.AutoUnblock("Label2", Me.Label2.Text)
        Me.AutoUnblock.Text = Language.AutoUnblock("AutoUnblock", Me.AutoUnblock.Text)
        Me.Button1.Text = Language.AutoUnblock("Button1", Me.Button1.Text)

        ' The Cancel caption comes from the Settings language section, not from AutoUnblock.
        Me.btnCancel.Text = Language.Settings("btnCancel", Me.btnCancel.Text)
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Deletion runs first and does not depend on the unblock choice, so both can happen in one
        ' click.
        If Me.cbDelete.Checked = True Then
            WLMAPI.DeleteContact(Me.Contact, True)
        End If

        ' The flag is written to the settings object here, but UserSettings.Save below runs only
        ' when a new unblock entry is added.
        CurrentUser.Settings.AutoUnblock = Me.AutoUnblock.Checked

        ' An email already in the list is skipped, so an existing scheduled entry and its
        ' UnblockDateTime are not replaced by a new choice.
        If CurrentUser.Settings.AutoUnblockList.Contains(Me.Contact.Email) = False Then

            ' Example: at 10:00:00, choosing index 3 gives dUnblock = 10:05:00, and choosing index
            ' 9 gives 10:00:00 on the next day.
            Dim dCurrent As DateTime = DateTime.Now
            ' This keeps the DateTime default when index 0 is selected, because no Case matches
            ' it.
            Dim dUnblock As DateTime = Nothing

            Select Case Me.cbUnblock.SelectedIndex
                Case 1 '30 seconds
                    dUnblock = dCurrent.AddSeconds(30)
                Case 2 '1 minute
                    dUnblock = dCurrent.AddMinutes(1)
                Case 3 '5 minutes
                    dUnblock = dCurrent.AddMinutes(5)
                Case 4 '15 minutes
                    dUnblock = dCurrent.AddMinutes(15)
                Case 5 '30 minutes
                    dUnblock = dCurrent.AddMinutes(30)
                Case 6 '1 hour
                    dUnblock = dCurrent.AddHours(1)
                Case 7 '2 hours
                    dUnblock = dCurrent.AddHours(2)
                Case 8 '12 hours
                    dUnblock = dCurrent.AddHours(12)
                Case 9 '1 day
                    dUnblock = dCurrent.AddDays(1)
                Case 10 '5 days
                    dUnblock = dCurrent.AddDays(5)
            End Select

            ' Any non-zero index stores the time on the contact, adds the email to the list and
            ' persists the settings, in that order.
            If Me.cbUnblock.SelectedIndex <> 0 Then
                Me.Contact.UnblockDateTime = dUnblock
                CurrentUser.Settings.AutoUnblockList.Add(Me.Contact.Email)
                UserSettings.Save()
            End If
        End If

        ' The dialog closes whether or not anything was recorded.
        Me.Close()


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
