Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MainCategory = New Global.Controls.TabControlEx()
        Me.Cat_MD = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.Cat_WLM = New System.Windows.Forms.TabPage()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.WLM_GENERAL = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Cat_IM = New System.Windows.Forms.TabPage()
        Me.IMTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Cat_Alerts = New System.Windows.Forms.TabPage()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.Cat_Pinned = New System.Windows.Forms.TabPage()
        Me.TabControl5 = New System.Windows.Forms.TabControl()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.Cat_Webcam = New System.Windows.Forms.TabPage()
        Me.TabControl6 = New System.Windows.Forms.TabControl()
        Me.TabPage15 = New System.Windows.Forms.TabPage()
        Me.Cat_Facebook = New System.Windows.Forms.TabPage()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.TabPage18 = New System.Windows.Forms.TabPage()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.Cat_protection = New System.Windows.Forms.TabPage()
        Me.TabControl7 = New System.Windows.Forms.TabControl()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.InterfaceLanguageLabel = New System.Windows.Forms.Label()
        Me.LanguageSelection = New System.Windows.Forms.ComboBox()
        Me.CommandPrefixLabel = New System.Windows.Forms.Label()
        Me.CommandPrefix = New Global.Controls.TextBoxEx()
        Me.ShowMDBar = New System.Windows.Forms.CheckBox()
        Me.MDTrayMenu = New System.Windows.Forms.CheckBox()
        Me.Win7TrayMenu = New System.Windows.Forms.CheckBox()
        Me.SignOutClear = New System.Windows.Forms.CheckBox()
        Me.MDToday = New System.Windows.Forms.CheckBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.EventLogFile = New System.Windows.Forms.CheckBox()
        Me.EventLogFilePath = New Global.Controls.TextBoxEx()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.EventLogOnTop = New System.Windows.Forms.CheckBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PluginInfo1 = New System.Windows.Forms.Label()
        Me.PluginInfo2 = New System.Windows.Forms.Label()
        Me.lvPlugins = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.DownloadPlugins = New System.Windows.Forms.Label()
        Me.InfoBox2 = New Global.Controls.InfoBox()
        Me.SignInOfflineLabel = New System.Windows.Forms.Label()
        Me.SignInOffline = New System.Windows.Forms.ComboBox()
        Me.SortContactsByLabel = New System.Windows.Forms.Label()
        Me.ShowContactBy = New System.Windows.Forms.ComboBox()
        Me.CLCaptionLabel = New System.Windows.Forms.Label()
        Me.CLCaption = New Global.Controls.TextBoxEx()
        Me.Polygamy = New System.Windows.Forms.CheckBox()
        Me.NoIdle = New System.Windows.Forms.CheckBox()
        Me.UseGoogle = New System.Windows.Forms.CheckBox()
        Me.AutoUnblock = New System.Windows.Forms.CheckBox()
        Me.ShowRecentFN = New System.Windows.Forms.CheckBox()
        Me.DisableDoubleClickGroup = New System.Windows.Forms.CheckBox()
        Me.RemoveAdvertisingContactList = New System.Windows.Forms.CheckBox()
        Me.InfoBox1 = New Global.Controls.InfoBox()
        Me.UnlimitedNudges = New System.Windows.Forms.CheckBox()
        Me.NoNudgeShake = New System.Windows.Forms.CheckBox()
        Me.UnlimitedFileTransfer = New System.Windows.Forms.CheckBox()
        Me.DisablePhotoshare = New System.Windows.Forms.CheckBox()
        Me.InfoBox4 = New Global.Controls.InfoBox()
        Me.TypingMessage = New System.Windows.Forms.CheckBox()
        Me.NoRecordMessage = New System.Windows.Forms.CheckBox()
        Me.RightAlignMessages = New System.Windows.Forms.CheckBox()
        Me.RAContactMessages = New System.Windows.Forms.CheckBox()
        Me.CapitalizeFirstLetter = New System.Windows.Forms.CheckBox()
        Me.MessageTrim = New System.Windows.Forms.CheckBox()
        Me.RemoveReceiveFormat = New System.Windows.Forms.CheckBox()
        Me.RecvBringToFront = New System.Windows.Forms.CheckBox()
        Me.NoBlink = New System.Windows.Forms.CheckBox()
        Me.FlashScroll = New System.Windows.Forms.CheckBox()
        Me.ChatNameLabel = New System.Windows.Forms.Label()
        Me.ChatName = New Global.Controls.TextBoxEx()
        Me.InfoBox5 = New Global.Controls.InfoBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.AlertsInfo1 = New System.Windows.Forms.Label()
        Me.AlertsInfo2 = New System.Windows.Forms.Label()
        Me.ShowAlertWhenLabel = New System.Windows.Forms.Label()
        Me.lstAlerts = New System.Windows.Forms.ListView()
        Me.ShowAlertWhen = New System.Windows.Forms.ColumnHeader()
        Me.AlertShowContactByLabel = New System.Windows.Forms.Label()
        Me.AlertShowContactBy = New System.Windows.Forms.ComboBox()
        Me.lblAlertStyle = New System.Windows.Forms.Label()
        Me.AlertStyle = New System.Windows.Forms.ComboBox()
        Me.AlertSkinLabel2 = New System.Windows.Forms.Label()
        Me.AlertSkin = New System.Windows.Forms.ListView()
        Me.AlertSkinLabel = New System.Windows.Forms.ColumnHeader()
        Me.AlertSkinPreviewLabel = New System.Windows.Forms.Label()
        Me.AlertSkinPreview = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.AlertSkinDownload = New System.Windows.Forms.Label()
        Me.AlertDisplayCorner = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.AlertPositionLabel1 = New System.Windows.Forms.Label()
        Me.AlertPositionLabel2 = New System.Windows.Forms.Label()
        Me.ShowAlertForLabel = New System.Windows.Forms.Label()
        Me.AlertDuration = New System.Windows.Forms.TrackBar()
        Me.AlertBlocked = New System.Windows.Forms.CheckBox()
        Me.NoAlertAway = New System.Windows.Forms.CheckBox()
        Me.NoAlertBusy = New System.Windows.Forms.CheckBox()
        Me.NoAlertAppearOffline = New System.Windows.Forms.CheckBox()
        Me.AlertSound = New System.Windows.Forms.CheckBox()
        Me.AlertSoundInfo = New System.Windows.Forms.Label()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.AlertFiltersLabel = New System.Windows.Forms.Label()
        Me.AlertFilterInfoLabel = New System.Windows.Forms.Label()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.PinnedInfo1 = New System.Windows.Forms.Label()
        Me.PinnedInfo2 = New System.Windows.Forms.Label()
        Me.OnlyPinOnline = New System.Windows.Forms.CheckBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.WCRecordLabel = New System.Windows.Forms.Label()
        Me.WCRecordPath = New Global.Controls.TextBoxEx()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.FacebookInfo1 = New System.Windows.Forms.Label()
        Me.FacebookInfo2 = New System.Windows.Forms.Label()
        Me.EnableFacebook = New System.Windows.Forms.CheckBox()
        Me.FacebookEmoticons = New System.Windows.Forms.CheckBox()
        Me.ShowAsMobile = New System.Windows.Forms.CheckBox()
        Me.FBContactRefreshLabel = New System.Windows.Forms.Label()
        Me.FBContactRefresh = New System.Windows.Forms.TrackBar()
        Me.LotsOfBandwidth = New System.Windows.Forms.Label()
        Me.LittleBandwidth = New System.Windows.Forms.Label()
        Me.SoundTheme = New System.Windows.Forms.Label()
        Me.FBSounds = New System.Windows.Forms.ComboBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.FacebookAccountInfo1 = New System.Windows.Forms.Label()
        Me.FacebookAccountInfo2 = New System.Windows.Forms.Label()
        Me.FBEmailCaption = New System.Windows.Forms.Label()
        Me.FBEmail = New Global.Controls.TextBoxEx()
        Me.FBPasswordCaption = New System.Windows.Forms.Label()
        Me.FBPassword = New Global.Controls.TextBoxEx()
        Me.AutoFBLogin = New System.Windows.Forms.CheckBox()
        Me.InfoBox6 = New Global.Controls.InfoBox()
        Me.FacebookShowAlertWhen = New System.Windows.Forms.Label()
        Me.lstFBAlerts = New System.Windows.Forms.ListView()
        Me.FBShowAnAlertWhen = New System.Windows.Forms.ColumnHeader()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.FacebookSyncLabel = New System.Windows.Forms.Label()
        Me.lstFacebookSync = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PhishingInfo1 = New System.Windows.Forms.Label()
        Me.PhishingInfo2 = New System.Windows.Forms.Label()
        Me.PhishingProtection = New System.Windows.Forms.CheckBox()
        Me.PoweredBy = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.imgPhishing = New System.Windows.Forms.PictureBox()
        Me.lblPhishing1 = New System.Windows.Forms.Label()
        Me.lblPhishing2 = New System.Windows.Forms.Label()
        Me.EmoticonProtection = New System.Windows.Forms.CheckBox()
        Me.MessageFlood = New System.Windows.Forms.CheckBox()
        Me.lblPhishing3 = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.mnuPinSkin = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAlertSkin = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDeleteAlertSkin = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainCategory.SuspendLayout()
        Me.Cat_MD.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.Cat_WLM.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.Cat_IM.SuspendLayout()
        Me.IMTabControl.SuspendLayout()
        Me.Cat_Alerts.SuspendLayout()
        Me.TabControl4.SuspendLayout()
        Me.Cat_Pinned.SuspendLayout()
        Me.TabControl5.SuspendLayout()
        Me.Cat_Webcam.SuspendLayout()
        Me.TabControl6.SuspendLayout()
        Me.Cat_Facebook.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.Cat_protection.SuspendLayout()
        Me.TabControl7.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.WLM_GENERAL.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage12.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabPage15.SuspendLayout()
        Me.TabPage17.SuspendLayout()
        Me.TabPage18.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage16.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.TabPage14.SuspendLayout()
        Me.mnuPinSkin.SuspendLayout()
        Me.mnuAlertSkin.SuspendLayout()
        Me.SuspendLayout()
        Me.MainCategory.Controls.Add(Me.Cat_MD)
        Me.MainCategory.Controls.Add(Me.Cat_WLM)
        Me.MainCategory.Controls.Add(Me.Cat_IM)
        Me.MainCategory.Controls.Add(Me.Cat_Alerts)
        Me.MainCategory.Controls.Add(Me.Cat_Pinned)
        Me.MainCategory.Controls.Add(Me.Cat_Webcam)
        Me.MainCategory.Controls.Add(Me.Cat_Facebook)
        Me.MainCategory.Controls.Add(Me.Cat_protection)
        Me.MainCategory.Location = New System.Drawing.Point(0, 0)
        Me.MainCategory.Name = "MainCategory"
        Me.MainCategory.SelectedIndex = 0
        Me.MainCategory.Size = New System.Drawing.Size(640, 625)
        Me.Cat_MD.Controls.Add(Me.TabControl1)
        Me.Cat_MD.Location = New System.Drawing.Point(0, 0)
        Me.Cat_MD.Name = "Cat_MD"
        Me.Cat_MD.Size = New System.Drawing.Size(640, 625)
        Me.Cat_MD.Text = "General"
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage11)
        Me.TabControl1.Location = New System.Drawing.Point(172, 84)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(445, 475)
        Me.TabPage2.Controls.Add(Me.InterfaceLanguageLabel)
        Me.TabPage2.Controls.Add(Me.LanguageSelection)
        Me.TabPage2.Controls.Add(Me.CommandPrefixLabel)
        Me.TabPage2.Controls.Add(Me.CommandPrefix)
        Me.TabPage2.Controls.Add(Me.ShowMDBar)
        Me.TabPage2.Controls.Add(Me.MDTrayMenu)
        Me.TabPage2.Controls.Add(Me.Win7TrayMenu)
        Me.TabPage2.Controls.Add(Me.SignOutClear)
        Me.TabPage2.Controls.Add(Me.MDToday)
        Me.TabPage2.Controls.Add(Me.LinkLabel1)
        Me.TabPage2.BackColor = System.Drawing.Color.White
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(437, 449)
        Me.TabPage2.Text = "General"
        Me.TabPage3.Controls.Add(Me.EventLogFile)
        Me.TabPage3.Controls.Add(Me.EventLogFilePath)
        Me.TabPage3.Controls.Add(Me.Button4)
        Me.TabPage3.Controls.Add(Me.EventLogOnTop)
        Me.TabPage3.BackColor = System.Drawing.Color.White
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(437, 449)
        Me.TabPage3.Text = "Event log"
        Me.TabPage11.Controls.Add(Me.PictureBox3)
        Me.TabPage11.Controls.Add(Me.PluginInfo1)
        Me.TabPage11.Controls.Add(Me.PluginInfo2)
        Me.TabPage11.Controls.Add(Me.lvPlugins)
        Me.TabPage11.Controls.Add(Me.Button2)
        Me.TabPage11.Controls.Add(Me.Button3)
        Me.TabPage11.Controls.Add(Me.PictureBox6)
        Me.TabPage11.Controls.Add(Me.DownloadPlugins)
        Me.TabPage11.Controls.Add(Me.InfoBox2)
        Me.TabPage11.BackColor = System.Drawing.Color.White
        Me.TabPage11.Location = New System.Drawing.Point(4, 22)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Size = New System.Drawing.Size(437, 449)
        Me.TabPage11.Text = "Plugins"
        Me.Cat_WLM.Controls.Add(Me.TabControl2)
        Me.Cat_WLM.Location = New System.Drawing.Point(0, 0)
        Me.Cat_WLM.Name = "Cat_WLM"
        Me.Cat_WLM.Size = New System.Drawing.Size(640, 625)
        Me.Cat_WLM.Text = "Messenger"
        Me.TabControl2.Controls.Add(Me.WLM_GENERAL)
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Location = New System.Drawing.Point(172, 84)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(445, 475)
        Me.WLM_GENERAL.Controls.Add(Me.SignInOfflineLabel)
        Me.WLM_GENERAL.Controls.Add(Me.SignInOffline)
        Me.WLM_GENERAL.Controls.Add(Me.SortContactsByLabel)
        Me.WLM_GENERAL.Controls.Add(Me.ShowContactBy)
        Me.WLM_GENERAL.Controls.Add(Me.CLCaptionLabel)
        Me.WLM_GENERAL.Controls.Add(Me.CLCaption)
        Me.WLM_GENERAL.Controls.Add(Me.Polygamy)
        Me.WLM_GENERAL.Controls.Add(Me.NoIdle)
        Me.WLM_GENERAL.Controls.Add(Me.UseGoogle)
        Me.WLM_GENERAL.Controls.Add(Me.AutoUnblock)
        Me.WLM_GENERAL.Controls.Add(Me.ShowRecentFN)
        Me.WLM_GENERAL.Controls.Add(Me.DisableDoubleClickGroup)
        Me.WLM_GENERAL.Controls.Add(Me.RemoveAdvertisingContactList)
        Me.WLM_GENERAL.Controls.Add(Me.InfoBox1)
        Me.WLM_GENERAL.BackColor = System.Drawing.Color.White
        Me.WLM_GENERAL.Location = New System.Drawing.Point(4, 22)
        Me.WLM_GENERAL.Name = "WLM_GENERAL"
        Me.WLM_GENERAL.Size = New System.Drawing.Size(437, 449)
        Me.WLM_GENERAL.Text = "General"
        Me.TabPage4.Controls.Add(Me.UnlimitedNudges)
        Me.TabPage4.Controls.Add(Me.NoNudgeShake)
        Me.TabPage4.Controls.Add(Me.UnlimitedFileTransfer)
        Me.TabPage4.Controls.Add(Me.DisablePhotoshare)
        Me.TabPage4.Controls.Add(Me.InfoBox4)
        Me.TabPage4.BackColor = System.Drawing.Color.White
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(437, 449)
        Me.TabPage4.Text = "Fixes"
        Me.Cat_IM.Controls.Add(Me.IMTabControl)
        Me.Cat_IM.Location = New System.Drawing.Point(0, 0)
        Me.Cat_IM.Name = "Cat_IM"
        Me.Cat_IM.Size = New System.Drawing.Size(640, 625)
        Me.Cat_IM.Text = "Conversations"
        Me.IMTabControl.Controls.Add(Me.TabPage5)
        Me.IMTabControl.Controls.Add(Me.TabPage6)
        Me.IMTabControl.Controls.Add(Me.TabPage1)
        Me.IMTabControl.Location = New System.Drawing.Point(172, 84)
        Me.IMTabControl.Name = "IMTabControl"
        Me.IMTabControl.SelectedIndex = 0
        Me.IMTabControl.Size = New System.Drawing.Size(445, 475)
        Me.TabPage5.Controls.Add(Me.TypingMessage)
        Me.TabPage5.Controls.Add(Me.NoRecordMessage)
        Me.TabPage5.Controls.Add(Me.RightAlignMessages)
        Me.TabPage5.Controls.Add(Me.RAContactMessages)
        Me.TabPage5.Controls.Add(Me.CapitalizeFirstLetter)
        Me.TabPage5.Controls.Add(Me.MessageTrim)
        Me.TabPage5.Controls.Add(Me.RemoveReceiveFormat)
        Me.TabPage5.BackColor = System.Drawing.Color.White
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(437, 449)
        Me.TabPage5.Text = "Messages"
        Me.TabPage6.Controls.Add(Me.RecvBringToFront)
        Me.TabPage6.Controls.Add(Me.NoBlink)
        Me.TabPage6.Controls.Add(Me.FlashScroll)
        Me.TabPage6.BackColor = System.Drawing.Color.White
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(437, 449)
        Me.TabPage6.Text = "Window"
        Me.TabPage1.Controls.Add(Me.ChatNameLabel)
        Me.TabPage1.Controls.Add(Me.ChatName)
        Me.TabPage1.Controls.Add(Me.InfoBox5)
        Me.TabPage1.BackColor = System.Drawing.Color.White
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(437, 449)
        Me.TabPage1.Text = "Chat name"
        Me.Cat_Alerts.Controls.Add(Me.TabControl4)
        Me.Cat_Alerts.Location = New System.Drawing.Point(0, 0)
        Me.Cat_Alerts.Name = "Cat_Alerts"
        Me.Cat_Alerts.Size = New System.Drawing.Size(640, 625)
        Me.Cat_Alerts.Text = "Alerts"
        Me.TabControl4.Controls.Add(Me.TabPage7)
        Me.TabControl4.Controls.Add(Me.TabPage12)
        Me.TabControl4.Controls.Add(Me.TabPage8)
        Me.TabControl4.Location = New System.Drawing.Point(172, 84)
        Me.TabControl4.Name = "TabControl4"
        Me.TabControl4.SelectedIndex = 0
        Me.TabControl4.Size = New System.Drawing.Size(445, 475)
        Me.TabPage7.Controls.Add(Me.PictureBox9)
        Me.TabPage7.Controls.Add(Me.AlertsInfo1)
        Me.TabPage7.Controls.Add(Me.AlertsInfo2)
        Me.TabPage7.Controls.Add(Me.ShowAlertWhenLabel)
        Me.TabPage7.Controls.Add(Me.lstAlerts)
        Me.TabPage7.Controls.Add(Me.AlertShowContactByLabel)
        Me.TabPage7.Controls.Add(Me.AlertShowContactBy)
        Me.TabPage7.BackColor = System.Drawing.Color.White
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(437, 449)
        Me.TabPage7.Text = "Alerts"
        Me.TabPage12.Controls.Add(Me.lblAlertStyle)
        Me.TabPage12.Controls.Add(Me.AlertStyle)
        Me.TabPage12.Controls.Add(Me.AlertSkinLabel2)
        Me.TabPage12.Controls.Add(Me.AlertSkin)
        Me.TabPage12.Controls.Add(Me.AlertSkinPreviewLabel)
        Me.TabPage12.Controls.Add(Me.AlertSkinPreview)
        Me.TabPage12.Controls.Add(Me.PictureBox7)
        Me.TabPage12.Controls.Add(Me.AlertSkinDownload)
        Me.TabPage12.Controls.Add(Me.AlertDisplayCorner)
        Me.TabPage12.Controls.Add(Me.PictureBox1)
        Me.TabPage12.Controls.Add(Me.AlertPositionLabel1)
        Me.TabPage12.Controls.Add(Me.AlertPositionLabel2)
        Me.TabPage12.Controls.Add(Me.ShowAlertForLabel)
        Me.TabPage12.Controls.Add(Me.AlertDuration)
        Me.TabPage12.Controls.Add(Me.AlertBlocked)
        Me.TabPage12.Controls.Add(Me.NoAlertAway)
        Me.TabPage12.Controls.Add(Me.NoAlertBusy)
        Me.TabPage12.Controls.Add(Me.NoAlertAppearOffline)
        Me.TabPage12.Controls.Add(Me.AlertSound)
        Me.TabPage12.Controls.Add(Me.AlertSoundInfo)
        Me.TabPage12.BackColor = System.Drawing.Color.White
        Me.TabPage12.Location = New System.Drawing.Point(4, 22)
        Me.TabPage12.Name = "TabPage12"
        Me.TabPage12.Size = New System.Drawing.Size(437, 449)
        Me.TabPage12.Text = "Appearance"
        Me.TabPage8.Controls.Add(Me.PictureBox13)
        Me.TabPage8.Controls.Add(Me.AlertFiltersLabel)
        Me.TabPage8.Controls.Add(Me.AlertFilterInfoLabel)
        Me.TabPage8.BackColor = System.Drawing.Color.White
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(437, 449)
        Me.TabPage8.Text = "Filters"
        Me.Cat_Pinned.Controls.Add(Me.TabControl5)
        Me.Cat_Pinned.Location = New System.Drawing.Point(0, 0)
        Me.Cat_Pinned.Name = "Cat_Pinned"
        Me.Cat_Pinned.Size = New System.Drawing.Size(640, 625)
        Me.Cat_Pinned.Text = "Pinned contacts"
        Me.TabControl5.Controls.Add(Me.TabPage9)
        Me.TabControl5.Location = New System.Drawing.Point(172, 84)
        Me.TabControl5.Name = "TabControl5"
        Me.TabControl5.SelectedIndex = 0
        Me.TabControl5.Size = New System.Drawing.Size(445, 475)
        Me.TabPage9.Controls.Add(Me.PictureBox10)
        Me.TabPage9.Controls.Add(Me.PinnedInfo1)
        Me.TabPage9.Controls.Add(Me.PinnedInfo2)
        Me.TabPage9.Controls.Add(Me.OnlyPinOnline)
        Me.TabPage9.BackColor = System.Drawing.Color.White
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(437, 449)
        Me.TabPage9.Text = "Pinned contacts"
        Me.Cat_Webcam.Controls.Add(Me.TabControl6)
        Me.Cat_Webcam.Location = New System.Drawing.Point(0, 0)
        Me.Cat_Webcam.Name = "Cat_Webcam"
        Me.Cat_Webcam.Size = New System.Drawing.Size(640, 625)
        Me.Cat_Webcam.Text = "Webcam"
        Me.TabControl6.Controls.Add(Me.TabPage15)
        Me.TabControl6.Location = New System.Drawing.Point(172, 84)
        Me.TabControl6.Name = "TabControl6"
        Me.TabControl6.SelectedIndex = 0
        Me.TabControl6.Size = New System.Drawing.Size(445, 475)
        Me.TabPage15.Controls.Add(Me.PictureBox5)
        Me.TabPage15.Controls.Add(Me.WCRecordLabel)
        Me.TabPage15.Controls.Add(Me.WCRecordPath)
        Me.TabPage15.Controls.Add(Me.Button1)
        Me.TabPage15.BackColor = System.Drawing.Color.White
        Me.TabPage15.Location = New System.Drawing.Point(4, 22)
        Me.TabPage15.Name = "TabPage15"
        Me.TabPage15.Size = New System.Drawing.Size(437, 449)
        Me.TabPage15.Text = "Webcam recorder"
        Me.Cat_Facebook.Controls.Add(Me.TabControl3)
        Me.Cat_Facebook.Location = New System.Drawing.Point(0, 0)
        Me.Cat_Facebook.Name = "Cat_Facebook"
        Me.Cat_Facebook.Size = New System.Drawing.Size(640, 625)
        Me.Cat_Facebook.Text = "Facebook"
        Me.TabControl3.Controls.Add(Me.TabPage17)
        Me.TabControl3.Controls.Add(Me.TabPage18)
        Me.TabControl3.Controls.Add(Me.TabPage10)
        Me.TabControl3.Controls.Add(Me.TabPage16)
        Me.TabControl3.Location = New System.Drawing.Point(172, 84)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(445, 475)
        Me.TabPage17.Controls.Add(Me.PictureBox8)
        Me.TabPage17.Controls.Add(Me.FacebookInfo1)
        Me.TabPage17.Controls.Add(Me.FacebookInfo2)
        Me.TabPage17.Controls.Add(Me.EnableFacebook)
        Me.TabPage17.Controls.Add(Me.FacebookEmoticons)
        Me.TabPage17.Controls.Add(Me.ShowAsMobile)
        Me.TabPage17.Controls.Add(Me.FBContactRefreshLabel)
        Me.TabPage17.Controls.Add(Me.FBContactRefresh)
        Me.TabPage17.Controls.Add(Me.LotsOfBandwidth)
        Me.TabPage17.Controls.Add(Me.LittleBandwidth)
        Me.TabPage17.Controls.Add(Me.SoundTheme)
        Me.TabPage17.Controls.Add(Me.FBSounds)
        Me.TabPage17.BackColor = System.Drawing.Color.White
        Me.TabPage17.Location = New System.Drawing.Point(4, 22)
        Me.TabPage17.Name = "TabPage17"
        Me.TabPage17.Size = New System.Drawing.Size(437, 449)
        Me.TabPage17.Text = "General"
        Me.TabPage18.Controls.Add(Me.PictureBox11)
        Me.TabPage18.Controls.Add(Me.FacebookAccountInfo1)
        Me.TabPage18.Controls.Add(Me.FacebookAccountInfo2)
        Me.TabPage18.Controls.Add(Me.FBEmailCaption)
        Me.TabPage18.Controls.Add(Me.FBEmail)
        Me.TabPage18.Controls.Add(Me.FBPasswordCaption)
        Me.TabPage18.Controls.Add(Me.FBPassword)
        Me.TabPage18.Controls.Add(Me.AutoFBLogin)
        Me.TabPage18.Controls.Add(Me.InfoBox6)
        Me.TabPage18.BackColor = System.Drawing.Color.White
        Me.TabPage18.Location = New System.Drawing.Point(4, 22)
        Me.TabPage18.Name = "TabPage18"
        Me.TabPage18.Size = New System.Drawing.Size(437, 449)
        Me.TabPage18.Text = "Account"
        Me.TabPage10.Controls.Add(Me.FacebookShowAlertWhen)
        Me.TabPage10.Controls.Add(Me.lstFBAlerts)
        Me.TabPage10.BackColor = System.Drawing.Color.White
        Me.TabPage10.Location = New System.Drawing.Point(4, 22)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Size = New System.Drawing.Size(437, 449)
        Me.TabPage10.Text = "Alerts"
        Me.TabPage16.Controls.Add(Me.PictureBox12)
        Me.TabPage16.Controls.Add(Me.FacebookSyncLabel)
        Me.TabPage16.Controls.Add(Me.lstFacebookSync)
        Me.TabPage16.BackColor = System.Drawing.Color.White
        Me.TabPage16.Location = New System.Drawing.Point(4, 22)
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage16.Size = New System.Drawing.Size(437, 449)
        Me.TabPage16.Text = "Synchronise"
        Me.Cat_protection.Controls.Add(Me.TabControl7)
        Me.Cat_protection.Location = New System.Drawing.Point(0, 0)
        Me.Cat_protection.Name = "Cat_protection"
        Me.Cat_protection.Size = New System.Drawing.Size(640, 625)
        Me.Cat_protection.Text = "Protection"
        Me.TabControl7.Controls.Add(Me.TabPage13)
        Me.TabControl7.Controls.Add(Me.TabPage14)
        Me.TabControl7.Location = New System.Drawing.Point(172, 84)
        Me.TabControl7.Name = "TabControl7"
        Me.TabControl7.SelectedIndex = 0
        Me.TabControl7.Size = New System.Drawing.Size(445, 475)
        Me.TabPage13.Controls.Add(Me.PictureBox4)
        Me.TabPage13.Controls.Add(Me.PhishingInfo1)
        Me.TabPage13.Controls.Add(Me.PhishingInfo2)
        Me.TabPage13.Controls.Add(Me.PhishingProtection)
        Me.TabPage13.Controls.Add(Me.PoweredBy)
        Me.TabPage13.Controls.Add(Me.PictureBox2)
        Me.TabPage13.BackColor = System.Drawing.Color.White
        Me.TabPage13.Location = New System.Drawing.Point(4, 22)
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.Size = New System.Drawing.Size(437, 449)
        Me.TabPage13.Text = "Phishing"
        Me.TabPage14.Controls.Add(Me.imgPhishing)
        Me.TabPage14.Controls.Add(Me.lblPhishing1)
        Me.TabPage14.Controls.Add(Me.lblPhishing2)
        Me.TabPage14.Controls.Add(Me.EmoticonProtection)
        Me.TabPage14.Controls.Add(Me.MessageFlood)
        Me.TabPage14.Controls.Add(Me.lblPhishing3)
        Me.TabPage14.BackColor = System.Drawing.Color.White
        Me.TabPage14.Location = New System.Drawing.Point(4, 22)
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.Size = New System.Drawing.Size(437, 449)
        Me.TabPage14.Text = "Floods"
        Me.InterfaceLanguageLabel.AutoSize = True
        Me.InterfaceLanguageLabel.Location = New System.Drawing.Point(6, 29)
        Me.InterfaceLanguageLabel.Name = "InterfaceLanguageLabel"
        Me.InterfaceLanguageLabel.Text = "Interface language:"
        Me.LanguageSelection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguageSelection.Location = New System.Drawing.Point(150, 26)
        Me.LanguageSelection.Name = "LanguageSelection"
        Me.LanguageSelection.Size = New System.Drawing.Size(170, 21)
        Me.CommandPrefixLabel.AutoSize = True
        Me.CommandPrefixLabel.Location = New System.Drawing.Point(6, 58)
        Me.CommandPrefixLabel.Name = "CommandPrefixLabel"
        Me.CommandPrefixLabel.Text = "Command prefix:"
        Me.CommandPrefix.Location = New System.Drawing.Point(150, 55)
        Me.CommandPrefix.MaxLength = 5
        Me.CommandPrefix.Name = "CommandPrefix"
        Me.CommandPrefix.Size = New System.Drawing.Size(40, 20)
        Me.ShowMDBar.AutoSize = True
        Me.ShowMDBar.Location = New System.Drawing.Point(6, 86)
        Me.ShowMDBar.Name = "ShowMDBar"
        Me.ShowMDBar.Text = "Show the MessengerDiscovery bar"
        Me.MDTrayMenu.AutoSize = True
        Me.MDTrayMenu.Location = New System.Drawing.Point(6, 109)
        Me.MDTrayMenu.Name = "MDTrayMenu"
        Me.MDTrayMenu.Text = "Show the MessengerDiscovery icon in the notification area"
        Me.Win7TrayMenu.AutoSize = True
        Me.Win7TrayMenu.Location = New System.Drawing.Point(6, 132)
        Me.Win7TrayMenu.Name = "Win7TrayMenu"
        Me.Win7TrayMenu.Text = "Show MessengerDiscovery in the Windows 7 jump list"
        Me.SignOutClear.AutoSize = True
        Me.SignOutClear.Location = New System.Drawing.Point(6, 155)
        Me.SignOutClear.Name = "SignOutClear"
        Me.SignOutClear.Text = "Clear the event log when I sign out"
        Me.MDToday.AutoSize = True
        Me.MDToday.Location = New System.Drawing.Point(6, 178)
        Me.MDToday.Name = "MDToday"
        Me.MDToday.Text = "Show MessengerDiscovery Today when I sign in"
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(24, 202)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Text = "Buy MessengerDiscovery to turn MessengerDiscovery Today off"
        Me.EventLogFile.AutoSize = True
        Me.EventLogFile.Location = New System.Drawing.Point(6, 26)
        Me.EventLogFile.Name = "EventLogFile"
        Me.EventLogFile.Text = "Save the event log to a file:"
        Me.EventLogFilePath.Location = New System.Drawing.Point(24, 52)
        Me.EventLogFilePath.Name = "EventLogFilePath"
        Me.EventLogFilePath.Size = New System.Drawing.Size(318, 20)
        Me.Button4.Location = New System.Drawing.Point(348, 50)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.Text = "Browse..."
        Me.EventLogOnTop.AutoSize = True
        Me.EventLogOnTop.Location = New System.Drawing.Point(6, 84)
        Me.EventLogOnTop.Name = "EventLogOnTop"
        Me.EventLogOnTop.Text = "Keep the event log window on top"
        Me.PictureBox3.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(32, 32)
        Me.PluginInfo1.AutoSize = True
        Me.PluginInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.PluginInfo1.Location = New System.Drawing.Point(44, 22)
        Me.PluginInfo1.Name = "PluginInfo1"
        Me.PluginInfo1.Text = "Plugins"
        Me.PluginInfo2.Location = New System.Drawing.Point(44, 38)
        Me.PluginInfo2.Name = "PluginInfo2"
        Me.PluginInfo2.Size = New System.Drawing.Size(383, 16)
        Me.PluginInfo2.Text = "Check a plugin to enable it; select one to configure or delete it."
        Me.lvPlugins.CheckBoxes = True
        Me.lvPlugins.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader2})
        Me.lvPlugins.FullRowSelect = True
        Me.lvPlugins.HideSelection = False
        Me.lvPlugins.Location = New System.Drawing.Point(6, 60)
        Me.lvPlugins.MultiSelect = False
        Me.lvPlugins.Name = "lvPlugins"
        Me.lvPlugins.Size = New System.Drawing.Size(421, 260)
        Me.lvPlugins.View = System.Windows.Forms.View.Details
        Me.ColumnHeader1.Name = "ColumnHeader1"
        Me.ColumnHeader1.Text = "Plugin"
        Me.ColumnHeader1.Width = 140
        Me.ColumnHeader3.Name = "ColumnHeader3"
        Me.ColumnHeader3.Text = "Author"
        Me.ColumnHeader3.Width = 130
        Me.ColumnHeader2.Name = "ColumnHeader2"
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 130
        Me.Button2.Location = New System.Drawing.Point(6, 326)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(100, 23)
        Me.Button2.Text = "Configure..."
        Me.Button3.Location = New System.Drawing.Point(112, 326)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 23)
        Me.Button3.Text = "Delete"
        Me.PictureBox6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox6.Location = New System.Drawing.Point(6, 358)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(16, 16)
        Me.DownloadPlugins.AutoSize = True
        Me.DownloadPlugins.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DownloadPlugins.ForeColor = System.Drawing.Color.Blue
        Me.DownloadPlugins.Location = New System.Drawing.Point(26, 360)
        Me.DownloadPlugins.Name = "DownloadPlugins"
        Me.DownloadPlugins.Text = "Download more plugins"
        Me.InfoBox2.Info = "Plugins are loaded when MessengerDiscovery starts."
        Me.InfoBox2.Location = New System.Drawing.Point(6, 384)
        Me.InfoBox2.Name = "InfoBox2"
        Me.InfoBox2.Size = New System.Drawing.Size(421, 44)
        Me.SignInOfflineLabel.AutoSize = True
        Me.SignInOfflineLabel.Location = New System.Drawing.Point(6, 29)
        Me.SignInOfflineLabel.Name = "SignInOfflineLabel"
        Me.SignInOfflineLabel.Text = "Appear offline after signing in:"
        Me.SignInOffline.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SignInOffline.Location = New System.Drawing.Point(215, 26)
        Me.SignInOffline.Name = "SignInOffline"
        Me.SignInOffline.Size = New System.Drawing.Size(200, 21)
        Me.SortContactsByLabel.AutoSize = True
        Me.SortContactsByLabel.Location = New System.Drawing.Point(6, 58)
        Me.SortContactsByLabel.Name = "SortContactsByLabel"
        Me.SortContactsByLabel.Text = "Show contacts in the event log by:"
        Me.ShowContactBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ShowContactBy.Location = New System.Drawing.Point(215, 55)
        Me.ShowContactBy.Name = "ShowContactBy"
        Me.ShowContactBy.Size = New System.Drawing.Size(200, 21)
        Me.CLCaptionLabel.AutoSize = True
        Me.CLCaptionLabel.Location = New System.Drawing.Point(6, 87)
        Me.CLCaptionLabel.Name = "CLCaptionLabel"
        Me.CLCaptionLabel.Text = "Contact list caption:"
        Me.CLCaption.Location = New System.Drawing.Point(215, 84)
        Me.CLCaption.Name = "CLCaption"
        Me.CLCaption.Size = New System.Drawing.Size(200, 20)
        Me.Polygamy.AutoSize = True
        Me.Polygamy.Location = New System.Drawing.Point(6, 114)
        Me.Polygamy.Name = "Polygamy"
        Me.Polygamy.Text = "Allow signing in to Messenger more than once"
        Me.NoIdle.AutoSize = True
        Me.NoIdle.Location = New System.Drawing.Point(6, 137)
        Me.NoIdle.Name = "NoIdle"
        Me.NoIdle.Text = "Never set my status to Away when I am idle"
        Me.UseGoogle.AutoSize = True
        Me.UseGoogle.Location = New System.Drawing.Point(6, 160)
        Me.UseGoogle.Name = "UseGoogle"
        Me.UseGoogle.Text = "Search the web with Google"
        Me.AutoUnblock.AutoSize = True
        Me.AutoUnblock.Location = New System.Drawing.Point(6, 183)
        Me.AutoUnblock.Name = "AutoUnblock"
        Me.AutoUnblock.Text = "Show the unblock dialog every time I block a contact"
        Me.ShowRecentFN.AutoSize = True
        Me.ShowRecentFN.Location = New System.Drawing.Point(6, 206)
        Me.ShowRecentFN.Name = "ShowRecentFN"
        Me.ShowRecentFN.Text = "Remember my recent display names"
        Me.DisableDoubleClickGroup.AutoSize = True
        Me.DisableDoubleClickGroup.Location = New System.Drawing.Point(6, 229)
        Me.DisableDoubleClickGroup.Name = "DisableDoubleClickGroup"
        Me.DisableDoubleClickGroup.Text = "Don't open a group conversation when I double-click a group"
        Me.RemoveAdvertisingContactList.AutoSize = True
        Me.RemoveAdvertisingContactList.Location = New System.Drawing.Point(6, 252)
        Me.RemoveAdvertisingContactList.Name = "RemoveAdvertisingContactList"
        Me.RemoveAdvertisingContactList.Text = "Remove the advertising from the contact list"
        Me.InfoBox1.Info = "Some of these settings take effect the next time Windows Live Messenger starts."
        Me.InfoBox1.Location = New System.Drawing.Point(6, 384)
        Me.InfoBox1.Name = "InfoBox1"
        Me.InfoBox1.Size = New System.Drawing.Size(421, 44)
        Me.UnlimitedNudges.AutoSize = True
        Me.UnlimitedNudges.Location = New System.Drawing.Point(6, 26)
        Me.UnlimitedNudges.Name = "UnlimitedNudges"
        Me.UnlimitedNudges.Text = "Allow unlimited nudges"
        Me.NoNudgeShake.AutoSize = True
        Me.NoNudgeShake.Location = New System.Drawing.Point(6, 49)
        Me.NoNudgeShake.Name = "NoNudgeShake"
        Me.NoNudgeShake.Text = "Don't shake the conversation window on a nudge"
        Me.UnlimitedFileTransfer.AutoSize = True
        Me.UnlimitedFileTransfer.Location = New System.Drawing.Point(6, 72)
        Me.UnlimitedFileTransfer.Name = "UnlimitedFileTransfer"
        Me.UnlimitedFileTransfer.Text = "Allow unlimited file transfer requests"
        Me.DisablePhotoshare.AutoSize = True
        Me.DisablePhotoshare.Location = New System.Drawing.Point(6, 95)
        Me.DisablePhotoshare.Name = "DisablePhotoshare"
        Me.DisablePhotoshare.Text = "Turn off Photo Sharing"
        Me.InfoBox4.Info = "These fixes are applied the next time Windows Live Messenger starts."
        Me.InfoBox4.Location = New System.Drawing.Point(6, 384)
        Me.InfoBox4.Name = "InfoBox4"
        Me.InfoBox4.Size = New System.Drawing.Size(421, 44)
        Me.TypingMessage.AutoSize = True
        Me.TypingMessage.Location = New System.Drawing.Point(6, 26)
        Me.TypingMessage.Name = "TypingMessage"
        Me.TypingMessage.Text = "Don't send typing notifications"
        Me.NoRecordMessage.AutoSize = True
        Me.NoRecordMessage.Location = New System.Drawing.Point(6, 49)
        Me.NoRecordMessage.Name = "NoRecordMessage"
        Me.NoRecordMessage.Text = "Don't send voice clip recording notifications"
        Me.RightAlignMessages.AutoSize = True
        Me.RightAlignMessages.Location = New System.Drawing.Point(6, 72)
        Me.RightAlignMessages.Name = "RightAlignMessages"
        Me.RightAlignMessages.Text = "Right-align my messages"
        Me.RAContactMessages.AutoSize = True
        Me.RAContactMessages.Location = New System.Drawing.Point(6, 95)
        Me.RAContactMessages.Name = "RAContactMessages"
        Me.RAContactMessages.Text = "Right-align my contacts' messages"
        Me.CapitalizeFirstLetter.AutoSize = True
        Me.CapitalizeFirstLetter.Location = New System.Drawing.Point(6, 118)
        Me.CapitalizeFirstLetter.Name = "CapitalizeFirstLetter"
        Me.CapitalizeFirstLetter.Text = "Capitalise the first letter of my messages"
        Me.MessageTrim.AutoSize = True
        Me.MessageTrim.Location = New System.Drawing.Point(6, 141)
        Me.MessageTrim.Name = "MessageTrim"
        Me.MessageTrim.Text = "Trim spaces from the ends of my messages"
        Me.RemoveReceiveFormat.AutoSize = True
        Me.RemoveReceiveFormat.Location = New System.Drawing.Point(6, 164)
        Me.RemoveReceiveFormat.Name = "RemoveReceiveFormat"
        Me.RemoveReceiveFormat.Text = "Show received messages without their formatting"
        Me.RecvBringToFront.AutoSize = True
        Me.RecvBringToFront.Location = New System.Drawing.Point(6, 26)
        Me.RecvBringToFront.Name = "RecvBringToFront"
        Me.RecvBringToFront.Text = "Bring the conversation window to the front when a message arrives"
        Me.NoBlink.AutoSize = True
        Me.NoBlink.Location = New System.Drawing.Point(6, 49)
        Me.NoBlink.Name = "NoBlink"
        Me.NoBlink.Text = "Don't flash the conversation window in the taskbar"
        Me.FlashScroll.AutoSize = True
        Me.FlashScroll.Location = New System.Drawing.Point(6, 72)
        Me.FlashScroll.Name = "FlashScroll"
        Me.FlashScroll.Text = "Flash the Scroll Lock light when a message arrives"
        Me.ChatNameLabel.AutoSize = True
        Me.ChatNameLabel.Location = New System.Drawing.Point(6, 29)
        Me.ChatNameLabel.Name = "ChatNameLabel"
        Me.ChatNameLabel.Text = "Chat name:"
        Me.ChatName.Location = New System.Drawing.Point(90, 26)
        Me.ChatName.Name = "ChatName"
        Me.ChatName.Size = New System.Drawing.Size(337, 20)
        Me.InfoBox5.Info = "Contacts see this name in conversations instead of your display name."
        Me.InfoBox5.Location = New System.Drawing.Point(6, 56)
        Me.InfoBox5.Name = "InfoBox5"
        Me.InfoBox5.Size = New System.Drawing.Size(421, 44)
        Me.PictureBox9.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(32, 32)
        Me.AlertsInfo1.AutoSize = True
        Me.AlertsInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.AlertsInfo1.Location = New System.Drawing.Point(44, 22)
        Me.AlertsInfo1.Name = "AlertsInfo1"
        Me.AlertsInfo1.Text = "Alerts"
        Me.AlertsInfo2.Location = New System.Drawing.Point(44, 38)
        Me.AlertsInfo2.Name = "AlertsInfo2"
        Me.AlertsInfo2.Size = New System.Drawing.Size(383, 16)
        Me.AlertsInfo2.Text = "Alerts pop up in a corner of the screen when something happens."
        Me.ShowAlertWhenLabel.AutoSize = True
        Me.ShowAlertWhenLabel.Location = New System.Drawing.Point(6, 62)
        Me.ShowAlertWhenLabel.Name = "ShowAlertWhenLabel"
        Me.ShowAlertWhenLabel.Text = "Show an alert when:"
        Me.lstAlerts.CheckBoxes = True
        Me.lstAlerts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ShowAlertWhen})
        Me.lstAlerts.FullRowSelect = True
        Me.lstAlerts.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstAlerts.HideSelection = False
        Me.lstAlerts.Location = New System.Drawing.Point(6, 80)
        Me.lstAlerts.MultiSelect = False
        Me.lstAlerts.Name = "lstAlerts"
        Me.lstAlerts.Size = New System.Drawing.Size(421, 200)
        Me.lstAlerts.View = System.Windows.Forms.View.Details
        Me.ShowAlertWhen.Name = "ShowAlertWhen"
        Me.ShowAlertWhen.Text = "Show an alert when"
        Me.ShowAlertWhen.Width = 400
        Me.AlertShowContactByLabel.AutoSize = True
        Me.AlertShowContactByLabel.Location = New System.Drawing.Point(6, 292)
        Me.AlertShowContactByLabel.Name = "AlertShowContactByLabel"
        Me.AlertShowContactByLabel.Text = "Show contacts in alerts by:"
        Me.AlertShowContactBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AlertShowContactBy.Location = New System.Drawing.Point(190, 289)
        Me.AlertShowContactBy.Name = "AlertShowContactBy"
        Me.AlertShowContactBy.Size = New System.Drawing.Size(200, 21)
        Me.lblAlertStyle.AutoSize = True
        Me.lblAlertStyle.Location = New System.Drawing.Point(6, 29)
        Me.lblAlertStyle.Name = "lblAlertStyle"
        Me.lblAlertStyle.Text = "Alert style:"
        Me.AlertStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AlertStyle.Location = New System.Drawing.Point(80, 26)
        Me.AlertStyle.Name = "AlertStyle"
        Me.AlertStyle.Size = New System.Drawing.Size(200, 21)
        Me.AlertSkinLabel2.AutoSize = True
        Me.AlertSkinLabel2.Location = New System.Drawing.Point(6, 58)
        Me.AlertSkinLabel2.Name = "AlertSkinLabel2"
        Me.AlertSkinLabel2.Text = "Alert skin:"
        Me.AlertSkin.CheckBoxes = True
        Me.AlertSkin.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.AlertSkinLabel})
        Me.AlertSkin.ContextMenuStrip = Me.mnuAlertSkin
        Me.AlertSkin.FullRowSelect = True
        Me.AlertSkin.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.AlertSkin.HideSelection = False
        Me.AlertSkin.Location = New System.Drawing.Point(6, 76)
        Me.AlertSkin.MultiSelect = False
        Me.AlertSkin.Name = "AlertSkin"
        Me.AlertSkin.Size = New System.Drawing.Size(200, 104)
        Me.AlertSkin.View = System.Windows.Forms.View.Details
        Me.AlertSkinLabel.Name = "AlertSkinLabel"
        Me.AlertSkinLabel.Text = "Alert skin"
        Me.AlertSkinLabel.Width = 180
        Me.AlertSkinPreviewLabel.AutoSize = True
        Me.AlertSkinPreviewLabel.Location = New System.Drawing.Point(220, 58)
        Me.AlertSkinPreviewLabel.Name = "AlertSkinPreviewLabel"
        Me.AlertSkinPreviewLabel.Text = "Preview:"
        Me.AlertSkinPreview.Location = New System.Drawing.Point(220, 76)
        Me.AlertSkinPreview.Name = "AlertSkinPreview"
        Me.AlertSkinPreview.Size = New System.Drawing.Size(207, 104)
        Me.AlertSkinPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox7.Location = New System.Drawing.Point(6, 184)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(16, 16)
        Me.AlertSkinDownload.AutoSize = True
        Me.AlertSkinDownload.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AlertSkinDownload.ForeColor = System.Drawing.Color.Blue
        Me.AlertSkinDownload.Location = New System.Drawing.Point(26, 186)
        Me.AlertSkinDownload.Name = "AlertSkinDownload"
        Me.AlertSkinDownload.Text = "Download more alert skins"
        Me.AlertDisplayCorner.AutoSize = True
        Me.AlertDisplayCorner.Location = New System.Drawing.Point(6, 206)
        Me.AlertDisplayCorner.Name = "AlertDisplayCorner"
        Me.AlertDisplayCorner.Text = "Show alerts in this corner:"
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Location = New System.Drawing.Point(6, 222)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(65, 49)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.AlertPositionLabel1.AutoSize = True
        Me.AlertPositionLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.AlertPositionLabel1.Location = New System.Drawing.Point(78, 218)
        Me.AlertPositionLabel1.Name = "AlertPositionLabel1"
        Me.AlertPositionLabel1.Text = "Bottom left"
        Me.AlertPositionLabel2.Location = New System.Drawing.Point(78, 232)
        Me.AlertPositionLabel2.Name = "AlertPositionLabel2"
        Me.AlertPositionLabel2.Size = New System.Drawing.Size(140, 43)
        Me.AlertPositionLabel2.Text = "Alerts will start at the bottom left and grow upwards"
        Me.ShowAlertForLabel.AutoSize = True
        Me.ShowAlertForLabel.Location = New System.Drawing.Point(220, 206)
        Me.ShowAlertForLabel.Name = "ShowAlertForLabel"
        Me.ShowAlertForLabel.Text = "Show alerts for 15 seconds:"
        Me.AlertDuration.Location = New System.Drawing.Point(220, 222)
        Me.AlertDuration.Maximum = 60
        Me.AlertDuration.Minimum = 1
        Me.AlertDuration.Name = "AlertDuration"
        Me.AlertDuration.Size = New System.Drawing.Size(207, 45)
        Me.AlertDuration.TickFrequency = 5
        Me.AlertDuration.Value = 15
        Me.AlertBlocked.AutoSize = True
        Me.AlertBlocked.Location = New System.Drawing.Point(6, 275)
        Me.AlertBlocked.Name = "AlertBlocked"
        Me.AlertBlocked.Text = "Don't show alerts for contacts I have blocked"
        Me.NoAlertAway.AutoSize = True
        Me.NoAlertAway.Location = New System.Drawing.Point(6, 298)
        Me.NoAlertAway.Name = "NoAlertAway"
        Me.NoAlertAway.Text = "Don't show alerts while I am Away"
        Me.NoAlertBusy.AutoSize = True
        Me.NoAlertBusy.Location = New System.Drawing.Point(6, 321)
        Me.NoAlertBusy.Name = "NoAlertBusy"
        Me.NoAlertBusy.Text = "Don't show alerts while I am Busy"
        Me.NoAlertAppearOffline.AutoSize = True
        Me.NoAlertAppearOffline.Location = New System.Drawing.Point(6, 344)
        Me.NoAlertAppearOffline.Name = "NoAlertAppearOffline"
        Me.NoAlertAppearOffline.Text = "Don't show alerts while I appear offline"
        Me.AlertSound.AutoSize = True
        Me.AlertSound.Location = New System.Drawing.Point(6, 372)
        Me.AlertSound.Name = "AlertSound"
        Me.AlertSound.Text = "Play a sound with each alert"
        Me.AlertSoundInfo.AutoSize = True
        Me.AlertSoundInfo.Location = New System.Drawing.Point(24, 394)
        Me.AlertSoundInfo.Name = "AlertSoundInfo"
        Me.AlertSoundInfo.Text = "The sound comes from the alert skin."
        Me.PictureBox13.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(32, 32)
        Me.AlertFiltersLabel.AutoSize = True
        Me.AlertFiltersLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.AlertFiltersLabel.Location = New System.Drawing.Point(44, 22)
        Me.AlertFiltersLabel.Name = "AlertFiltersLabel"
        Me.AlertFiltersLabel.Text = "Alert filters"
        Me.AlertFilterInfoLabel.Location = New System.Drawing.Point(44, 38)
        Me.AlertFilterInfoLabel.Name = "AlertFilterInfoLabel"
        Me.AlertFilterInfoLabel.Size = New System.Drawing.Size(383, 16)
        Me.AlertFilterInfoLabel.Text = "Alerts are not shown for the contacts you check below."
        Me.PictureBox10.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(32, 32)
        Me.PinnedInfo1.AutoSize = True
        Me.PinnedInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.PinnedInfo1.Location = New System.Drawing.Point(44, 22)
        Me.PinnedInfo1.Name = "PinnedInfo1"
        Me.PinnedInfo1.Text = "Pinned contacts"
        Me.PinnedInfo2.Location = New System.Drawing.Point(44, 38)
        Me.PinnedInfo2.Name = "PinnedInfo2"
        Me.PinnedInfo2.Size = New System.Drawing.Size(383, 16)
        Me.PinnedInfo2.Text = "Check a contact to pin it to the desktop; right-click it to choose a skin."
        Me.OnlyPinOnline.AutoSize = True
        Me.OnlyPinOnline.Location = New System.Drawing.Point(6, 392)
        Me.OnlyPinOnline.Name = "OnlyPinOnline"
        Me.OnlyPinOnline.Text = "Only show pinned contacts while they are online"
        Me.PictureBox5.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(32, 32)
        Me.WCRecordLabel.AutoSize = True
        Me.WCRecordLabel.Location = New System.Drawing.Point(44, 29)
        Me.WCRecordLabel.Name = "WCRecordLabel"
        Me.WCRecordLabel.Text = "Save recorded webcam videos in:"
        Me.WCRecordPath.Location = New System.Drawing.Point(44, 48)
        Me.WCRecordPath.Name = "WCRecordPath"
        Me.WCRecordPath.Size = New System.Drawing.Size(298, 20)
        Me.Button1.Location = New System.Drawing.Point(348, 46)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.Text = "Browse..."
        Me.PictureBox8.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(32, 32)
        Me.FacebookInfo1.AutoSize = True
        Me.FacebookInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FacebookInfo1.Location = New System.Drawing.Point(44, 22)
        Me.FacebookInfo1.Name = "FacebookInfo1"
        Me.FacebookInfo1.Text = "Facebook"
        Me.FacebookInfo2.Location = New System.Drawing.Point(44, 38)
        Me.FacebookInfo2.Name = "FacebookInfo2"
        Me.FacebookInfo2.Size = New System.Drawing.Size(383, 16)
        Me.FacebookInfo2.Text = "Chat with your Facebook friends from the MessengerDiscovery bar."
        Me.EnableFacebook.AutoSize = True
        Me.EnableFacebook.Location = New System.Drawing.Point(6, 64)
        Me.EnableFacebook.Name = "EnableFacebook"
        Me.EnableFacebook.Text = "Enable Facebook chat"
        Me.FacebookEmoticons.AutoSize = True
        Me.FacebookEmoticons.Location = New System.Drawing.Point(6, 87)
        Me.FacebookEmoticons.Name = "FacebookEmoticons"
        Me.FacebookEmoticons.Text = "Show emoticons in Facebook conversations"
        Me.ShowAsMobile.AutoSize = True
        Me.ShowAsMobile.Location = New System.Drawing.Point(6, 110)
        Me.ShowAsMobile.Name = "ShowAsMobile"
        Me.ShowAsMobile.Text = "Show Facebook contacts as mobile contacts"
        Me.FBContactRefreshLabel.AutoSize = True
        Me.FBContactRefreshLabel.Location = New System.Drawing.Point(6, 140)
        Me.FBContactRefreshLabel.Name = "FBContactRefreshLabel"
        Me.FBContactRefreshLabel.Text = "Refresh contact list every 50 seconds:"
        Me.FBContactRefresh.LargeChange = 30
        Me.FBContactRefresh.Location = New System.Drawing.Point(6, 158)
        Me.FBContactRefresh.Maximum = 300
        Me.FBContactRefresh.Minimum = 10
        Me.FBContactRefresh.Name = "FBContactRefresh"
        Me.FBContactRefresh.Size = New System.Drawing.Size(421, 45)
        Me.FBContactRefresh.SmallChange = 5
        Me.FBContactRefresh.TickFrequency = 10
        Me.FBContactRefresh.Value = 50
        Me.LotsOfBandwidth.AutoSize = True
        Me.LotsOfBandwidth.Location = New System.Drawing.Point(6, 204)
        Me.LotsOfBandwidth.Name = "LotsOfBandwidth"
        Me.LotsOfBandwidth.Text = "Up to date, more bandwidth"
        Me.LittleBandwidth.Location = New System.Drawing.Point(227, 204)
        Me.LittleBandwidth.Name = "LittleBandwidth"
        Me.LittleBandwidth.Size = New System.Drawing.Size(200, 16)
        Me.LittleBandwidth.Text = "Less bandwidth"
        Me.LittleBandwidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.SoundTheme.AutoSize = True
        Me.SoundTheme.Location = New System.Drawing.Point(6, 236)
        Me.SoundTheme.Name = "SoundTheme"
        Me.SoundTheme.Text = "Sounds:"
        Me.FBSounds.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FBSounds.Location = New System.Drawing.Point(150, 233)
        Me.FBSounds.Name = "FBSounds"
        Me.FBSounds.Size = New System.Drawing.Size(200, 21)
        Me.PictureBox11.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(32, 32)
        Me.FacebookAccountInfo1.AutoSize = True
        Me.FacebookAccountInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FacebookAccountInfo1.Location = New System.Drawing.Point(44, 22)
        Me.FacebookAccountInfo1.Name = "FacebookAccountInfo1"
        Me.FacebookAccountInfo1.Text = "Facebook account"
        Me.FacebookAccountInfo2.Location = New System.Drawing.Point(44, 38)
        Me.FacebookAccountInfo2.Name = "FacebookAccountInfo2"
        Me.FacebookAccountInfo2.Size = New System.Drawing.Size(383, 16)
        Me.FacebookAccountInfo2.Text = "The email address and password you sign in to Facebook with."
        Me.FBEmailCaption.AutoSize = True
        Me.FBEmailCaption.Location = New System.Drawing.Point(6, 67)
        Me.FBEmailCaption.Name = "FBEmailCaption"
        Me.FBEmailCaption.Text = "Email address:"
        Me.FBEmail.Location = New System.Drawing.Point(120, 64)
        Me.FBEmail.Name = "FBEmail"
        Me.FBEmail.Size = New System.Drawing.Size(307, 20)
        Me.FBPasswordCaption.AutoSize = True
        Me.FBPasswordCaption.Location = New System.Drawing.Point(6, 93)
        Me.FBPasswordCaption.Name = "FBPasswordCaption"
        Me.FBPasswordCaption.Text = "Password:"
        Me.FBPassword.Location = New System.Drawing.Point(120, 90)
        Me.FBPassword.Name = "FBPassword"
        Me.FBPassword.Size = New System.Drawing.Size(307, 20)
        Me.FBPassword.UseSystemPasswordChar = True
        Me.AutoFBLogin.AutoSize = True
        Me.AutoFBLogin.Location = New System.Drawing.Point(120, 116)
        Me.AutoFBLogin.Name = "AutoFBLogin"
        Me.AutoFBLogin.Text = "Sign in to Facebook automatically"
        Me.InfoBox6.Info = "Your password is kept on this computer so that MessengerDiscovery can sign you in."
        Me.InfoBox6.Location = New System.Drawing.Point(6, 146)
        Me.InfoBox6.Name = "InfoBox6"
        Me.InfoBox6.Size = New System.Drawing.Size(421, 44)
        Me.FacebookShowAlertWhen.AutoSize = True
        Me.FacebookShowAlertWhen.Location = New System.Drawing.Point(6, 29)
        Me.FacebookShowAlertWhen.Name = "FacebookShowAlertWhen"
        Me.FacebookShowAlertWhen.Text = "Show an alert when:"
        Me.lstFBAlerts.CheckBoxes = True
        Me.lstFBAlerts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FBShowAnAlertWhen})
        Me.lstFBAlerts.FullRowSelect = True
        Me.lstFBAlerts.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstFBAlerts.HideSelection = False
        Me.lstFBAlerts.Location = New System.Drawing.Point(6, 47)
        Me.lstFBAlerts.MultiSelect = False
        Me.lstFBAlerts.Name = "lstFBAlerts"
        Me.lstFBAlerts.Size = New System.Drawing.Size(421, 120)
        Me.lstFBAlerts.View = System.Windows.Forms.View.Details
        Me.FBShowAnAlertWhen.Name = "FBShowAnAlertWhen"
        Me.FBShowAnAlertWhen.Text = "Show an alert when"
        Me.FBShowAnAlertWhen.Width = 400
        Me.PictureBox12.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(32, 32)
        Me.FacebookSyncLabel.AutoSize = True
        Me.FacebookSyncLabel.Location = New System.Drawing.Point(44, 31)
        Me.FacebookSyncLabel.Name = "FacebookSyncLabel"
        Me.FacebookSyncLabel.Text = "Keep these in Messenger the same as on Facebook:"
        Me.lstFacebookSync.CheckBoxes = True
        Me.lstFacebookSync.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.lstFacebookSync.FullRowSelect = True
        Me.lstFacebookSync.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstFacebookSync.HideSelection = False
        Me.lstFacebookSync.Location = New System.Drawing.Point(6, 60)
        Me.lstFacebookSync.MultiSelect = False
        Me.lstFacebookSync.Name = "lstFacebookSync"
        Me.lstFacebookSync.Size = New System.Drawing.Size(421, 80)
        Me.lstFacebookSync.View = System.Windows.Forms.View.Details
        Me.ColumnHeader4.Name = "ColumnHeader4"
        Me.ColumnHeader4.Text = "Synchronise"
        Me.ColumnHeader4.Width = 400
        Me.PictureBox4.Location = New System.Drawing.Point(6, 22)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(32, 32)
        Me.PhishingInfo1.AutoSize = True
        Me.PhishingInfo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.PhishingInfo1.Location = New System.Drawing.Point(44, 22)
        Me.PhishingInfo1.Name = "PhishingInfo1"
        Me.PhishingInfo1.Text = "Phishing protection"
        Me.PhishingInfo2.Location = New System.Drawing.Point(44, 38)
        Me.PhishingInfo2.Name = "PhishingInfo2"
        Me.PhishingInfo2.Size = New System.Drawing.Size(383, 16)
        Me.PhishingInfo2.Text = "Links sent to you are checked against a list of known phishing sites."
        Me.PhishingProtection.AutoSize = True
        Me.PhishingProtection.Location = New System.Drawing.Point(6, 64)
        Me.PhishingProtection.Name = "PhishingProtection"
        Me.PhishingProtection.Text = "Warn me about links to phishing sites"
        Me.PoweredBy.AutoSize = True
        Me.PoweredBy.Location = New System.Drawing.Point(6, 404)
        Me.PoweredBy.Name = "PoweredBy"
        Me.PoweredBy.Text = "Powered by"
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox2.Location = New System.Drawing.Point(80, 392)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(120, 36)
        Me.imgPhishing.Location = New System.Drawing.Point(6, 22)
        Me.imgPhishing.Name = "imgPhishing"
        Me.imgPhishing.Size = New System.Drawing.Size(32, 32)
        Me.lblPhishing1.AutoSize = True
        Me.lblPhishing1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPhishing1.Location = New System.Drawing.Point(44, 22)
        Me.lblPhishing1.Name = "lblPhishing1"
        Me.lblPhishing1.Text = "Flood protection"
        Me.lblPhishing2.Location = New System.Drawing.Point(44, 38)
        Me.lblPhishing2.Name = "lblPhishing2"
        Me.lblPhishing2.Size = New System.Drawing.Size(383, 16)
        Me.lblPhishing2.Text = "Protect your conversations from contacts who flood them."
        Me.EmoticonProtection.AutoSize = True
        Me.EmoticonProtection.Location = New System.Drawing.Point(6, 64)
        Me.EmoticonProtection.Name = "EmoticonProtection"
        Me.EmoticonProtection.Text = "Show custom emoticons as pictures, not as animations"
        Me.MessageFlood.AutoSize = True
        Me.MessageFlood.Location = New System.Drawing.Point(6, 87)
        Me.MessageFlood.Name = "MessageFlood"
        Me.MessageFlood.Text = "Protect me from message floods"
        Me.lblPhishing3.Location = New System.Drawing.Point(6, 116)
        Me.lblPhishing3.Name = "lblPhishing3"
        Me.lblPhishing3.Size = New System.Drawing.Size(421, 30)
        Me.lblPhishing3.Text = "A flood is a burst of messages or emoticons sent to make a conversation unusable."
        Me.btnOk.Location = New System.Drawing.Point(402, 586)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.Text = "OK"
        Me.btnCancel.Location = New System.Drawing.Point(489, 586)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.btnApply.Location = New System.Drawing.Point(576, 586)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.Text = "Apply"
        Me.mnuPinSkin.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripComboBox1, Me.ToolStripMenuItem1, Me.ToolStripSeparator1})
        Me.mnuPinSkin.Name = "mnuPinSkin"
        Me.ToolStripComboBox1.Name = "ToolStripComboBox1"
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "Default"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.mnuAlertSkin.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeleteAlertSkin})
        Me.mnuAlertSkin.Name = "mnuAlertSkin"
        Me.mnuDeleteAlertSkin.Name = "mnuDeleteAlertSkin"
        Me.mnuDeleteAlertSkin.Text = "Delete"
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(640, 625)
        Me.Controls.Add(Me.MainCategory)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.MainCategory.ResumeLayout(False)
        Me.Cat_MD.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.Cat_WLM.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.Cat_IM.ResumeLayout(False)
        Me.IMTabControl.ResumeLayout(False)
        Me.Cat_Alerts.ResumeLayout(False)
        Me.TabControl4.ResumeLayout(False)
        Me.Cat_Pinned.ResumeLayout(False)
        Me.TabControl5.ResumeLayout(False)
        Me.Cat_Webcam.ResumeLayout(False)
        Me.TabControl6.ResumeLayout(False)
        Me.Cat_Facebook.ResumeLayout(False)
        Me.TabControl3.ResumeLayout(False)
        Me.Cat_protection.ResumeLayout(False)
        Me.TabControl7.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        Me.WLM_GENERAL.ResumeLayout(False)
        Me.WLM_GENERAL.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.TabPage12.ResumeLayout(False)
        Me.TabPage12.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.TabPage15.ResumeLayout(False)
        Me.TabPage15.PerformLayout()
        Me.TabPage17.ResumeLayout(False)
        Me.TabPage17.PerformLayout()
        Me.TabPage18.ResumeLayout(False)
        Me.TabPage18.PerformLayout()
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage10.PerformLayout()
        Me.TabPage16.ResumeLayout(False)
        Me.TabPage16.PerformLayout()
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage13.PerformLayout()
        Me.TabPage14.ResumeLayout(False)
        Me.TabPage14.PerformLayout()
        Me.mnuPinSkin.ResumeLayout(False)
        Me.mnuAlertSkin.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents InfoBox1 As Global.Controls.InfoBox
    Friend WithEvents AlertBlocked As System.Windows.Forms.CheckBox
    Friend WithEvents ShowRecentFN As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage13 As System.Windows.Forms.TabPage
    Friend WithEvents PoweredBy As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PhishingInfo2 As System.Windows.Forms.Label
    Friend WithEvents PhishingInfo1 As System.Windows.Forms.Label
    Friend WithEvents PhishingProtection As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage14 As System.Windows.Forms.TabPage
    Friend WithEvents lblPhishing3 As System.Windows.Forms.Label
    Friend WithEvents imgPhishing As System.Windows.Forms.PictureBox
    Friend WithEvents lblPhishing2 As System.Windows.Forms.Label
    Friend WithEvents lblPhishing1 As System.Windows.Forms.Label
    Friend WithEvents InfoBox4 As Global.Controls.InfoBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents AlertPositionLabel2 As System.Windows.Forms.Label
    Friend WithEvents AlertPositionLabel1 As System.Windows.Forms.Label
    Friend WithEvents AlertDisplayCorner As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents AlertSkinDownload As System.Windows.Forms.Label
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents lstAlerts As System.Windows.Forms.ListView
    Friend WithEvents AlertSkin As System.Windows.Forms.ListView
    Friend WithEvents ShowAlertWhen As System.Windows.Forms.ColumnHeader
    Friend WithEvents AlertSkinLabel As System.Windows.Forms.ColumnHeader
    Friend WithEvents WCRecordLabel As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents WCRecordPath As Global.Controls.TextBoxEx
    Friend WithEvents EventLogFile As System.Windows.Forms.CheckBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents EventLogFilePath As Global.Controls.TextBoxEx
    Friend WithEvents EventLogOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents SignOutClear As System.Windows.Forms.CheckBox
    Friend WithEvents InfoBox5 As Global.Controls.InfoBox
    Friend WithEvents RemoveAdvertisingContactList As System.Windows.Forms.CheckBox
    Friend WithEvents OnlyPinOnline As System.Windows.Forms.CheckBox
    Friend WithEvents MessageFlood As System.Windows.Forms.CheckBox
    Friend WithEvents EmoticonProtection As System.Windows.Forms.CheckBox
    Friend WithEvents AlertDuration As System.Windows.Forms.TrackBar
    Friend WithEvents ShowAlertForLabel As System.Windows.Forms.Label
    Friend WithEvents TabPage12 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl7 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage11 As System.Windows.Forms.TabPage
    Friend WithEvents DownloadPlugins As System.Windows.Forms.Label
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lvPlugins As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents InfoBox2 As Global.Controls.InfoBox
    Friend WithEvents PluginInfo2 As System.Windows.Forms.Label
    Friend WithEvents PluginInfo1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents TabControl3 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage17 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage18 As System.Windows.Forms.TabPage
    Friend WithEvents FacebookInfo2 As System.Windows.Forms.Label
    Friend WithEvents FacebookInfo1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents AutoFBLogin As System.Windows.Forms.CheckBox
    Friend WithEvents EnableFacebook As System.Windows.Forms.CheckBox
End Class
