' Copies the settings dialog to and from two stores: per-user values in CurrentUser.Settings and
' shared values in the GeneralSettings object from MessengerDiscovery2Core.Settings.values, with a
' few flags written through SaveDWORD and read back through GetDWORD. LoadSettings fills the
' language, plugin, skin and option controls from those stores and moves some per-user flags into
' DWORD values. SaveSettings writes the controls back, persists both stores, then refreshes the
' language, plugins, tray menu, bar, event log window and Facebook window.
' RefreshMDAlertSettingsVisible lays out the alert page from the chosen alert style, and the form
' event handlers keep the title buttons in step with focus and detach handlers on close.
Imports MessengerDiscovery2Core
Imports System.Runtime.InteropServices
Imports System.IO
Imports MessengerDiscovery2.RegistrySettings

Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Any exception ends the save part-way through, and only a message box reports it. The focus
    ''' call and the Apply button reset after the Try still run, so Apply is disabled even when a
    ''' save failed.
    ''' </summary>
    Public Sub SaveSettings()
        Try
            ' At least one of the bar and the tray menu must stay on. If both boxes are unchecked,
            ' the bar box is checked again, so the bar value written below becomes True.
            If MDTrayMenu.Checked = False And ShowMDBar.Checked = False Then
                ShowMDBar.Checked = True
            End If

            Dim generalSettings As MessengerDiscovery2Core.GeneralSettings
            With CurrentUser.Settings
                ' GeneralSettings is tested with Is Nothing in LoadSettings, so it is a reference
                ' type. Assignments through this variable therefore change the shared
                ' Settings.values object that Settings.SaveSettings later persists.
                generalSettings = MessengerDiscovery2Core.Settings.values
                If LanguageSelection.SelectedItem <> Nothing Then
                    generalSettings.Language = LanguageSelection.SelectedItem.ToString
                End If
                ' If several items are checked, the last one wins. If none is checked, the stored
                ' skin keeps its old value.
                For i As Integer = 0 To AlertSkin.Items.Count - 1
                    If AlertSkin.Items(i).Checked = True Then
                        .AlertSkin = AlertSkin.Items(i).Text
                    End If
                Next

                Dim plugin As LoadedPlugin
                ' Only rows tagged with a LoadedPlugin count. Their checkbox becomes the plugin's
                ' Enabled flag, which RefreshLoadedPlugins and SavePluginData use further down.
                For Each item As ListViewItem In lvPlugins.Items
                    If TypeOf item.Tag Is LoadedPlugin Then
                        plugin = CType(item.Tag, LoadedPlugin)
                        plugin.Enabled = item.Checked
                    End If
                Next

                .RemoveTypingMessage = TypingMessage.Checked
                .UseGoogle = UseGoogle.Checked

                .PhishingProtection = PhishingProtection.Checked
                .NoIdle = NoIdle.Checked

                .EmoticonProtection = EmoticonProtection.Checked

                .RightAlignMessages = RightAlignMessages.Checked
                .CapitalizeFirstLetter = CapitalizeFirstLetter.Checked
                .MessageTrim = MessageTrim.Checked
                .RemoveReceiveFormat = RemoveReceiveFormat.Checked
                .RAContactMessages = RAContactMessages.Checked
                .FlashScroll = FlashScroll.Checked
                .NoRecordMessage = NoRecordMessage.Checked

                .AlertSound = AlertSound.Checked
                .AutoUnblock = AutoUnblock.Checked
                .MDToday = MDToday.Checked
                .EventLogFile = EventLogFile.Checked
                .EventLogOnTop = EventLogOnTop.Checked

                .AutoFBLogin = AutoFBLogin.Checked
                .FacebookEmoticons = FacebookEmoticons.Checked
                .EnableFacebook = EnableFacebook.Checked
                .ShowAsMobile = ShowAsMobile.Checked
                .FBSounds = FBSounds.SelectedIndex
                .NoAlertAway = NoAlertAway.Checked
                .NoAlertBusy = NoAlertBusy.Checked
                .NoAlertAppearOffline = NoAlertAppearOffline.Checked

                .SignInOffline = SignInOffline.SelectedIndex
                .FBPassword = FBPassword.Text
                .FBEmail = FBEmail.Text

                .CommandPrefix = CommandPrefix.Text
                .ChatName = ChatName.Text
                .EventLogFilePath = EventLogFilePath.Text
                ' An empty or missing log path turns file logging off even when its box is
                ' checked, so logging never starts without a path.
                If IsNothing(EventLogFilePath.Text) Then
                    .EventLogFile = False
                Else
                    If EventLogFilePath.Text.Length = 0 Then
                        .EventLogFile = False
                    End If
                End If
                .WCRecordPath = WCRecordPath.Text
                ' While the list is still loading asynchronously, the stored pinned list and
                ' contact skins are left as they are. This keeps a partly filled list from
                ' replacing them.
                If Me.PinnedContacts.AsyncLoading = False Then
                    .PinnedContactList = Me.PinnedContacts.ArrayListFromCheck()
                    For Each lstItem As ListViewItem In Me.PinnedContacts.Items
                        If lstItem.Checked Then
                            Dim ctc As Contact
                            ctc = CType(lstItem.Tag, Contact)
                            ' Each checked row's Tag must be a Contact, and the row must have a
                            ' second column holding the skin name chosen for it.
                            ctc.Skin = lstItem.SubItems(1).Text
                        End If
                    Next
                End If
                If Me.AlertFilter.AsyncLoading = False Then
                    .AlertFilter = Me.AlertFilter.ArrayListFromCheck()
                End If
                ' AlertPosition is the form's own field, set in LoadSettings and shown by
                ' RefreshAlertPositionImage. It is stored here rather than read from a control.
                .AlertPosition = AlertPosition

                .AlertDuration = AlertDuration.Value
                .FBContactRefresh = FBContactRefresh.Value

                ' Each flag is tied to a fixed item position in the list, from 0 to 8. Reordering
                ' or inserting items in the list changes which setting each box controls.
                .Alert_SignOut = lstAlerts.Items(0).Checked
                .Alert_SignIn = lstAlerts.Items(1).Checked
                .Alert_StatusChange = lstAlerts.Items(2).Checked
                .Alert_ConversationOpen = lstAlerts.Items(3).Checked
                .Alert_ConversationClosed = lstAlerts.Items(4).Checked
                .Alert_ConversationOpenOffline = lstAlerts.Items(5).Checked

                .Alert_ContactNickName = lstAlerts.Items(6).Checked
                .Alert_ContactPSM = lstAlerts.Items(7).Checked
                .Alert_ContactMusic = lstAlerts.Items(8).Checked

                ' These Facebook lists use the same fixed item positions as the alert list above.
                .FBAlert_SignOut = lstFBAlerts.Items(0).Checked
                .FBAlert_SignIn = lstFBAlerts.Items(1).Checked
                .FBAlert_MessageReceived = lstFBAlerts.Items(2).Checked

                .FacebookSyncProfilePic = lstFacebookSync.Items(0).Checked
                .FacebookSyncStatus = lstFacebookSync.Items(1).Checked

                .FacebookSyncProfilePic = lstFacebookSync.Items(0).Checked
                .FacebookSyncStatus = lstFacebookSync.Items(1).Checked
                .OnlyPinOnline = OnlyPinOnline.Checked
                .AlertBlocked = AlertBlocked.Checked
                .MessageFlood = MessageFlood.Checked
                .SignOutClear = SignOutClear.Checked

                .ShowContactBy = ShowContactBy.SelectedIndex
                .AlertShowContactBy = AlertShowContactBy.SelectedIndex

                .AlertStyle = AlertStyle.SelectedIndex


                ' These two flags go to the DWORD store, where LoadSettings reads them back with
                ' GetDWORD and treats any nonzero value as checked.
                SaveDWORD("Polygamy", Polygamy.Checked)
                SaveDWORD("Win7TrayMenu", Win7TrayMenu.Checked)

                ' These options go to the shared general settings, and LoadSettings later fills
                ' their boxes from that store.
                generalSettings.RecvBringToFront = RecvBringToFront.Checked
                generalSettings.NoBlink = NoBlink.Checked
                generalSettings.DisableDoubleClickGroup = DisableDoubleClickGroup.Checked
                generalSettings.DisablePhotoshare = DisablePhotoshare.Checked
                generalSettings.UnlimitedFileTransfer = UnlimitedFileTransfer.Checked
                generalSettings.UnlimitedNudges = UnlimitedNudges.Checked
                generalSettings.NoNudgeShake = NoNudgeShake.Checked
                generalSettings.ShowMDBar = ShowMDBar.Checked
                generalSettings.MDTrayMenu = MDTrayMenu.Checked
                generalSettings.ShowRecentFN = ShowRecentFN.Checked

                .CLCaption = CLCaption.Text
                ' The new caption is stored, shared through SharedValues and applied to the
                ' contact list window right away with SetWindowText.
                SharedValues.CLCaption = .CLCaption
                SetWindowText(MessengerWindows.ContactListWindowHandle, Me.CLCaption.Text)

                ' These options are also written per-user. On the next LoadSettings, any of them
                ' that is True is written to the DWORD store as -1 and reset to False.
                .DisableDoubleClickGroup = DisableDoubleClickGroup.Checked
                .Polygamy = Polygamy.Checked
                .RecvBringToFront = RecvBringToFront.Checked
                .NoBlink = NoBlink.Checked
                .UnlimitedFileTransfer = UnlimitedFileTransfer.Checked
                .DisablePhotoshare = DisablePhotoshare.Checked
                .UnlimitedNudges = UnlimitedNudges.Checked
                .NoNudgeShake = NoNudgeShake.Checked
                .ShowRecentFN = ShowRecentFN.Checked

                .RemoveAdvertisingContactList = RemoveAdvertisingContactList.Checked
            End With

            ' The event log window is shown when it is set to stay on top and hidden otherwise.
            frmEventLog.Instance.TopMost = CurrentUser.Settings.EventLogOnTop

            If frmEventLog.Instance.TopMost = True Then
                frmEventLog.Instance.Show()
            Else
                frmEventLog.Instance.Hide()
            End If

            'added in onto v2.19
            If Not MDMain.Instance.FBChat Is Nothing Then
                MDMain.Instance.FBChat.ContactLoadingInterval = FBContactRefresh.Value
            End If

            ' Pinned contacts are reloaded after the pinned list and skins above have been
            ' updated.
            MDMain.Instance.PinnedContacts.Load()

            ' The shared store and the per-user store are persisted separately, in that order.
            MessengerDiscovery2Core.Settings.SaveSettings()

            UserSettings.Save()

            Language.Refreshlanguage()
            ' This runs after the Enabled flags were set from the plugin list, so the refresh sees
            ' the new choices.
            PluginHandler.RefreshLoadedPlugins()
            PluginHandler.SavePluginData()
            MDMain.Instance.TrayMenu.Visible = MDTrayMenu.Checked
            SharedValues.UpdateMDBar()
            ' The Facebook window gets the new button and sync settings only while it still exists
            ' and is not disposed.
            If Not MDMain.Instance.FBWindow Is Nothing AndAlso Not MDMain.Instance.FBWindow.IsDisposed Then
                MDMain.Instance.FBWindow.RefreshFacebookButton()
                MDMain.Instance.FBWindow.UpdateWLMDPToFacebookProfilePic()
                MDMain.Instance.FBWindow.UpdateWLMPSMToFacebookStatus()
            End If

            ' blRestart is raised elsewhere. The notice shows once per save and then the flag is
            ' cleared.
            If blRestart Then
                MsgBox(Language.Settings("WLMRestart", "You have changed a setting that requires Windows Live Messenger to be restarted. Changes will be seen next time you launch Windows Live Messenger"), MsgBoxStyle.Information)
                blRestart = False
            End If
        Catch ex As Exception
            MsgBox("Error in SaveSettings: " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Me.Focus()

        btnApply.Enabled = False
    End Sub

    Private Sub LoadSettings()
        Try

            ' LoadingSettings stays True while controls are filled from stored values and is reset
            ' when the load ends.
            LoadingSettings = True

            Dim cus As CurrentUserSettings = CurrentUser.Settings
            Dim generalSettings As MessengerDiscovery2Core.GeneralSettings = MessengerDiscovery2Core.Settings.values
            ' If either store is missing, the method returns without touching the controls. Exit
            ' Sub bypasses the reset after the Try, so the flag is cleared here.
            If cus Is Nothing Or generalSettings Is Nothing Then
                LoadingSettings = False
                Exit Sub
            End If
            LanguageSelection.Items.Clear()

            Dim dirLangs As New System.IO.DirectoryInfo(MDMain.DataPath & "\Languages\")
            Dim fiLangs() As System.IO.FileInfo
            Dim Filename As String
            Dim I As Integer

            ' If the Languages folder is missing, GetFiles throws, and the catch below reports the
            ' error.
            fiLangs = dirLangs.GetFiles("*.ini")

            For Each f As System.IO.FileInfo In fiLangs
                Filename = System.IO.Path.GetFileNameWithoutExtension(f.ToString)
                ' Only files whose version is at least the current one are listed. The active
                ' language is selected by matching its file name.
                If Language.LanguageFileVersion(Filename) >= Language.CurrentVersion Then
                    I = LanguageSelection.Items.Add(Filename)
                    If Language.strLanguage = Filename Then LanguageSelection.SelectedItem = LanguageSelection.Items.Item(I)
                End If
            Next

            lvPlugins.Items.Clear()
            lvPlugins.FullRowSelect = True
            lvPlugins.HideSelection = False
            ' The first three images are fixed: 0 for a plugin, 1 for a disabled plugin and 2 for
            ' an error. Plugin icons are added after them.
            Dim iml As New ImageList
            iml.Images.Add(My.Resources.plugin)
            iml.Images.Add(My.Resources.plugin_disabled)
            iml.Images.Add(My.Resources.plugin_error)
            lvPlugins.SmallImageList = iml
            lvPlugins.LargeImageList = iml
            lvPlugins.BeginUpdate()
            Dim nextImageIndex As Integer
            For Each lp As LoadedPlugin In PluginHandler.Plugins
                Dim item As New ListViewItem
                ' The shown name is the text after the last backslash. If there is no backslash,
                ' LastIndexOf gives -1, so the whole path is shown.
                item.Text = lp.Path.Substring(lp.Path.LastIndexOf("\") + 1)
                item.Checked = lp.Enabled
                item.Tag = lp
                item.SubItems.Add(lp.Author)
                item.SubItems.Add(lp.Name)
                ' A plugin that is enabled but has no instance gets the error image. One with an
                ' instance uses its own icon if it has one, or else image 0. A disabled plugin
                ' gets image 1.
                If lp.Enabled And lp.PlugIn Is Nothing Then
                    item.ImageIndex = 2
                ElseIf lp.Enabled And Not lp.PlugIn Is Nothing Then
                    If Not lp.PlugIn.Icon Is Nothing Then
                        ' The index is taken before the Add call. For example, with the three
                        ' fixed images, the first plugin icon gets index 3 and the next gets 4.
                        nextImageIndex = iml.Images.Count
                        iml.Images.Add(lp.PlugIn.Icon)
                        item.ImageIndex = nextImageIndex
                    Else
                        item.ImageIndex = 0
                    End If
                Else
                    item.ImageIndex = 1
                End If
                lvPlugins.Items.Add(item)
            Next
            If lvPlugins.Items.Count > 0 Then lvPlugins.Items.Item(0).Selected = True
            With lvPlugins
                .EndUpdate()
                .Refresh()
            End With
            RefreshPluginsButtons()

            SignInOffline.Items.Clear()

            ' Six entries are built, with texts from the language file and "Error" as the
            ' fallback. The list was just cleared, so Add returns I. A stored value outside 0 to 5
            ' leaves nothing selected.
            For I = 0 To 5
                Dim index As Integer = SignInOffline.Items.Add(Language.Settings("SignInOffline_" & I.ToString, "Error"))
                If (index = cus.SignInOffline) Then
                    SignInOffline.SelectedItem = SignInOffline.Items.Item(index)
                End If
            Next

            Dim selectedItem As ListViewItem = Nothing

            ' Each subfolder of the alert skins path is one skin. Names in the user's DeleteSkin
            ' list are skipped, and each skin that is kept also goes into the pin skin menu.
            Dim dirSkins As New System.IO.DirectoryInfo(MDMain.Instance.Alerts.AlertSkinsPath)
            Dim subDirSkins As System.IO.DirectoryInfo() = dirSkins.GetDirectories()
            Dim skinName As String

            AlertSkin.Items.Clear()
            mnuPinSkin.Items.Clear()

            For Each dir As System.IO.DirectoryInfo In subDirSkins
                skinName = dir.Name
                If cus.DeleteSkin.Contains(skinName) = False Then
                    Dim skinItem As New ListViewItem
                    skinItem.Text = skinName
                    AlertSkin.Items.Add(skinItem)
                    If CurrentUser.Settings.AlertSkin = skinName Then
                        selectedItem = skinItem
                    End If
                    mnuPinSkin.Items.Add(skinName)
                End If
            Next
            ' bInhibit is raised only while the initial skin check is set. With no skin folders at
            ' all, no skin is checked.
            bInhibit = True
            ' If the stored skin is not among the folders, the first listed skin is checked
            ' instead. The next save then stores that name.
            If selectedItem Is Nothing Then
                If AlertSkin.Items.Count > 0 Then AlertSkin.Items(0).Checked = True
            Else
                selectedItem.Checked = True
                selectedItem.Selected = True
            End If
            bInhibit = False

            OnlyPinOnline.Checked = cus.OnlyPinOnline

            UseGoogle.Checked = cus.UseGoogle

            TypingMessage.Checked = cus.RemoveTypingMessage
            PhishingProtection.Checked = cus.PhishingProtection
            NoIdle.Checked = cus.NoIdle

            EmoticonProtection.Checked = cus.EmoticonProtection
            MessageFlood.Checked = cus.MessageFlood
            RightAlignMessages.Checked = cus.RightAlignMessages
            CapitalizeFirstLetter.Checked = cus.CapitalizeFirstLetter
            MessageTrim.Checked = cus.MessageTrim
            RemoveReceiveFormat.Checked = cus.RemoveReceiveFormat
            RAContactMessages.Checked = cus.RAContactMessages
            FlashScroll.Checked = cus.FlashScroll
            NoRecordMessage.Checked = cus.NoRecordMessage
            SignOutClear.Checked = cus.SignOutClear

            AlertSound.Checked = cus.AlertSound
            AutoUnblock.Checked = cus.AutoUnblock
            ' This option is always shown checked and locked, whatever is stored.
            MDToday.Checked = True
            MDToday.Enabled = False
            LinkLabel1.Visible = True
            AlertBlocked.Checked = cus.AlertBlocked
            EventLogFile.Checked = cus.EventLogFile
            EventLogOnTop.Checked = cus.EventLogOnTop

            NoAlertAway.Checked = cus.NoAlertAway
            NoAlertBusy.Checked = cus.NoAlertBusy
            NoAlertAppearOffline.Checked = cus.NoAlertAppearOffline

            AutoFBLogin.Checked = cus.AutoFBLogin
            FacebookEmoticons.Checked = cus.FacebookEmoticons
            EnableFacebook.Checked = cus.EnableFacebook

            ShowContactBy.SelectedIndex = cus.ShowContactBy
            AlertShowContactBy.SelectedIndex = cus.AlertShowContactBy
            AlertStyle.SelectedIndex = cus.AlertStyle

            ' The position is kept in the form field before the image is redrawn, and SaveSettings
            ' writes that field back.
            AlertPosition = cus.AlertPosition
            RefreshAlertPositionImage()

            CommandPrefix.Text = cus.CommandPrefix
            ChatName.Text = cus.ChatName
            EventLogFilePath.Text = cus.EventLogFilePath
            WCRecordPath.Text = cus.WCRecordPath
            ShowAsMobile.Checked = cus.ShowAsMobile
            FBSounds.SelectedIndex = cus.FBSounds
            AlertDuration.Value = cus.AlertDuration
            FBContactRefresh.Value = cus.FBContactRefresh
            FBPassword.Text = cus.FBPassword
            FBEmail.Text = cus.FBEmail

            ' Each per-user flag that is True is moved to the DWORD store as -1, cleared and saved
            ' right away. After this pass these flags stay False per-user until the next save sets
            ' them again.
            If cus.Polygamy Then
                SaveDWORD("Polygamy", -1)
                cus.Polygamy = False : UserSettings.Save()
            End If

            If cus.DisableDoubleClickGroup Then
                SaveDWORD("DisableDoubleClickGroup", -1)
                cus.DisableDoubleClickGroup = False : UserSettings.Save()
            End If

            If cus.RecvBringToFront Then
                SaveDWORD("RecvBringToFront", -1)
                cus.RecvBringToFront = False : UserSettings.Save()
            End If

            If cus.NoBlink Then
                SaveDWORD("NoBlink", -1)
                cus.NoBlink = False : UserSettings.Save()
            End If

            If cus.UnlimitedFileTransfer Then
                SaveDWORD("UnlimitedFileTransfer", -1)
                cus.UnlimitedFileTransfer = False : UserSettings.Save()
            End If

            If cus.DisablePhotoshare Then
                SaveDWORD("DisablePhotoshare", -1)
                cus.DisablePhotoshare = False : UserSettings.Save()
            End If

            If cus.UnlimitedNudges Then
                SaveDWORD("UnlimitedNudges", -1)
                cus.UnlimitedNudges = False : UserSettings.Save()
            End If

            If cus.NoNudgeShake Then
                SaveDWORD("NoNudgeShake", -1)
                cus.NoNudgeShake = False : UserSettings.Save()
            End If

            If cus.ShowRecentFN Then
                SaveDWORD("ShowRecentFN", -1)
                cus.ShowRecentFN = False : UserSettings.Save()
            End If

            If cus.RemoveAdvertisingContactList Then
                SaveDWORD("RemoveAdvertisingContactList", -1)
                cus.RemoveAdvertisingContactList = False : UserSettings.Save()
            End If

            ' Any nonzero value counts as checked, so the -1 written above shows as checked.
            Polygamy.Checked = (GetDWORD("Polygamy") <> 0)
            Win7TrayMenu.Checked = (GetDWORD("Win7TrayMenu") <> 0)

            Dim windowsVersion As OperatingSystem = System.Environment.OSVersion
            ' The tray menu option is shown only when the OS version is exactly 6.1.
            If windowsVersion.Version.Major = 6 And windowsVersion.Version.Minor = 1 Then
                Win7TrayMenu.Visible = True
            Else
                Win7TrayMenu.Visible = False
            End If
            ' These boxes are filled from the shared general settings, not from the DWORD values
            ' written above.
            DisableDoubleClickGroup.Checked = generalSettings.DisableDoubleClickGroup
            RecvBringToFront.Checked = generalSettings.RecvBringToFront
            NoBlink.Checked = generalSettings.NoBlink
            UnlimitedFileTransfer.Checked = generalSettings.UnlimitedFileTransfer
            DisablePhotoshare.Checked = generalSettings.DisablePhotoshare
            UnlimitedNudges.Checked = generalSettings.UnlimitedNudges
            NoNudgeShake.Checked = generalSettings.NoNudgeShake
            ShowMDBar.Checked = generalSettings.ShowMDBar
            MDTrayMenu.Checked = generalSettings.MDTrayMenu
            ShowRecentFN.Checked = generalSettings.ShowRecentFN

            CLCaption.Text = cus.CLCaption
            ' An empty caption shows the default text. It reaches the store only when the settings
            ' are next saved.
            If CLCaption.Text.Length = 0 Then CLCaption.Text = "Windows Live Messenger"
            If ChatName.Text.Length > 0 Then
                ChatNameLabel.Enabled = True
            Else
                ChatNameLabel.Enabled = False
            End If

            ' The change handlers are called directly to bring dependent controls in line with the
            ' loaded values. They must therefore accept Nothing for the sender and the arguments.
            FBContactRefresh_ValueChanged(Nothing, Nothing)

            AlertDuration_ValueChanged(Nothing, Nothing)

            EventLogFile_CheckedChanged(Nothing, Nothing)

            RefreshChatNameInfoBox()

            RefreshMDAlertSettingsVisible()

        Catch ex As Exception
            MsgBox("Error in LoadSettings: " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        ' The flag is reset here both on success and after a caught error.
        LoadingSettings = False
    End Sub

    Private Sub RefreshMDAlertSettingsVisible()
        ' The skin, position, duration and sound controls are shown only when style index 0 is
        ' selected.
        Dim bVis As Boolean = (AlertStyle.SelectedIndex = 0)

        AlertSkin.Visible = bVis
        AlertSkinLabel2.Visible = bVis
        AlertSkinPreviewLabel.Visible = bVis
        AlertSkinPreview.Visible = bVis
        PictureBox7.Visible = bVis
        AlertSkinDownload.Visible = bVis
        PictureBox1.Visible = bVis
        AlertDisplayCorner.Visible = bVis
        AlertPositionLabel1.Visible = bVis
        AlertPositionLabel2.Visible = bVis
        ShowAlertForLabel.Visible = bVis
        AlertDuration.Visible = bVis
        AlertSound.Visible = bVis
        AlertSoundInfo.Visible = bVis

        If bVis Then
            AlertBlocked.Top = 275
            NoAlertAway.Top = 298
            NoAlertBusy.Top = 321
            NoAlertAppearOffline.Top = 344
        Else
            ' With those controls hidden, the four checkboxes move up 217 pixels to close the gap.
            ' For example, AlertBlocked moves from 275 to 58.
            AlertBlocked.Top = 275 - 217
            NoAlertAway.Top = 298 - 217
            NoAlertBusy.Top = 321 - 217
            NoAlertAppearOffline.Top = 344 - 217
        End If
    End Sub

    Private Sub frmSettings_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' FormClosed sets these buttons to Nothing. This check stops a later activation or
        ' deactivation from using them.
        If CloseButton Is Nothing Then Return
        CloseButton.State = MDButton.ButtonState.Focus
        MinButton.State = MDButton.ButtonState.Focus
        Logo.State = MDButton.ButtonState.Focus
    End Sub

    Private Sub frmSettings_Deactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        If CloseButton Is Nothing Then Return
        CloseButton.State = MDButton.ButtonState.NoFocus
        MinButton.State = MDButton.ButtonState.NoFocus
        Logo.State = MDButton.ButtonState.NoFocus
    End Sub

    ''' <summary>
    ''' The close handler drops the form's references to its controls and detaches every category
    ''' and tab button handler. Both arrays and all their elements must still exist at this point.
    ''' </summary>
    Private Sub frmSettings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        PinnedContacts = Nothing
        AlertFilter = Nothing
        Logo = Nothing
        ExportSettings = Nothing
        ImportSettings = Nothing
        CloseButton = Nothing
        MinButton = Nothing

        ' UBound gives the last index, so each loop covers every element of the array.
        For i As Integer = 0 To UBound(categoryButton)
            RemoveHandler categoryButton(i).Clicked, AddressOf Category_Clicked
            categoryButton(i) = Nothing
        Next
        For i As Integer = 0 To UBound(TabButton)
            RemoveHandler TabButton(i).Clicked, AddressOf Tab_Clicked
            TabButton(i) = Nothing
        Next
    End Sub

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Button1.TabIndex = 0
        ' Apply starts disabled, and SaveSettings disables it again after each save.
        btnApply.Enabled = False
    End Sub
End Class
