''' <summary>
''' Shows one contact's details next to a searchable contact list and offers actions on that
''' contact. The constructor loads the background and icons from the data folder, sizes the window
''' to the background image, lays out the controls, and hides the detail controls until a contact is
''' chosen. When the list finishes loading, the contact given earlier to ShowContact is shown, or
''' else the first contact. Later list selections also go through RefreshContactData, which sets
''' SelectedContact, raises UpdateContactData and fills the labels. The action buttons, the copy
''' menu items and Paint all read SelectedContact and return at once while it is Nothing.
''' </summary>
Public Class frmContacts
    Dim Drag As New DragForm(Me)

    Private WithEvents CloseButton As New MDButton(Me, "General", "Close")
    Private WithEvents MinButton As New MDButton(Me, "General", "Min")

    Dim Logo As New MDButton(Me, "Contacts", "Logo")

    Dim Title As MDLabel2
    Private WithEvents SearchBox As New MDSearch(Me)
    Public WithEvents Contacts As ContactListView

    ''' <summary>
    ''' Stays Nothing until RefreshContactData receives a contact; a later call with Nothing only
    ''' hides the details and keeps the previous contact here.
    ''' </summary>
    Public SelectedContact As Contact

    ''' <summary>
    ''' Upper bound 4 gives five buttons; the click handler maps 0 to the chat window, 1 to the
    ''' event log, 2 to the copy menu, 3 to pin or unpin and 4 to delete.
    ''' </summary>
    Public ContactButton(4) As MDButton

    ''' <summary>
    ''' Raised by RefreshContactData after SelectedContact is set but before the labels are filled.
    ''' </summary>
    Event UpdateContactData(ByVal Contact As Contact)

    Public Sub New()
        ' Any exception while building the form reaches the caller.
        Try
            Me.InitializeComponent()
            ' Kept hidden while the controls are built and placed, and shown only after the last
            ' step.
            Me.Visible = False

            Me.BackColor = RegistrySettings.GetWLMColour(MDMain.Instance)

            Dim strBackgroundPath As String = MDMain.DataPath & "/Contacts/Background.png"
            ' Image.FromFile throws if the file is missing, so the form cannot be built without
            ' its background; the window size is then taken from the image.
            Dim Image As Image = Image.FromFile(strBackgroundPath)
            Me.BackgroundImage = Image
            Me.BackgroundImageLayout = ImageLayout.None
            Me.Width = Image.Width
            Me.Height = Image.Height

            MessengerVersionImage.Image = Image.FromFile(Resource("contact_messenger"))
            MsgsSentImage.Image = Image.FromFile(Resource("contact_sent"))
            MsgsReceivedImage.Image = Image.FromFile(Resource("contact_received"))

            ' The close button sits 9 pixels in from the right edge and the minimise button
            ' directly to its left; for example, a 560-wide form with 27-wide buttons puts close
            ' at 524 and minimise at 497.
            Me.CloseButton.X = Me.Width - Me.CloseButton.Width - 9
            Me.CloseButton.Y = 1
            Me.MinButton.X = Me.CloseButton.X - Me.MinButton.Width
            Me.MinButton.Y = 1

            Me.Icon = My.Resources.MainIcon

            MakeFormRound(Me, 5)

            Me.Logo.X = 7
            Me.Logo.Y = 7


            Me.Title = New MDLabel2(Me, New Rectangle(37, 8, 300, 100), "MessengerDiscovery - " & Language.Menu("Contacts", "Contacts"), New Drawing.Font(Me.Font.Name, 9), New SolidBrush(Color.Black))
            Me.Title.Glow(3)

            Me.SearchBox.Width = 204
            Me.SearchBox.Left = 340
            Me.SearchBox.Top = 40
            ' Stays hidden until the list raises FinishedLoading.
            Me.SearchBox.Visible = False
            For i = 0 To UBound(Me.ContactButton)
                ' Each label comes from the language key ContactButton_0 to ContactButton_4, and
                ' "Error" shows when the key is missing.
                Me.ContactButton(i) = New MDButton(Me, "Contacts", "Button", New Drawing.Font(Me.Font.Name, 8), New SolidBrush(Color.Black))
                Me.ContactButton(i).Text = Language.Contacts("ContactButton_" & i.ToString, "Error")
                Me.ContactButton(i)._Index = i
                Me.ContactButton(i).X = 18
                Me.ContactButton(i).LeftPadding = 4
                Me.ContactButton(i).RightPadding = 5
                Me.ContactButton(i).TopPadding = 4
                ' Buttons are stacked 26 pixels apart, so button 0 is at 140 and button 4 at 244.
                Me.ContactButton(i).Y = (i * 26) + 140
                AddHandler Me.ContactButton(i).Clicked, AddressOf ContactButton_Clicked

            Next


            ' Contacts is declared WithEvents, so assigning it here connects the FinishedLoading
            ' and SelectedIndexChanged handlers below.
            Me.Contacts = New ContactListView(Me, True)
            Me.Contacts.Left = 340
            Me.Contacts.Top = 75
            Me.Contacts.Width = 204
            Me.Contacts.Height = 235
            Me.Contacts.Focus()

            ' The details start hidden because no contact is selected yet; RefreshLanguage then
            ' sets the search prompt and menu texts.
            HideItems()
            RefreshLanguage()

            Me.Invalidate()


            Me.Visible = True
        Catch ex As Exception
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Read only in Contacts_FinishedLoading, so ShowContact has an effect only if it is called
    ''' before the list finishes loading.
    ''' </summary>
    Dim _ShowContactEmail As String
    Protected Friend Sub ShowContact(ByVal ContactEmail As String)
        _ShowContactEmail = ContactEmail
    End Sub

    Private Sub ContactButton_Clicked(ByVal intIndex As Integer)
        If Me.SelectedContact Is Nothing Then Exit Sub
        Dim P As Point

        Select Case intIndex
            Case 0
                WLMAPI.OpenIMWindow(Me.SelectedContact.Email)
            Case 1
                frmEventLog.Instance.ShowEventsFor(Me.SelectedContact.Email)
            Case 2
                ' The cursor is converted to client coordinates so the copy menu opens at the
                ' pointer.
                P = Me.PointToClient(Cursor.Position)
                ContextMenuStrip1.Show(Me, P)
            Case 3
                ' Button 3's text is switched to match the new pin state; RefreshContactData
                ' applies the same rule when a contact is shown.
                If MDMain.Instance.PinnedContacts.IsPinned(Me.SelectedContact.Email) Then
                    MDMain.Instance.PinnedContacts.UnPin(Me.SelectedContact)
                    Me.ContactButton(3).Text = Language.Contacts("Pin", "Pin")
                Else
                    MDMain.Instance.PinnedContacts.Pin(Me.SelectedContact.Email)
                    Me.ContactButton(3).Text = Language.Contacts("Unpin", "Unpin")
                End If
            Case 4
                ' The list entry is removed only when DeleteContact reports success;
                ' SelectedContact still refers to the deleted contact afterwards.
                If WLMAPI.DeleteContact(Me.SelectedContact, True) Then
                    Contacts.RemoveFromList(Me.SelectedContact)
                End If
        End Select
    End Sub

    Sub RefreshLanguage()
        Me.SearchBox.DefaultText = Language.Contacts("SearchContacts", "Search for a contact...")

        Me.Text = Language.Contacts("Title", "Contacts")
        ' When the language has no entry, each menu item falls back to its current text, so
        ' repeated calls leave it unchanged.
        Me.ToolStripMenuItem1.Text = Language.Contacts("MenuItem1", ToolStripMenuItem1.Text)
        Me.ToolStripMenuItem2.Text = Language.Contacts("MenuItem2", ToolStripMenuItem2.Text)
        Me.PersonalMessageToolStripMenuItem.Text = Language.Contacts("MenuItem3", PersonalMessageToolStripMenuItem.Text)
        Me.AllToolStripMenuItem.Text = Language.Contacts("MenuItem4", AllToolStripMenuItem.Text)
    End Sub

    Private Sub frmContacts_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The title bar buttons switch look with window focus, and Deactivate below reverses this.
        Me.CloseButton.State = MDButton.ButtonState.Focus
        Me.MinButton.State = MDButton.ButtonState.Focus
        Me.Logo.State = MDButton.ButtonState.Focus
    End Sub

    Private Sub frmContacts_DeActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.CloseButton.State = MDButton.ButtonState.NoFocus
        Me.MinButton.State = MDButton.ButtonState.NoFocus
        Me.Logo.State = MDButton.ButtonState.NoFocus
    End Sub

    Private Sub ShowItems()
        Me.Email.Visible = True
        Me.FriendlyName.Visible = True
        Me.PSM.Visible = True
        Me.MessengerVersion.Visible = True
        Me.MsgsSent.Visible = True
        Me.MsgsReceived.Visible = True
        Me.MessengerVersionImage.Visible = True
        Me.MsgsSentImage.Visible = True
        Me.MsgsReceivedImage.Visible = True

        For i = 0 To UBound(Me.ContactButton)
            Me.ContactButton(i).Visible = True
        Next
    End Sub

    Private Sub HideItems()
        Me.Email.Visible = False
        Me.FriendlyName.Visible = False
        Me.PSM.Visible = False
        Me.MessengerVersion.Visible = False
        Me.MsgsSent.Visible = False
        Me.MsgsReceived.Visible = False
        Me.MessengerVersionImage.Visible = False
        Me.MsgsSentImage.Visible = False
        Me.MsgsReceivedImage.Visible = False

        For i = 0 To UBound(Me.ContactButton)
            Me.ContactButton(i).Visible = False
        Next
    End Sub

    Private Sub RefreshContactData(ByVal Contact As Contact)
        Try
            ' The details are hidden, but SelectedContact is not cleared, so Paint still draws the
            ' previous picture.
            If Contact Is Nothing Then
                HideItems()
            Else
                Me.SelectedContact = Contact
                RaiseEvent UpdateContactData(Contact)

                Me.Email.Text = SelectedContact.Email
                Me.FriendlyName.Text = SelectedContact.DisplayFriendlyName
                Me.PSM.Text = SelectedContact.PersonalMessage
                ' The label is reset to its prefix on each call, so the version suffix below is
                ' appended only once.
                Me.MessengerVersion.Text = Language.Contacts("MessengerVersion", "Messenger version:")

                'Messenger version
                Dim MessengerVersion As Integer = CInt(Contact.ClientID \ 268435456)
                ' The version is the top four bits; the capability bits below it are dropped.
                ' ClientID 805306368 is 3 × 268435456, so it maps to 3 and " 6.2", as does any
                ' ClientID up to the next multiple. Anything outside 1 to 13 shows "Unknown".
                Select Case MessengerVersion
                    Case 1
                        Me.MessengerVersion.Text &= " 6.0"
                    Case 2
                        Me.MessengerVersion.Text &= " 6.1"
                    Case 3
                        Me.MessengerVersion.Text &= " 6.2"
                    Case 4
                        Me.MessengerVersion.Text &= " 7.2"
                    Case 5
                        Me.MessengerVersion.Text &= " 7.5"
                    Case 6
                        Me.MessengerVersion.Text &= " 8.0"
                    Case 7
                        Me.MessengerVersion.Text &= " 8.1"
                    Case 8
                        Me.MessengerVersion.Text &= " 8.5"
                    Case 9, 10
                        Me.MessengerVersion.Text &= " 2009"
                    Case 11, 12, 13
                        Me.MessengerVersion.Text &= " 2011"
                    Case Else
                        Me.MessengerVersion.Text &= " " & Language.Contacts("Unknown", "Unknown")
                End Select

                If MDMain.Instance.PinnedContacts.IsPinned(Contact.Email) Then
                    Me.ContactButton(3).Text = Language.Contacts("Unpin", "Unpin")
                Else
                    Me.ContactButton(3).Text = Language.Contacts("Pin", "Pin")
                End If

                ' The counts go into the translated text at {0}; a translation without {0} shows
                ' no number.
                Me.MsgsSent.Text = String.Format(Language.Contacts("MessagesSent", "Messages sent: {0}"), Contact.SentMessageCount)
                Me.MsgsReceived.Text = String.Format(Language.Contacts("MessagesReceived", "Messages received: {0}"), Contact.ReceivedMessageCount)

                ShowItems()

                Me.Invalidate()
            End If
        Catch ex As Exception
            ' Any failure while filling the details hides them rather than leaving a half-filled
            ' panel.
            HideItems()
        End Try

    End Sub

    ''' <summary>
    ''' For example, Resource("contact_sent") gives DataPath followed by
    ''' "/Contacts/contact_sent.png".
    ''' </summary>
    Private Function Resource(ByVal strName As String) As String
        Return MDMain.DataPath & "/Contacts/" & strName & ".png"
    End Function

    Private Sub CloseButton_Click(ByVal index As Integer) Handles CloseButton.Clicked
        Me.Close()
    End Sub
    Private Sub MinButton_Click(ByVal index As Integer) Handles MinButton.Clicked
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub Contacts_FinishedLoading() Handles Contacts.FinishedLoading
        Me.SearchBox.Visible = True

        ' There are three outcomes: an empty list hides the details, no requested email shows the
        ' first item, and otherwise the matching contact is shown.
        If Me.Contacts.Items.Count = 0 Then
            'Show nothing?
            HideItems()
        ElseIf _ShowContactEmail Is Nothing Then
            'Show first item
            Dim FirstContact As Contact = Me.Contacts.Items(0).Tag
            ' Each item's Tag is expected to hold its Contact.
            RefreshContactData(FirstContact)
            ShowItems()
        Else
            'Show selected item
            Dim Contact As Contact
            For Each LItem As ListViewItem In Me.Contacts.Items
                Contact = LItem.Tag
                ' Emails are compared in lower case; the loop does not stop at a match, so the
                ' last matching item wins, and with no match the details stay hidden.
                If Contact.Email.ToLower = _ShowContactEmail.ToLower Then
                    LItem.Selected = True
                    LItem.EnsureVisible()
                    RefreshContactData(Contact)
                    ShowItems()
                End If
            Next
        End If
    End Sub

    Private Sub Contacts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Contacts.SelectedIndexChanged

        Try
            ' Only a single selection is shown; clearing the selection leaves the previous contact
            ' on screen.
            If Contacts.SelectedItems.Count = 1 Then
                Dim Contact As Contact = Me.Contacts.SelectedItems(0).Tag

                RefreshContactData(Contact)
            End If
        Catch ex As Exception
            HideItems()
        End Try
    End Sub

    Private Sub frmContacts_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If Me.SelectedContact Is Nothing Then Exit Sub

        Dim G As Graphics = e.Graphics

        ' The picture is drawn first so that the larger frame, drawn over it at 15,40 and 93
        ' pixels square, surrounds the 71-pixel picture.
        Me.SelectedContact.DrawDisplayPicture(G, 25, 49, 71, 71)
        Me.SelectedContact.DrawDisplayPictureFrame(G, 15, 40, 93, 93)
    End Sub

    Private Sub SearchBox_Searchcancel() Handles SearchBox.Searchcancel
        ' Cancelling the search clears the filter, so the full list shows again.
        Me.Contacts.Filter = String.Empty
    End Sub
    Private Sub SearchBox_SearchChanged() Handles SearchBox.SearchChanged
        ' The filter is updated on every change of the search text.
        Me.Contacts.Filter = Me.SearchBox.SearchText
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' The copy menu items do nothing until a contact has been shown.
        If Me.SelectedContact Is Nothing Then Exit Sub
        Me.SelectedContact.CopyDisplayPicture()
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        If Me.SelectedContact Is Nothing Then Exit Sub
        Me.SelectedContact.CopyFriendlyName()
    End Sub

    Private Sub PersonalMessageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersonalMessageToolStripMenuItem.Click
        If Me.SelectedContact Is Nothing Then Exit Sub
        Me.SelectedContact.CopyPersonalMessage()
    End Sub

    Private Sub AllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllToolStripMenuItem.Click
        If Me.SelectedContact Is Nothing Then Exit Sub
        Me.SelectedContact.CopyAllProperties()
    End Sub
End Class
