Imports System.IO
Imports System.Reflection

''' <summary>The settings window: its pages, what it loads and saves, the language list, skins and import.</summary>
Public Class SettingsTests
    ''' <summary>
    ''' This folder under the temp path is unique to the run and shared by the class's tests. SignIn
    ''' points XDG_CONFIG_HOME at it.
    ''' </summary>
    Private Shared ReadOnly Config As String = Path.Combine(Path.GetTempPath(), "md-settings-" & Guid.NewGuid().ToString("N"))

    ''' <summary>A user signed in with settings under a temp config folder and two alert skins.</summary>
    Private Shared Function SignIn() As MDMain
        Dim m As MDMain = Main()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Config)
        For Each skin As String In {"Default", "Blue"}
            ' Two skin folders give the skin list and the queued deletion something to act on.
            Directory.CreateDirectory(m.Alerts.AlertSkinsPath & skin)
        Next
        ' The saved file path is built the same way the program places it under XDG_CONFIG_HOME:
        ' Config, the program folder, the user id, then Settings.xml.
        Dim saved As String = Path.Combine(Config, "MessengerDiscovery 2", Helpers.getUserId("settings@example.com").ToString(), "Settings.xml")
        ' Deleting the file makes Load start from defaults, not from what an earlier test saved.
        If File.Exists(saved) Then File.Delete(saved)
        UserSettings.Load("settings@example.com")
        Return m
    End Function

    <Fact>
    Public Sub TrayOpensThePageAndApplySavesToTheFileAndRegistryAndCancelDiscards()
        TestHost.Main()
        ' The body builds forms, so it runs through OnUi; each test below does the same.
        OnUi(AddressOf TrayOpensThePageAndApplySavesToTheFileAndRegistryAndCancelDiscardsOnUi)
    End Sub

    Private Sub TrayOpensThePageAndApplySavesToTheFileAndRegistryAndCancelDiscardsOnUi()
        Dim m As MDMain = SignIn()
        m.AccountSettingsToolStripMenuItem.PerformClick()
        Dim f As frmSettings = m.CurrentSettingsWindow
        Assert.Same(f.Cat_Facebook, f.MainCategory.SelectedTab)
        Assert.Equal(1, f.TabControl3.SelectedIndex)
        Assert.True(f.categoryButton(6).IsSelected And f.TabButton(1).IsSelected And Not f.categoryButton(0).IsSelected)
        ' Each change lands in a different store: the user's file, the global settings file, the
        ' registry, and live effects on the event log and tray.
        f.SignOutClear.Checked = True
        f.CommandPrefix.Text = "#"
        f.Polygamy.Checked = True
        f.EventLogOnTop.Checked = True
        f.MDTrayMenu.Checked = False
        f.FBContactRefresh.Value = 120
        Try
            ' A click in the window enables Apply.
            f.btnApply.Enabled = True
            f.btnApply.PerformClick()
            Dim saved As String = File.ReadAllText(UserSettings.Path)
            Assert.Contains("<SignOutClear>true</SignOutClear>", saved)
            Assert.Contains("<CommandPrefix>#</CommandPrefix>", saved)
            Assert.Contains("<FBContactRefresh>120</FBContactRefresh>", saved)
            Assert.Contains("<MDTrayMenu>false</MDTrayMenu>", File.ReadAllText(MessengerDiscovery2Core.Settings.FilePath))
            ' A checked box is stored as the DWORD -1, VB's True as an integer.
            Assert.Equal(-1, RegistrySettings.GetDWORD("Polygamy"))
            Assert.True(frmEventLog.Instance.TopMost)
            Assert.False(m.TrayMenu.Visible)
            f.CommandPrefix.Text = "?"
            ' Cancel disposes the window and drops the ? typed after the last Apply.
            f.btnCancel.PerformClick()
            Assert.True(f.IsDisposed)
            Assert.Equal("#", CurrentUser.Settings.CommandPrefix)
        Finally
            ' MDMain, the event log and the registry outlive the test, so what Apply changed is
            ' put back.
            MessengerDiscovery2Core.Settings.values.MDTrayMenu = True
            m.TrayMenu.Visible = True
            frmEventLog.Instance.TopMost = False
            frmEventLog.Instance.Hide()
            RegistrySettings.SaveDWORD("Polygamy", 0)
        End Try
    End Sub

    ''' <summary>Each page's load and save are a pair: what the user has comes back unchanged.</summary>
    <Fact>
    Public Sub EverySettingTheWindowShowsIsSavedBackUnchanged()
        TestHost.Main()
        OnUi(AddressOf EverySettingTheWindowShowsIsSavedBackUnchangedOnUi)
    End Sub

    Private Sub EverySettingTheWindowShowsIsSavedBackUnchangedOnUi()
        SignIn()
        Dim cus As CurrentUserSettings = CurrentUser.Settings
        ' The messenger fixes move to the registry or the bridge's settings on load.
        Dim moved() As String = {"Polygamy", "DisableDoubleClickGroup", "RecvBringToFront", "NoBlink", "UnlimitedFileTransfer", "DisablePhotoshare", "UnlimitedNudges", "NoNudgeShake", "ShowRecentFN", "RemoveAdvertisingContactList"}
        For Each fi As FieldInfo In GetType(CurrentUserSettings).GetFields()
            ' Every Boolean the window keeps in the user's settings is set True, so any page that
            ' loads or saves one wrongly leaves a False in the file.
            If fi.FieldType Is GetType(Boolean) AndAlso Array.IndexOf(moved, fi.Name) < 0 Then fi.SetValue(cus, True)
        Next
        cus.EventLogFilePath = "/tmp/log.txt" : cus.WCRecordPath = "/tmp/cam" : cus.CommandPrefix = "%"
        cus.ChatName = "Al" : cus.CLCaption = "Caption" : cus.FBEmail = "a@b.c" : cus.FBPassword = "pw"
        cus.SignInOffline = 3 : cus.ShowContactBy = 1 : cus.AlertShowContactBy = 1 : cus.AlertStyle = 1
        cus.AlertPosition = 2 : cus.AlertDuration = 7 : cus.FBContactRefresh = 200 : cus.FBSounds = 2
        cus.AlertSkin = "Blue"
        Dim f As New frmSettings
        ' A fresh window loads the settings into its controls and saves them straight back, with
        ' no change in between.
        f.SaveSettings()
        f.Close()
        ' The file is deserialized on its own, so the check does not read CurrentUser.Settings.
        Dim back As CurrentUserSettings = New Xml.Serialization.XmlSerializer(GetType(CurrentUserSettings)).Deserialize(New StringReader(File.ReadAllText(UserSettings.Path)))
        For Each fi As FieldInfo In GetType(CurrentUserSettings).GetFields()
            ' The field name is the failure message, so a mismatch names the setting.
            If fi.FieldType Is GetType(Boolean) AndAlso Array.IndexOf(moved, fi.Name) < 0 Then Assert.True(CBool(fi.GetValue(back)), fi.Name)
        Next
        Assert.Equal({"/tmp/log.txt", "/tmp/cam", "%", "Al", "Caption", "a@b.c", "pw", "Blue"}, {back.EventLogFilePath, back.WCRecordPath, back.CommandPrefix, back.ChatName, back.CLCaption, back.FBEmail, back.FBPassword, back.AlertSkin})
        Assert.Equal({3, 1, 1, 1, 2, 7, 200, 2}, {back.SignInOffline, back.ShowContactBy, back.AlertShowContactBy, back.AlertStyle, back.AlertPosition, back.AlertDuration, back.FBContactRefresh, back.FBSounds})
        Assert.Equal(RegistrySettings.GetWLMColour("settings@example.com"), RegistrySettings.GetWLMColourIgnore("settings@example.com"))
        ' A save once the pinned list has loaded, while the alert filter list still loads, keeps the filter.
        CurrentUser.Settings.AlertFilter.Add("amy@example.com")
        f = New frmSettings
        Dim pinned As ContactListView = GetType(frmSettings).GetProperty("PinnedContacts", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        Dim saved As Boolean = False
        ' The save runs the moment the pinned list finishes, while the alert filter list may still
        ' be loading.
        AddHandler pinned.FinishedLoading, Sub()
                                               f.SaveSettings()
                                               saved = True
                                           End Sub
        ' Pump keeps messages flowing so the load can finish and raise FinishedLoading.
        Do Until saved : Pump(20) : Loop
        f.Close()
        Assert.Equal({"amy@example.com"}, CurrentUser.Settings.AlertFilter)
    End Sub

    <Fact>
    Public Sub PurchaseCheckAndBarAndLogFileRulesHoldOnSave()
        TestHost.Main()
        OnUi(AddressOf PurchaseCheckAndBarAndLogFileRulesHoldOnSaveOnUi)
    End Sub

    Private Sub PurchaseCheckAndBarAndLogFileRulesHoldOnSaveOnUi()
        SignIn()
        ' A stored MDToday of False and a log file with an empty path are both overruled on save.
        CurrentUser.Settings.MDToday = False
        CurrentUser.Settings.EventLogFile = True
        CurrentUser.Settings.EventLogFilePath = ""
        Dim f As New frmSettings
        Try
            Assert.True(f.MDToday.Checked)
            Assert.False(f.MDToday.Enabled)
            f.ShowMDBar.Checked = False
            f.MDTrayMenu.Checked = False
            ' With the bar and the tray menu both unchecked, the save keeps the bar on.
            f.SaveSettings()
            Assert.True(CurrentUser.Settings.MDToday)
            Assert.False(CurrentUser.Settings.EventLogFile)
            Assert.True(MessengerDiscovery2Core.Settings.values.ShowMDBar)
            ' The purchase link reaches the desktop's opener (the stand-in in stubs/bin logs it).
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            ' This walks up from the test's base folder until one holds stubs/bin/xdg-open.
            While Not File.Exists(Path.Combine(root, "stubs/bin/xdg-open")) : root = Path.GetDirectoryName(root.TrimEnd("/"c)) : End While
            Dim log As String = Path.Combine(Config, "xdg-open.log")
            ' Putting stubs/bin first on PATH makes the opener resolve to that script, which
            ' writes to the file named in XDG_OPEN_LOG.
            Environment.SetEnvironmentVariable("PATH", Path.Combine(root, "stubs/bin") & ":" & Environment.GetEnvironmentVariable("PATH"))
            Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log)
            Helpers.OpenBuyUrl()
            ' The opener runs outside the process, so the log is polled for up to 50 × 100 ms = 5
            ' s.
            For i As Integer = 1 To 50
                If File.Exists(log) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.StartsWith("https://www.paypal.com/cgi-bin/webscr?cmd=_xclick", File.ReadAllText(log))
        Finally
            f.Close()
            MessengerDiscovery2Core.Settings.values.MDTrayMenu = True
            ' The tray menu setting and its visibility are put back for later tests.
            Main().TrayMenu.Visible = True
        End Try
    End Sub

    <Fact>
    Public Sub LanguagesOfVersionTwoAreListedAndTheChosenOneRelabelsTheTray()
        TestHost.Main()
        OnUi(AddressOf LanguagesOfVersionTwoAreListedAndTheChosenOneRelabelsTheTrayOnUi)
    End Sub

    Private Sub LanguagesOfVersionTwoAreListedAndTheChosenOneRelabelsTheTrayOnUi()
        Dim m As MDMain = SignIn()
        Dim dir As String = Path.Combine(MDMain.DataPath, "Languages")
        ' Only the version-2 file, whose [Menu] section labels Settings, should be offered; the
        ' version-1 file should not.
        File.WriteAllText(Path.Combine(dir, "Testish.ini"), "[Info]" & vbCrLf & "CurrentVersion=2" & vbCrLf & "[Menu]" & vbCrLf & "Settings=Einstellungen" & vbCrLf)
        File.WriteAllText(Path.Combine(dir, "Oldish.ini"), "[Info]" & vbCrLf & "CurrentVersion=1" & vbCrLf)
        Dim f As New frmSettings
        Try
            Assert.Contains("Testish", f.LanguageSelection.Items.Cast(Of String))
            Assert.DoesNotContain("Oldish", f.LanguageSelection.Items.Cast(Of String))
            Assert.Equal("English", f.LanguageSelection.SelectedItem)
            f.LanguageSelection.SelectedItem = "Testish"
            ' Saving applies the choice at once: the tray item takes its label from the file, and
            ' the name is stored in the registry.
            f.SaveSettings()
            Assert.Equal("Einstellungen", m.SettingsToolStripMenuItem2.Text)
            Assert.Equal("Testish", RegistrySettings.GetString("Language", False, False))
            ' Back to English: the tray menu reads English again.
            f.LanguageSelection.SelectedItem = "English"
            f.SaveSettings()
            Assert.Equal("Settings", m.SettingsToolStripMenuItem2.Text)
        Finally
            f.Close()
            File.Delete(Path.Combine(dir, "Testish.ini"))
            File.Delete(Path.Combine(dir, "Oldish.ini"))
            ' The language is global, so it is set back to English and the windows are relabelled.
            MessengerDiscovery2Core.Settings.values.Language = "English"
            Language.Refreshlanguage()
        End Try
    End Sub

    <Fact>
    Public Sub ExportedSettingsImportBackAndAQueuedSkinGoesAtTheNextSignIn()
        TestHost.Main()
        OnUi(AddressOf ExportedSettingsImportBackAndAQueuedSkinGoesAtTheNextSignInOnUi)
    End Sub

    Private Sub ExportedSettingsImportBackAndAQueuedSkinGoesAtTheNextSignInOnUi()
        Dim m As MDMain = SignIn()
        Dim export As String = Path.Combine(Config, "export.mdus")
        CurrentUser.Settings.ChatName = "Exported"
        CurrentUser.Settings.Alert_SignIn = True
        ' Export writes the current values, which are then changed so the import has something to
        ' undo.
        UserSettings.SaveToFile(export)
        CurrentUser.Settings.ChatName = "Changed"
        CurrentUser.Settings.Alert_SignIn = False
        UserSettings.LoadFromFile(export)
        Dim f As New frmSettings
        Assert.Equal("Exported", f.ChatName.Text)
        ' Item 1 of the alert list shows Alert_SignIn back on.
        Assert.True(f.lstAlerts.Items(1).Checked)

        ' Queuing Blue for deletion hides it from the next window at once.
        CurrentUser.Settings.DeleteSkin.Add("Blue")
        f.Close()
        f = New frmSettings
        Assert.Equal({"Default"}, f.AlertSkin.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        f.Close()
        ' After Save and a Load for the same user, the queued folder is gone and the queue is
        ' empty.
        UserSettings.Save()
        UserSettings.Load("settings@example.com")
        Assert.False(Directory.Exists(m.Alerts.AlertSkinsPath & "Blue"))
        Assert.Empty(CurrentUser.Settings.DeleteSkin)
    End Sub

    ''' <summary>The contact lists make their pages' windows inside the form's: Mono draws no others.</summary>
    <Fact>
    Public Sub TheContactListsPagesHaveTheirParentsWindows()
        TestHost.Main()
        OnUi(Sub()
                 Dim f As New frmSettings
                 ' From each contact-list page up to the top, every parent must already have its
                 ' window once the form is built.
                 For Each c As Control In {f.TabPage9, f.TabPage8}
                     While c.Parent IsNot Nothing
                         Assert.True(c.Parent.IsHandleCreated, c.Parent.Name)
                         c = c.Parent
                     End While
                 Next
                 f.Close()
             End Sub)
    End Sub
End Class
