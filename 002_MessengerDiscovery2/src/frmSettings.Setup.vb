' Builds the settings form. The constructor loads the painted background, creates the
' pinned-contact and alert-filter lists and the owner-drawn category and sub-tab buttons, then
' fills translated texts through LoadUILanguage and values through LoadSettings before laying out
' the inner tab controls and title bar. Category buttons pass their index to ShowSettings, and
' sub-tab captions are looked up from Category by LoadSubCategoryButtonLanguage. The two contact
' lists raise FinishedLoading when filled; at that point the saved selections from
' CurrentUser.Settings are checked and the skin column is added. OK and Apply both call
' SaveSettings, while OK and Cancel set DialogResult and close.
Imports MessengerDiscovery2.Controls

Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Four sub-tab buttons, indexes 0 to 3, shared by every category; their captions and
    ''' visibility change with Category.
    ''' </summary>
    Friend TabButton(3) As MDButton
    ''' <summary>
    ''' Eight category buttons, indexes 0 to 7, each passing its index to Category_Clicked.
    ''' </summary>
    Friend categoryButton(7) As MDButton

    Friend WithEvents Logo As MDButton = New MDButton(Me, "Settings", "Logo")
    Friend WithEvents ExportSettings As MDButton = New MDButton(Me, "Settings", "Button")
    Friend WithEvents ImportSettings As MDButton = New MDButton(Me, "Settings", "Button")
    Friend WithEvents CloseButton As MDButton = New MDButton(Me, "General", "Close")
    Friend WithEvents MinButton As MDButton = New MDButton(Me, "General", "Min")

    ''' <summary>
    ''' Gap in pixels that ResizeAfterLanguage leaves between CommandPrefixLabel and the
    ''' CommandPrefix box.
    ''' </summary>
    Friend TextBoxLabelPadding As Integer = 5
    Friend CategoryWidth As Integer = 435
    Friend CategoryHeight As Integer = 465

    Friend CategoryX As Integer = 178
    Friend CategoryY As Integer = 106
    Private Drag As DragForm = New DragForm(Me)
    ''' <summary>
    ''' Last sub-tab chosen for each category index, written by Tab_Clicked and read by
    ''' Category_Clicked; every entry starts at 0.
    ''' </summary>
    Friend LastTab(8) As Integer
    Private LoadingSettings As Boolean = False

    Private bInhibit As Boolean = False

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' Set hidden before the controls are built and laid out below.
        Me.Visible = False

        Me.SuspendLayout()
        Me.BackColor = RegistrySettings.GetWLMColour(MDMain.Instance)
        Dim xBackgroundImage As String = MDMain.DataPath & "/Settings/Background.png"
        ' The form takes this image's size and the Paint handler draws it, so it has to load here;
        ' Bitmap.FromFile throws if the file is missing.
        Me.PNGBackgroundImage = System.Drawing.Bitmap.FromFile(xBackgroundImage)
        ' The skin column added here is the one that PinnedContacts_ItemChecked and the mnuPinSkin
        ' handlers read and write as SubItems(1).
        Me.PinnedContacts = New ContactListView(Me.TabPage9, True)
        Me.PinnedContacts.Columns.Add(Language.Settings("Skin", "Skin"), 0, System.Windows.Forms.HorizontalAlignment.Center)
        Me.PinnedContacts.SubColumnWidth = 100
        Me.PinnedContacts.Left = 6
        Me.PinnedContacts.Top = 56
        Me.PinnedContacts.Width = 421
        Me.PinnedContacts.Height = 328
        Me.PinnedContacts.CheckBoxes = True
        Me.PinnedContacts.ContextMenuStrip = Me.mnuPinSkin

        ' The alert filter list sits on TabPage8 at the same position as the pinned list but is 64
        ' pixels taller and has no header; its first column text is the translated note that
        ' checked contacts get no alerts.
        Me.AlertFilter = New ContactListView(Me.TabPage8, True)
        Me.AlertFilter.Left = 6
        Me.AlertFilter.Top = Me.PinnedContacts.Top
        Me.AlertFilter.Width = 421
        Me.AlertFilter.Height = 392
        Me.AlertFilter.CheckBoxes = True
        Me.AlertFilter.Columns(0).Text = Language.Settings("AlertNote", "Alerts will not be shown for checked contacts")
        Me.AlertFilter.HeaderStyle = ColumnHeaderStyle.None
        Me.AlertFilter.BorderStyle = BorderStyle.None

        ' Category must be 0 before the sub-tab buttons below build their keys from it, which
        ' gives SubCategory_0 to SubCategory_3.
        Me.Category = 0

        ' The form is sized to the background image so that frmSettings_Paint covers it exactly;
        ' the CloseButton and MinButton positions below depend on this width.
        Me.Width = Me.PNGBackgroundImage.Width
        Me.Height = Me.PNGBackgroundImage.Height
        For i As Integer = 0 To UBound(Me.categoryButton)
            ' Category buttons stack down the left side 45 pixels apart, from Y 125 for index 0 to
            ' Y 440 for index 7.
            Me.categoryButton(i) = New MDButton(Me, "Settings", "Category", New Font(Me.Font.Name, 9), New SolidBrush(Color.White))
            Me.categoryButton(i).Text = Language.Settings("Category_" & i.ToString, "Lang Error!")
            Me.categoryButton(i).Icon = "Icon_" & i.ToString
            Me.categoryButton(i)._Index = i
            Me.categoryButton(i).X = 17
            Me.categoryButton(i).Y = 125 + (i * 45)
            AddHandler Me.categoryButton(i).Clicked, New MDButton.ClickedEventHandler(AddressOf Me.Category_Clicked)
        Next

        For i As Integer = 0 To UBound(Me.TabButton)
            Me.TabButton(i) = New MDButton(Me, "Settings", "SubCategory", New Font(Me.Font.Name, 8), New SolidBrush(Color.Black))
            ' The caption key is SubCategory_ followed by Category * 4 + index, so each category
            ' owns four consecutive keys; for example, category 2, button 1 reads SubCategory_9.
            Me.TabButton(i).Text = Language.Settings("SubCategory_" & ((Me.Category * 4) + i).ToString, "test")
            Me.TabButton(i)._Index = i
            ' Sub-tab buttons form a row at Y 100, 104 pixels apart, at X 174, 278, 382 and 486.
            Me.TabButton(i).X = 174 + (i * 104)
            Me.TabButton(i).LeftPadding = 5
            Me.TabButton(i).RightPadding = 5
            Me.TabButton(i).TopPadding = 5
            Me.TabButton(i).Y = 100
            AddHandler Me.TabButton(i).Clicked, New MDButton.ClickedEventHandler(AddressOf Me.Tab_Clicked)
        Next
        If Environment.OSVersion.Version >= New Version("6.1") Then
            ' Windows 7, don't show the flash scroll toggle
            Me.FlashScroll.Visible = False
        End If
        ImportSettings.X = 20
        ImportSettings.Y = 570
        ImportSettings.SetFont(New Font(Font.Name, 8), New SolidBrush(Color.White))
        ImportSettings.Icon = "Import"
        ImportSettings.Text = Language.Settings("Import", "Import settings")
        Me.ImportSettings.BoldOnMouseOver = True

        Me.ExportSettings.X = 20
        ' Export sits under Import with a 6-pixel gap, whatever height Import took from its font.
        Me.ExportSettings.Y = Me.ImportSettings.Y + Me.ImportSettings.Height + 6
        Me.ExportSettings.SetFont(New Font(Font.Name, 8), New SolidBrush(Color.White))
        Me.ExportSettings.Icon = "Export"
        Me.ExportSettings.Text = Language.Settings("Export", "Export settings")
        Me.ExportSettings.BoldOnMouseOver = True

        ' LoadUILanguage sets the InfoBox borders from the BackColor assigned above, so that
        ' assignment must come first.
        LoadUILanguage()
        LoadSettings()


        ' Try to find a tabcontrol
        For Each xTab As System.Windows.Forms.TabPage In Me.MainCategory.TabPages
            ' Each top-level page uses the first TabControl among its direct children, the same
            ' rule ShowSettings uses.
            Dim TC As System.Windows.Forms.TabControl = Nothing
            For Each c As System.Windows.Forms.Control In xTab.Controls
                If TypeOf (c) Is System.Windows.Forms.TabControl Then
                    TC = DirectCast(c, System.Windows.Forms.TabControl)
                    Exit For
                End If
            Next
            If TC Is Nothing Then Exit Sub

            ' Placed as on a page at the form's origin, MainCategory itself sitting at (180, 128).
            TC.Left = 172 - 180
            ' With MainCategory at (180, 128), offsets of -8 and -44 put the inner control at
            ' (172, 84) on the form, sized 445 by 475.
            TC.Top = 84 - 128
            TC.Width = 445
            TC.Height = 475
        Next

        ' The close button is set 9 pixels in from the right edge, with Minimize flush against its
        ' left; for a 640-wide form and 30-wide buttons that gives X 601 and 571.
        Me.CloseButton.X = Me.Width - Me.CloseButton.Width - 9
        Me.CloseButton.Y = 1

        Me.MinButton.X = Me.CloseButton.X - Me.MinButton.Width
        Me.MinButton.Y = 1

        Me.Logo.X = 16
        Me.Logo.Y = 20

        Me.Title = New MDLabel2(Me, New Rectangle(62, 21, 400, 100), "MessengerDiscovery - " & Language.Menu("Settings", "Settings"), New Font(Font.Name, 13), New SolidBrush(Color.Black))
        Me.Title.Glow(3)

        Me.Icon = My.Resources.MainIcon

        Helpers.MakeFormRound(Me, 5)

        ' UserPaint, AllPaintingInWmPaint and OptimizedDoubleBuffer together make WinForms paint
        ' the form in one buffered pass, and ResizeRedraw repaints it whole on resize.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.ResumeLayout()
    End Sub

    Private Sub frmSettings_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draws the background at its own size from the origin; the constructor sized the form to
        ' match it.
        e.Graphics.DrawImage(Me.PNGBackgroundImage, 0, 0, Me.PNGBackgroundImage.Width, Me.PNGBackgroundImage.Height)
    End Sub

    ''' <summary>
    ''' Shows a sub-tab button only when its key for the current category has text; a Nothing or
    ''' empty result hides it, so a category with keys only for indexes 0 and 1 shows just two
    ''' buttons.
    ''' </summary>
    Public Sub LoadSubCategoryButtonLanguage()
        For i As Integer = 0 To UBound(Me.TabButton)
            Dim tabText As String = Language.Settings("SubCategory_" & ((Me.Category * 4) + i).ToString, "")

            If tabText IsNot Nothing Then
                If tabText.Length > 0 Then
                    Me.TabButton(i).Text = tabText
                    Me.TabButton(i).Visible = True
                Else
                    Me.TabButton(i).Visible = False
                End If
            Else
                Me.TabButton(i).Visible = False
            End If
        Next
    End Sub

#Region "Load Language"
    ''' <summary>
    ''' Rebuilds every translated list and caption. Lists are cleared first so repeated calls don't
    ''' duplicate items, and each check box item takes its state from CurrentUser.Settings.
    ''' </summary>
    Public Sub LoadUILanguage()
        lstAlerts.Items.Clear()
        Dim xSettings As CurrentUserSettings = CurrentUser.Settings
        ' The Checked assignments address items by position, so the order of the Add calls and the
        ' indexes 0 to 8 must stay in step.
        lstAlerts.Items.Add(Language.Settings("Alert_SignOut", "A contact signs out"))
        lstAlerts.Items(0).Checked = xSettings.Alert_SignOut

        lstAlerts.Items.Add(Language.Settings("Alert_SignIn", "A contact signs in"))
        lstAlerts.Items(1).Checked = xSettings.Alert_SignIn

        lstAlerts.Items.Add(Language.Settings("Alert_ContactStatus", "A contact changes their status"))
        lstAlerts.Items(2).Checked = xSettings.Alert_StatusChange

        lstAlerts.Items.Add(Language.Settings("Alert_ConversationOpen", "A conversation connection is opened"))
        lstAlerts.Items(3).Checked = xSettings.Alert_ConversationOpen

        lstAlerts.Items.Add(Language.Settings("Alert_ConversationClosed", "A conversation connection is closed"))
        lstAlerts.Items(4).Checked = xSettings.Alert_ConversationClosed

        lstAlerts.Items.Add(Language.Settings("Alert_ConversationOpenOffline", "A contact is possibly appearing offline *"))
        lstAlerts.Items(5).Checked = xSettings.Alert_ConversationOpenOffline

        lstAlerts.Items.Add(Language.Settings("Alert_ContactNickName", "A contact changes their nick name"))
        lstAlerts.Items(6).Checked = xSettings.Alert_ContactNickName

        lstAlerts.Items.Add(Language.Settings("Alert_ContactPSM", "A contact changes their personal message"))
        lstAlerts.Items(7).Checked = xSettings.Alert_ContactPSM

        lstAlerts.Items.Add(Language.Settings("Alert_ContactMusic", "A contact changes their music"))
        lstAlerts.Items(8).Checked = xSettings.Alert_ContactMusic

        ' Facebook alerts reuse the sign-out and sign-in keys but read their own FBAlert settings.
        lstFBAlerts.Items.Clear()
        lstFBAlerts.Items.Add(Language.Settings("Alert_SignOut", "A contact signs out"))
        lstFBAlerts.Items(0).Checked = xSettings.FBAlert_SignOut
        lstFBAlerts.Items.Add(Language.Settings("Alert_SignIn", "A contact signs in"))
        lstFBAlerts.Items(1).Checked = xSettings.FBAlert_SignIn
        lstFBAlerts.Items.Add(Language.Settings("Alert_Message", "A message is received"))
        lstFBAlerts.Items(2).Checked = xSettings.FBAlert_MessageReceived

        lstFacebookSync.Items.Clear()
        lstFacebookSync.Items.Add(Language.Settings("FacebookSyncProfilePic", "My Facebook profile picture"))
        lstFacebookSync.Items(0).Checked = xSettings.FacebookSyncProfilePic
        lstFacebookSync.Items.Add(Language.Settings("FacebookSyncStatus", "My Facebook status"))
        lstFacebookSync.Items(1).Checked = xSettings.FacebookSyncStatus

        Me.AlertStyle.Items.Clear()
        ' The first style's caption is a fixed literal; only the second is translated.
        Me.AlertStyle.Items.Add("MessengerDiscovery")
        Me.AlertStyle.Items.Add(Language.Settings("AlertsStyle2", "Native Windows Live messenger"))

        Me.ShowContactBy.Items.Clear()
        Me.ShowContactBy.Items.Add(Language.Settings("ShowContactBy_Email", "Email address"))
        Me.ShowContactBy.Items.Add(Language.Settings("ShowContactBy_FN", "Friendly name"))

        Me.AlertShowContactBy.Items.Clear()
        Me.AlertShowContactBy.Items.Add(Language.Settings("ShowContactBy_Email", "Email address"))
        Me.AlertShowContactBy.Items.Add(Language.Settings("ShowContactBy_FN", "Friendly name"))

        ' Each caption is looked up by the control's name, with the control's current text as the
        ' second argument.
        Me.InterfaceLanguageLabel.Text = Language.Settings("InterfaceLanguageLabel", InterfaceLanguageLabel.Text)
        Me.CommandPrefixLabel.Text = Language.Settings("CommandPrefixLabel", CommandPrefixLabel.Text)
        Me.SignOutClear.Text = Language.Settings("SignOutClear", SignOutClear.Text)
        Me.MDToday.Text = Language.Settings("MDToday", MDToday.Text)
        Me.SortContactsByLabel.Text = Language.Settings("SortContactsByLabel", SortContactsByLabel.Text)
        Me.Polygamy.Text = Language.Settings("Polygamy", Polygamy.Text)
        Me.DisableDoubleClickGroup.Text = Language.Settings("DisableDoubleClickGroup", DisableDoubleClickGroup.Text)
        Me.SignInOfflineLabel.Text = Language.Settings("SignInOfflineLabel", SignInOfflineLabel.Text)
        Me.UseGoogle.Text = Language.Settings("UseGoogle", UseGoogle.Text)
        Me.NoIdle.Text = Language.Settings("NoIdle", NoIdle.Text)
        Me.CLCaptionLabel.Text = Language.Settings("CLCaptionLabel", CLCaptionLabel.Text)
        Me.AutoUnblock.Text = Language.Settings("AutoUnblock", AutoUnblock.Text)
        Me.ShowRecentFN.Text = Language.Settings("ShowRecentFN", ShowRecentFN.Text)
        Me.TypingMessage.Text = Language.Settings("TypingMessage", TypingMessage.Text)
        Me.ChatNameLabel.Text = Language.Settings("ChatNameLabel", ChatNameLabel.Text)
        Me.UnlimitedNudges.Text = Language.Settings("UnlimitedNudges", UnlimitedNudges.Text)
        Me.UnlimitedFileTransfer.Text = Language.Settings("UnlimitedFileTransfer", UnlimitedFileTransfer.Text)
        Me.DisablePhotoshare.Text = Language.Settings("DisablePhotoshare", DisablePhotoshare.Text)
        Me.NoRecordMessage.Text = Language.Settings("NoRecordMessage", NoRecordMessage.Text)
        Me.NoNudgeShake.Text = Language.Settings("NoNudgeShake", NoNudgeShake.Text)
        Me.RightAlignMessages.Text = Language.Settings("RightAlignMessages", RightAlignMessages.Text)
        Me.CapitalizeFirstLetter.Text = Language.Settings("CapitalizeFirstLetter", CapitalizeFirstLetter.Text)
        Me.MessageTrim.Text = Language.Settings("MessageTrim", MessageTrim.Text)
        Me.FlashScroll.Text = Language.Settings("FlashScroll", FlashScroll.Text)
        Me.RemoveReceiveFormat.Text = Language.Settings("RemoveReceiveFormat", RemoveReceiveFormat.Text)
        Me.RAContactMessages.Text = Language.Settings("RAContactMessages", RAContactMessages.Text)
        Me.RecvBringToFront.Text = Language.Settings("RecvBringToFront", RecvBringToFront.Text)
        Me.NoBlink.Text = Language.Settings("NoBlink", NoBlink.Text)
        Me.AlertShowContactByLabel.Text = Language.Settings("AlertShowContactByLabel", AlertShowContactByLabel.Text)
        Me.AlertSound.Text = Language.Settings("AlertSound", AlertSound.Text)
        Me.AlertSoundInfo.Text = Language.Settings("AlertSoundInfo", AlertSoundInfo.Text)
        Me.AlertDisplayCorner.Text = Language.Settings("AlertDisplayCorner", AlertDisplayCorner.Text)
        Me.AlertBlocked.Text = Language.Settings("AlertBlocked", AlertBlocked.Text)
        Me.NoAlertAway.Text = Language.Settings("NoAlertAway", NoAlertAway.Text)
        Me.NoAlertBusy.Text = Language.Settings("NoAlertBusy", NoAlertBusy.Text)
        Me.NoAlertAppearOffline.Text = Language.Settings("NoAlertAppearOffline", NoAlertAppearOffline.Text)
        Me.PinnedInfo1.Text = Language.Settings("PinnedInfo1", PinnedInfo1.Text)
        Me.PinnedInfo2.Text = Language.Settings("PinnedInfo2", PinnedInfo2.Text)
        Me.AlertsInfo1.Text = Language.Settings("AlertsInfo1", AlertsInfo1.Text)
        Me.AlertsInfo2.Text = Language.Settings("AlertsInfo2", AlertsInfo2.Text)
        Me.OnlyPinOnline.Text = Language.Settings("OnlyPinOnline", OnlyPinOnline.Text)
        Me.PhishingInfo1.Text = Language.Settings("PhishingInfo1", PhishingInfo1.Text)
        Me.PhishingInfo2.Text = Language.Settings("PhishingInfo2", PhishingInfo2.Text)
        Me.PhishingProtection.Text = Language.Settings("PhishingProtection", PhishingProtection.Text)
        Me.PoweredBy.Text = Language.Settings("PoweredBy", PoweredBy.Text)
        Me.EmoticonProtection.Text = Language.Settings("EmoticonProtection", EmoticonProtection.Text)
        Me.MessageFlood.Text = Language.Settings("MessageFlood", MessageFlood.Text)
        Me.PluginInfo1.Text = Language.Settings("PluginInfo1", PluginInfo1.Text)
        Me.PluginInfo2.Text = Language.Settings("PluginInfo2", PluginInfo2.Text)
        Me.FacebookAccountInfo1.Text = Language.Settings("FacebookAccountInfo1", FacebookAccountInfo1.Text)
        Me.FacebookAccountInfo2.Text = Language.Settings("FacebookAccountInfo2", FacebookAccountInfo2.Text)

        Me.Button2.Text = Language.Settings("Button2", Button2.Text)
        Me.Button3.Text = Language.Settings("Button3", Button3.Text)
        Me.btnOk.Text = Language.Settings("btnOk", btnOk.Text)
        Me.btnCancel.Text = Language.Settings("btnCancel", btnCancel.Text)
        Me.btnApply.Text = Language.Settings("btnApply", btnApply.Text)
        ' The ShowAlertWhen key serves three controls, and FBShowAnAlertWhen copies the first, so
        ' all four show the same text.
        Me.ShowAlertWhen.Text = Language.Settings("ShowAlertWhen", ShowAlertWhen.Text)
        Me.ShowAlertWhenLabel.Text = Language.Settings("ShowAlertWhen", ShowAlertWhenLabel.Text)
        Me.FacebookShowAlertWhen.Text = Language.Settings("ShowAlertWhen", FacebookShowAlertWhen.Text)
        Me.FBShowAnAlertWhen.Text = Me.ShowAlertWhen.Text

        Me.AlertSkinPreviewLabel.Text = Language.Settings("AlertSkinPreviewLabel", AlertSkinPreviewLabel.Text)
        Me.AlertSkinLabel.Text = Language.Settings("AlertSkinLabel", AlertSkinLabel.Text)
        Me.AlertSkinLabel2.Text = Me.AlertSkinLabel.Text

        Me.DownloadPlugins.Text = Language.Settings("DownloadPlugins", DownloadPlugins.Text)
        Me.AlertSkinDownload.Text = Language.Settings("AlertSkinDownload", AlertSkinDownload.Text)
        Me.WCRecordLabel.Text = Language.Settings("WCRecordLabel", WCRecordLabel.Text)
        Me.EventLogFile.Text = Language.Settings("EventLogFile", EventLogFile.Text)
        Me.EventLogOnTop.Text = Language.Settings("EventLogOnTop", EventLogOnTop.Text)
        Me.RemoveAdvertisingContactList.Text = Language.Settings("RemoveAdvertisingContactList", RemoveAdvertisingContactList.Text)
        Me.AlertFiltersLabel.Text = Language.Settings("AlertFiltersLabel", AlertFiltersLabel.Text)
        Me.AlertFilterInfoLabel.Text = Language.Settings("AlertFilterInfoLabel", AlertFilterInfoLabel.Text)
        Me.ShowAlertForLabel.Text = Language.Settings("ShowAlertFor", ShowAlertForLabel.Text)
        Me.FacebookInfo1.Text = Language.Settings("FacebookInfo1", FacebookInfo1.Text)
        Me.FacebookInfo2.Text = Language.Settings("FacebookInfo2", FacebookInfo2.Text)
        Me.AutoFBLogin.Text = Language.Settings("AutoFBLogin", AutoFBLogin.Text)

        Me.FacebookEmoticons.Text = Language.Settings("FacebookEmoticons", FacebookEmoticons.Text)
        Me.EnableFacebook.Text = Language.Settings("EnableFacebook", EnableFacebook.Text)
        Me.FBEmailCaption.Text = Language.Settings("FBEmailCaption", FBEmailCaption.Text)
        Me.FBPasswordCaption.Text = Language.Settings("FBPasswordCaption", FBPasswordCaption.Text)
        Me.SoundTheme.Text = Language.Settings("SoundTheme", SoundTheme.Text)
        Me.FacebookSyncLabel.Text = Language.Settings("FacebookSyncLabel", FacebookSyncLabel.Text)
        Me.ShowAsMobile.Text = Language.Settings("ShowAsMobile", ShowAsMobile.Text)
        Me.Win7TrayMenu.Text = Language.Settings("Win7TrayMenu", Win7TrayMenu.Text)
        Me.MDTrayMenu.Text = Language.Settings("MDTrayMenu", MDTrayMenu.Text)
        Me.ShowMDBar.Text = Language.Settings("ShowMDBar", ShowMDBar.Text)
        Me.LotsOfBandwidth.Text = Language.Settings("LotsOfBandwidth", LotsOfBandwidth.Text)
        Me.LittleBandwidth.Text = Language.Settings("LittleBandwidth", LittleBandwidth.Text)
        Me.lblAlertStyle.Text = Language.Settings("lblAlertStyle", lblAlertStyle.Text)

        Me.FBSounds.Items.Clear()
        Me.FBSounds.Items.Add(Language.Settings("FBSounds1", "Windows Live Messenger"))
        Me.FBSounds.Items.Add(Language.Settings("FBSounds2", "MessengerDiscovery"))
        Me.FBSounds.Items.Add(Language.Settings("FBSounds3", "None"))

        Me.InfoBox1.Info = Language.Settings("InfoBox1", InfoBox1.Info)
        Me.InfoBox2.Info = Language.Settings("InfoBox2", InfoBox2.Info)
        Me.InfoBox4.Info = Language.Settings("InfoBox4", InfoBox4.Info)
        Me.InfoBox5.Info = Language.Settings("InfoBox5", InfoBox5.Info)
        Me.InfoBox6.Info = Language.Settings("InfoBox6", InfoBox6.Info)
        ' InfoBox borders take the form's BackColor, which the constructor reads from
        ' RegistrySettings before calling this method.
        Me.InfoBox1.BorderColor = Me.BackColor
        Me.InfoBox2.BorderColor = Me.BackColor
        Me.InfoBox4.BorderColor = Me.BackColor
        Me.InfoBox5.BorderColor = Me.BackColor
        Me.InfoBox6.BorderColor = Me.BackColor
        Me.lvPlugins.Columns(0).Text = Language.Settings("lvPlugins(0)", Me.lvPlugins.Columns(0).Text)
        Me.lvPlugins.Columns(1).Text = Language.Settings("lvPlugins(1)", Me.lvPlugins.Columns(1).Text)
        Me.lvPlugins.Columns(2).Text = Language.Settings("lvPlugins(2)", Me.lvPlugins.Columns(2).Text)

        ' Runs last because the positions it computes use label and button widths after the new
        ' text is set.
        Me.ResizeAfterLanguage()
    End Sub
#End Region

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Saves, then closes with OK; Apply saves without closing, and Cancel closes without
        ' calling SaveSettings.
        SaveSettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub MinButton_Click(ByVal Index As Integer) Handles MinButton.Clicked
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub RefreshChatNameInfoBox()
        ' The chat name label and InfoBox5 are active only while ChatName has text.
        If ChatName.Text.Length > 0 Then
            Me.ChatNameLabel.Enabled = True
            Me.InfoBox5.Visible = True
        Else
            Me.ChatNameLabel.Enabled = False
            Me.InfoBox5.Visible = False
        End If
    End Sub

    Private Sub ChatName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChatName.TextChanged
        RefreshChatNameInfoBox()
    End Sub

    Private Sub CommandPrefix_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles CommandPrefix.LostFocus
        ' An empty command prefix is not kept: leaving the box empty restores "!".
        If Me.CommandPrefix.Text.Length = 0 Then Me.CommandPrefix.Text = "!"
    End Sub

    Private Sub PinnedContacts_FinishedLoading() Handles PinnedContacts.FinishedLoading
        ' Saved pinned contacts are checked first; nothing is checked when the saved list is
        ' Nothing or empty.
        If CurrentUser.Settings.PinnedContactList Is Nothing = False AndAlso CurrentUser.Settings.PinnedContactList.Count > 0 Then
            Me.PinnedContacts.CheckFromArrayList(CurrentUser.Settings.PinnedContactList)
        End If
        Dim NoneText As String = Language.Settings("None", "None")
        If Me.PinnedContacts.Items.Count > 0 Then
            ' Adds one skin sub-item per contact: the contact's Skin when MDMain reports it
            ' pinned, otherwise the translated None. If MDMain has no pinned list, no sub-item is
            ' added, and PinnedContacts_ItemChecked then leaves the item alone.
            For Each item As ListViewItem In Me.PinnedContacts.Items
                If item Is Nothing Then
                    Continue For
                End If
                If MDMain.Instance.PinnedContacts Is Nothing = False Then
                    If MDMain.Instance.PinnedContacts.IsPinned(item.Tag) Then
                        Dim xContact As Contact = DirectCast(item.Tag, Contact)
                        If xContact Is Nothing = False Then
                            item.SubItems.Add(xContact.Skin)
                        Else
                            item.SubItems.Add(NoneText)
                        End If

                    Else
                        item.SubItems.Add(NoneText)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub AlertFilter_FinishedLoading() Handles AlertFilter.FinishedLoading
        ' Checks the contacts saved in the alert filter; per the column note, checked contacts get
        ' no alerts.
        Me.AlertFilter.CheckFromArrayList(CurrentUser.Settings.AlertFilter)
    End Sub

    Private Sub PinnedContacts_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles PinnedContacts.ItemChecked
        ' Only items that got a skin sub-item are updated: checking shows Default, and unchecking
        ' shows the translated None.
        If e.Item.SubItems.Count > 1 Then
            If e.Item.Checked Then
                e.Item.SubItems(1).Text = "Default"
            Else
                e.Item.SubItems(1).Text = Language.Settings("None", "None")
            End If
        End If
    End Sub

    Private Sub mnuPinSkin_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuPinSkin.ItemClicked
        ' Both menu handlers act on the first selected item and expect its skin text in
        ' SubItems(1).
        If Me.PinnedContacts.SelectedItems.Count < 1 Then
            Exit Sub
        End If
        ' Picking the skin that is already shown unpins the contact, and
        ' PinnedContacts_ItemChecked then resets the text to None.
        If Me.PinnedContacts.SelectedItems(0).SubItems(1).Text = e.ClickedItem.Text Then
            Me.PinnedContacts.SelectedItems(0).Checked = False
        Else
            ' Checked is set before the text because checking an unchecked item makes
            ' PinnedContacts_ItemChecked write Default, which the next line replaces with the
            ' chosen skin.
            Me.PinnedContacts.SelectedItems(0).Checked = True
            Me.PinnedContacts.SelectedItems(0).SubItems(1).Text = e.ClickedItem.Text
        End If
    End Sub

    Private Sub mnuPinSkin_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuPinSkin.Opening
        If Me.PinnedContacts.SelectedItems.Count < 1 Then
            Exit Sub
        End If
        ' Ticks only the entry whose text equals the selected contact's skin; the loop casts every
        ' menu entry to ToolStripMenuItem.
        For Each item As ToolStripMenuItem In mnuPinSkin.Items
            item.Checked = False
            If item.Text = Me.PinnedContacts.SelectedItems(0).SubItems(1).Text Then
                item.Checked = True
            End If
        Next
    End Sub

    Public Sub RefreshAlertPositionImage()
        ' Maps AlertPosition to a picture and two labels: 1 is top left, 2 top right, 3 bottom
        ' right, and 0 or any other value bottom left.
        Select Case AlertPosition
            Case 1
                PictureBox1.Image = My.Resources.alert_1
                AlertPositionLabel1.Text = Language.Settings("TopLeft", "Top left")
                AlertPositionLabel2.Text = Language.Settings("TopLeftNote", "Alerts will start at the top left and grow downwards")
            Case 2
                PictureBox1.Image = My.Resources.alert_2
                AlertPositionLabel1.Text = Language.Settings("TopRight", "Top right")
                AlertPositionLabel2.Text = Language.Settings("TopRightNote", "Alerts will start at the top right and grow downwards")
            Case 3
                PictureBox1.Image = My.Resources.alert_3
                AlertPositionLabel1.Text = Language.Settings("BottomRight", "Bottom right")
                AlertPositionLabel2.Text = Language.Settings("BottomRightNote", "Alerts will start at the bottom right and grow upwards")
            Case Else
                PictureBox1.Image = My.Resources.alert_0
                AlertPositionLabel1.Text = Language.Settings("BottomLeft", "Bottom left")
                AlertPositionLabel2.Text = Language.Settings("BottomLeftNote", "Alerts will start at the bottom left and grow upwards")
        End Select
    End Sub

    Private Sub lvPlugins_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvPlugins.SelectedIndexChanged
        RefreshPluginsButtons()
    End Sub

    Private Sub RefreshPluginsButtons()
        Dim xEnabled As Boolean = False
        Dim xSelectedItem As ListViewItem = Nothing
        ' With nothing selected, the first plugin stands in, so the buttons reflect item 0 until
        ' the user picks another.
        If Me.lvPlugins.SelectedItems.Count = 0 And Me.lvPlugins.Items.Count > 0 Then
            xSelectedItem = Me.lvPlugins.Items(0)
        ElseIf Me.lvPlugins.SelectedItems.Count > 0 Then
            xSelectedItem = Me.lvPlugins.SelectedItems(0)
        End If

        Try
            If xSelectedItem Is Nothing = False Then
                Dim xLoadedPlugin As LoadedPlugin = xSelectedItem.Tag
                If xLoadedPlugin IsNot Nothing Then
                    ' Button2 needs a plugin that is enabled and whose PlugIn object is loaded.
                    If xLoadedPlugin.Enabled = True And xLoadedPlugin.PlugIn Is Nothing = False Then
                        xEnabled = True
                    End If
                End If
            End If
            Me.Button2.Enabled = xEnabled
            xEnabled = False
            If xSelectedItem Is Nothing = False Then
                Dim xLoadedPlugin As LoadedPlugin = xSelectedItem.Tag
                If xLoadedPlugin IsNot Nothing Then
                    ' Button3 is enabled for any plugin that is not already marked
                    ' DeleteOnStartup.
                    If xLoadedPlugin.DeleteOnStartup = False Then
                        xEnabled = True
                    End If
                End If
            End If
            Me.Button3.Enabled = xEnabled
        Catch ex As Exception

        End Try


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        SaveSettings()
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' Picks the quadrant of the click. For a 200 by 100 picture, a click at (150, 20) is top
        ' right and sets 2; a click exactly on either midline matches no case and keeps the old
        ' position.
        If e.X < PictureBox1.Width / 2 And e.Y < PictureBox1.Height / 2 Then
            Me.AlertPosition = 1
        End If
        If e.X > PictureBox1.Width / 2 And e.Y < PictureBox1.Height / 2 Then
            Me.AlertPosition = 2
        End If
        If e.X < PictureBox1.Width / 2 And e.Y > PictureBox1.Height / 2 Then
            Me.AlertPosition = 0
        End If
        If e.X > PictureBox1.Width / 2 And e.Y > PictureBox1.Height / 2 Then
            Me.AlertPosition = 3
        End If
        ' Redraws the picture and labels for whichever position is now set.
        RefreshAlertPositionImage()
    End Sub

    Private Sub CapitalizeFirstLetter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CapitalizeFirstLetter.CheckedChanged

    End Sub
End Class
