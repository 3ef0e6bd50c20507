' Handles the settings window's controls and stores small values in the registry. Most handlers do
' one of three things: open a dialog and copy its result into a control, open a web page through
' Helpers.OpenURL, or set the shared blRestart flag. Plugin and alert skin deletions are not done
' here. They are recorded through DeleteOnStartup and CurrentUser.Settings.DeleteSkin, and the
' user is told they happen at the next start. The bInhibit flag lets AlertSkin_ItemCheck change
' other items' checks without handling those changes as user clicks. RegistrySettings reads and
' writes values under the program's key in HKEY_CURRENT_USER, optionally in a subkey named by the
' signed-in email; SaveDWORD, SaveString and GetString swallow registry errors.
Imports FacebookChat.OAuth

Imports MessengerDiscovery2.MDMain

Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    '''<summary>Closes the form when the close button is clicked</summary>
    Private Sub CloseButton_Clicked(ByVal IntIndex As Integer) Handles CloseButton.Clicked
        Me.Close()
    End Sub

#Region "General Module Code"

    Private Sub DownloadPlugins_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadPlugins.Click
        ' Opens the plugin download page in the browser; no setting changes.
        Helpers.OpenURL("http://www.addon-site.example/plugins/")
    End Sub

    ''' <summary>
    ''' Deletes the selected plugin in two stages: its own Delete is called now, and the entry is
    ''' disabled and marked DeleteOnStartup so removal completes at the next start. SelectedItems(0)
    ''' raises an exception when nothing is selected; the outer Catch swallows it and control
    ''' reaches RefreshPluginsButtons.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            If Not lvPlugins.SelectedItems(0) Is Nothing Then
                Dim plugin As LoadedPlugin = lvPlugins.SelectedItems(0).Tag
                If Not plugin Is Nothing Then
                    Dim msg As String
                    ' The list item's text replaces a missing author or name; with both present
                    ' the prompt names them, e.g. "Are you sure you want to delete Foo by Bar?".
                    If plugin.Author Is Nothing Or plugin.Name Is Nothing Then
                        msg = Language.Settings("DeletePluginAsk2", "Are you sure you want to delete {0}?")
                        msg = String.Format(msg, lvPlugins.SelectedItems(0).Text)
                    Else
                        msg = Language.Settings("DeletePluginAsk", "Are you sure you want to delete {0} by {1}?")
                        msg = String.Format(msg, plugin.Name, plugin.Author)
                    End If
                    ' Answering No ends the handler before anything changes, and before
                    ' RefreshPluginsButtons runs.
                    If MsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
                    If Not plugin.PlugIn Is Nothing Then
                        ' A failure in the plugin's own Delete is ignored, so the entry is still
                        ' disabled and marked below.
                        Try
                            plugin.PlugIn.Delete()
                        Catch
                        End Try
                    End If
                    plugin.Enabled = False
                    plugin.DeleteOnStartup = True
                    MsgBox(Language.Settings("DeletePluginNote", "The plugin will be deleted next time MessengerDiscovery is started."), MsgBoxStyle.Information)
                End If
            End If
        Catch ex As Exception

        End Try
        ' Reached on every path except the No answer, so the buttons follow the entry's new
        ' Enabled state.
        Me.RefreshPluginsButtons()
    End Sub

    ''' <summary>
    ''' Opens the selected plugin's own configuration; only an enabled plugin with a loaded PlugIn
    ''' instance is asked. Errors from Configure are shown to the user, while a missing selection is
    ''' swallowed silently by the outer Catch.
    ''' </summary>
    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If Not lvPlugins.SelectedItems(0) Is Nothing Then
                Dim plugin As LoadedPlugin = lvPlugins.SelectedItems(0).Tag
                If plugin Is Nothing Then Exit Sub
                If plugin.Enabled And Not plugin.PlugIn Is Nothing Then
                    Try
                        plugin.PlugIn.Configure()
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                    End Try
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " Settings: Webcam "

    ''' <summary>
    ''' Lets the user choose the webcam recording folder. The dialog opens at the path already in
    ''' WCRecordPath, and the text box changes only when the user confirms with OK.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim FolderDialog As New FolderBrowserDialog()
        With FolderDialog
            .RootFolder = Environment.SpecialFolder.Personal
            .SelectedPath = Me.WCRecordPath.Text
            .Description = Language.Settings("WCRecordSelect", "Select the path where recorded webcam videos will be saved")
            If (.ShowDialog() = DialogResult.OK) Then
                Me.WCRecordPath.Text = .SelectedPath
            End If
        End With
    End Sub
#End Region

#Region "General Settings: Event Log"
    ''' <summary>
    ''' Chooses the event log file. The suggested name is built from the signed-in email, as "Event
    ''' log for " plus the email plus ".txt". The chosen path is only written into EventLogFilePath
    ''' here; no file is created.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim SaveFileDialog As New SaveFileDialog

        With SaveFileDialog
            .DefaultExt = "txt"
            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments()
            .FileName = String.Format(Language.Settings("EventLogName", "Event log for {0}.txt"), CurrentUser.Email)
            .Filter = Language.Settings("TextFiles", "Text files (*.txt)|*.txt|All files (*.*)|*.*")
            .FilterIndex = 1
            .OverwritePrompt = True
            .Title = Language.Settings("EventLogSelect", "Select where to save the event log")
        End With
        If SaveFileDialog.ShowDialog = DialogResult.OK Then
            Try
                Me.EventLogFilePath.Text = SaveFileDialog.FileName
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The path box and its browse button follow the checkbox, so a path can be edited only while
    ''' file logging is on.
    ''' </summary>
    Private Sub EventLogFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventLogFile.CheckedChanged
        Me.EventLogFilePath.Enabled = EventLogFile.Checked
        Me.Button4.Enabled = EventLogFile.Checked
    End Sub
#End Region

#Region "General Settings: Removing Advertising Contact List"
    Private Sub RemoveAdvertisingContactList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAdvertisingContactList.Click
        ' Only sets the shared blRestart flag, as every handler below that sets it does; the
        ' option's own checkbox value is not read here.
        blRestart = True
    End Sub
#End Region

#Region " Settings Export "

    ''' <summary>
    ''' Exports the user settings to a .mdus file the user picks. UserSettings.SaveToFile does the
    ''' writing, and its exceptions are thrown on to the caller.
    ''' </summary>
    Private Sub ExportSettings_Click(ByVal Index As Integer) Handles ExportSettings.Clicked
        'Export settings
        Dim SaveFileDialog As New SaveFileDialog

        With SaveFileDialog
            .DefaultExt = "mdus"
            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments()
            .FileName = String.Format(Language.Settings("ExportName", "Settings for {0}.mdus"), CurrentUser.Email)
            .Filter = Language.Settings("ExportFiles", "MessengerDiscovery User Settings File (*.mdus)|*.mdus")
            .FilterIndex = 1
            .OverwritePrompt = True
            .Title = Language.Settings("ExportSelect", "Select where to export your settings")
        End With
        If SaveFileDialog.ShowDialog = DialogResult.OK Then
            Try
                UserSettings.SaveToFile(SaveFileDialog.FileName)
            Catch ex As Exception
                Throw ex
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Imports settings from a .mdus file, then refreshes the window from them so the controls show
    ''' the imported values rather than the old ones.
    ''' </summary>
    Private Sub ImportSettings_Click(ByVal Index As Integer) Handles ImportSettings.Clicked
        Dim OpenFileDialog As New OpenFileDialog
        With OpenFileDialog
            .DefaultExt = "mdus"
            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments()
            .Filter = Language.Settings("ExportFiles", "MessengerDiscovery User Settings File (*.mdus)|*.mdus")
            .FilterIndex = 1
            .Title = Language.Settings("ImportSelect", "Please select a MessengerDiscovery user settings file")
        End With
        If OpenFileDialog.ShowDialog = DialogResult.OK Then
            Try
                UserSettings.LoadFromFile(OpenFileDialog.FileName)
                ' Controls are reloaded only if LoadFromFile did not throw. The alert lists take
                ' their checks in LoadUILanguage, the contact lists theirs once loaded.
                Me.LoadUILanguage()
                Me.LoadSettings()
                ' Checks are set here only when neither list is still loading asynchronously. If
                ' either list is loading, no check is set here for either list.
                If Not Me.PinnedContacts.AsyncLoading AndAlso Not Me.AlertFilter.AsyncLoading Then
                    Me.PinnedContacts.CheckFromArrayList(CurrentUser.Settings.PinnedContactList)
                    Me.AlertFilter.CheckFromArrayList(CurrentUser.Settings.AlertFilter)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub
#End Region

#Region " Fixes: Unlimited Nudges "

    Private Sub UnlimitedNudges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnlimitedNudges.Click
        blRestart = True
    End Sub

#End Region

#Region " Fixes: Offline File Send "

    Private Sub AllowOfflineFileSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        blRestart = True
    End Sub

#End Region

#Region " Fixes: Unlimited File Transfer Requests "

    Private Sub UnlimitedFileTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnlimitedFileTransfer.Click
        blRestart = True
    End Sub

#End Region

#Region " Fixes: No Nudge Shake "

    Private Sub NoNudgeShake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoNudgeShake.Click
        blRestart = True
    End Sub

#End Region

#Region "Security out of band"
    ''' <summary>
    ''' Opens an external web site in the browser; nothing in the settings changes.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        Helpers.OpenURL("http://www.phishtank.com/")
    End Sub

#End Region
#Region "Facebook"

    ''' <summary>
    ''' Keeps the label in step with the spinner; for example, a value of 60 gives "Refresh contact
    ''' list every 60 seconds:".
    ''' </summary>
    Private Sub FBContactRefresh_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FBContactRefresh.ValueChanged
        Me.FBContactRefreshLabel.Text = String.Format(Language.Settings("FBContactRefreshLabel", "Refresh contact list every {0} seconds:"), Me.FBContactRefresh.Value)
    End Sub

    Private Sub DisablePhotoshare_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisablePhotoshare.Click
        blRestart = True
    End Sub

    Private Sub DisableDoubleClickGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisableDoubleClickGroup.Click
        blRestart = True
    End Sub

    ''' <summary>
    ''' Enter in the password box acts as the OK button. SuppressKeyPress keeps the key from
    ''' reaching the text box. btnOk_Click is called directly with Nothing for both sender and e, so
    ''' it must not rely on either.
    ''' </summary>
    Private Sub FBPassword_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FBPassword.KeyUp
        If (e.KeyCode = Keys.Enter) Or (e.KeyCode = Keys.Return) Then
            e.SuppressKeyPress = True
            e.Handled = True
            btnOk_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region " Control Changed States Code "

    ''' <summary>
    ''' Follows the same pattern as the Facebook refresh label; a value of 5 reads "Show alerts for
    ''' 5 seconds:".
    ''' </summary>
    Private Sub AlertDuration_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AlertDuration.ValueChanged
        Me.ShowAlertForLabel.Text = String.Format(Language.Settings("ShowAlertForLabel", "Show alerts for {0} seconds:"), Me.AlertDuration.Value)
    End Sub

    Private Sub Win7TrayMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Win7TrayMenu.Click
        blRestart = True
    End Sub

    ''' <summary>
    ''' Runs RefreshMDAlertSettingsVisible on every change of the selected alert style.
    ''' </summary>
    Private Sub AlertStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlertStyle.SelectedIndexChanged
        RefreshMDAlertSettingsVisible()
    End Sub
#End Region

#Region " Alert Skin Stuff "
    ''' <summary>
    ''' Makes the skin list behave like radio buttons: checking one item unchecks every other, and
    ''' unchecking the only checked item is refused. Example: with skins A, B and C and only B
    ''' checked, unchecking B finds no other checked item, so NewValue is set back to Checked and B
    ''' stays checked.
    ''' </summary>
    Private Sub AlertSkin_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles AlertSkin.ItemCheck
        Try
            ' Setting i.Checked below raises ItemCheck again for that item. The new check is still
            ' pending at that point, so without bInhibit the nested call would find no other
            ' checked item and refuse to uncheck the old skin.
            If Me.bInhibit Then Exit Sub
            If e.NewValue = CheckState.Checked Then
                'Uncheking all others:
                For Each i As ListViewItem In AlertSkin.Items
                    If Not i Is Nothing Then
                        If i.Index <> e.Index Then
                            bInhibit = True
                            i.Checked = False
                            bInhibit = False
                        End If
                    End If
                Next
            Else
                'Must have one skin checked at all times...
                For Each i As ListViewItem In AlertSkin.Items
                    If i.Index <> e.Index Then
                        ' Another item is checked, so this uncheck goes ahead as requested.
                        If i.Checked Then Exit Sub 'not the only check. ok to uncheck.
                    End If
                Next
                e.NewValue = CheckState.Checked
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checking a skin also selects it, which raises SelectedIndexChanged and loads that skin's
    ''' preview.
    ''' </summary>
    Private Sub AlertSkin_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles AlertSkin.ItemChecked
        If e.Item.Checked Then
            e.Item.Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Shows preview.png from the selected skin's folder. The path is built by plain concatenation,
    ''' so AlertSkinsPath must end with a separator. A missing or unreadable preview is swallowed,
    ''' leaving the previous image and label state as they were.
    ''' </summary>
    Private Sub AlertSkin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlertSkin.SelectedIndexChanged
        Try
            If AlertSkin.SelectedItems.Count = 0 Then Exit Sub
            Using FStream As New System.IO.FileStream(MDMain.Instance.Alerts.AlertSkinsPath & AlertSkin.SelectedItems(0).Text & "\preview.png", IO.FileMode.Open, IO.FileAccess.Read)
                AlertSkinPreview.Image = Image.FromStream(FStream)
            End Using
            AlertSkinPreviewLabel.Visible = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AlertSkin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlertSkin.Click

    End Sub

    Private Sub PictureBox7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox7.Click
        AlertSkinDownload_Click(sender, e)
    End Sub

    Private Sub AlertSkinDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AlertSkinDownload.Click
        Helpers.OpenURL("http://www.addon-site.example/skins/")
    End Sub


    ''' <summary>
    ''' Deletion is deferred: the skin name is queued in CurrentUser.Settings.DeleteSkin, and here
    ''' it is only removed from the list. The skin named "Default" and the checked skin are refused,
    ''' so neither is ever queued from here.
    ''' </summary>
    Private Sub mnuDeleteAlertSkin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAlertSkin.Click
        If AlertSkin.SelectedItems.Count < 1 Then Exit Sub
        Dim skinItem As ListViewItem = AlertSkin.SelectedItems(0)
        If skinItem.Text = "Default" Then
            MsgBox("You cannot delete the default skin.", MsgBoxStyle.Information)
            Exit Sub
        ElseIf skinItem.Checked Then
            MsgBox("You cannot delete the current skin.", MsgBoxStyle.Information)
            Exit Sub
        ElseIf MsgBox("Are you sure you want to delete this alert skin?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            MsgBox("The alert skin will be deleted next time you restart Messenger.", MsgBoxStyle.Information)
            CurrentUser.Settings.DeleteSkin.Add(skinItem.Text)
            AlertSkin.Items.Remove(skinItem)
        End If
    End Sub

    ''' <summary>
    ''' Turning Facebook on also turns ShowMDBar on. The LoadingSettings guard skips this while the
    ''' form fills its controls from saved settings, so those values are shown unchanged.
    ''' </summary>
    Private Sub EnableFacebook_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableFacebook.CheckedChanged
        If LoadingSettings Then Exit Sub
        If ShowMDBar.Checked = False And EnableFacebook.Checked = True Then ShowMDBar.Checked = True
    End Sub
#End Region

    ''' <summary>
    ''' Inspects each window message before the base handler runs. When the message and its WParam
    ''' match the tested values, Apply is enabled; the message itself is still passed on unchanged.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = &H210 AndAlso (m.WParam = &H201 Or m.WParam = &H204) Then btnApply.Enabled = True
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Opens the purchase page through Helpers.OpenBuyUrl.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Helpers.OpenBuyUrl()
    End Sub

End Class

''' <summary>
''' Shared helpers for the program's registry values. Writes create the key under HKEY_CURRENT_USER
''' if it is missing. Per-account values live in a subkey named by CurrentUser.Email.
''' </summary>
Public Class RegistrySettings

  'constants for the HKEY_CURRENT_USER registry key
  Private Const REG_SZ As Short = 1 'string type
  Private Const ERROR_SUCCESS As Short = 0
  Private Const REG_DWORD As Short = 4
  Private Const HKEY_CURRENT_USER = &H80000001
  Private Const HKEY_LOCAL_MACHINE = &H80000002


  'API functions to call
  Private Declare Function RegCloseKey Lib "advapi32.dll" _
   (ByVal lngRootKey As Integer) As Integer


  Private Declare Function RegOpenKey Lib "advapi32.dll" _
   Alias "RegOpenKeyA" ( _
   ByVal lngRootKey As Integer, _
   ByVal lpSubKey As String, _
   ByRef phkResult As Integer) As Integer

  Private Declare Function RegSetValue Lib "advapi32.dll" _
   Alias "RegSetValueA" ( _
   ByVal hKey As Integer, _
   ByVal lpSubKey As String, _
   ByVal dwType As Integer, _
   ByVal lpData As String, _
   ByVal cbData As Integer) As Integer

  Private Declare Function RegDeleteKey Lib "advapi32.dll" _
   Alias "RegDeleteKeyA" ( _
   ByVal hKey As Integer, _
   ByVal lpSubKey As String) As Integer

  Private Declare Function RegQueryValueEx Lib "advapi32.dll" _
   Alias "RegQueryValueExA" ( _
   ByVal hKey As Integer, ByVal lpValueName As String, _
   ByVal lpReserved As Integer, ByRef lpType As Integer, _
   ByRef lpData As Long, ByRef lpcbData As Integer) As Integer

  Private Declare Function RegCreateKey Lib "advapi32.dll" _
   Alias "RegCreateKeyA" (ByVal hKey As Integer, _
   ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer

  Private Declare Function RegSetValueEx Lib "advapi32.dll" _
   Alias "RegSetValueExA" (ByVal hKey As Integer, _
   ByVal lpValueName As String, ByVal Reserved As Integer, _
   ByVal dwType As Integer, ByRef lpData As Long, _
   ByVal cbData As Integer) As Integer

  Private Declare Function RegOpenKeyEx Lib "advapi32.dll" _
    Alias "RegOpenKeyExA" ( _
    ByVal hKey As Integer, _
    ByVal lpSubKey As String, _
    ByVal ulOptions As Integer, _
    ByVal samDesired As Integer, _
    ByRef phkResult As Integer) As Integer


  ''' <summary>
  ''' CreateSubKey followed by Close makes sure the key exists before it is opened writable. Any
  ''' registry failure is swallowed, so a failed save gives no sign to the caller.
  ''' </summary>
  Public Shared Sub SaveDWORD(ByVal strValueName As String, ByRef lData As Integer)
    Try
      Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Jon Example\MessengerDiscovery 2").Close()
      Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Jon Example\MessengerDiscovery 2", True)
      MyKey.SetValue(strValueName, lData)
      MyKey.Close()
    Catch exp As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Reads from HKEY_LOCAL_MACHINE, not from the current user's key. Returns True only when
  ''' Sponsored is numeric and equals 1; a missing key or value gives False.
  ''' </summary>
  Public Shared Function Sponsored() As Boolean
    Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
    MyKey = MyKey.OpenSubKey("Software\Jon Example\MessengerDiscovery 2")
    If MyKey Is Nothing Then Return False
    If IsNumeric(MyKey.GetValue("Sponsored")) = True Then
      If MyKey.GetValue("Sponsored") = 1 Then Return True
    End If
    Return False
  End Function

  '''<summary>reads a dword</summary>
  Public Shared Function GetDWORD(ByVal strValueName As String) As Integer
    ' Returns 0 for a missing key, a missing value and a non-numeric value alike, so a caller
    ' cannot tell these apart from a stored 0.
    Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
    MyKey = MyKey.OpenSubKey("Software\Jon Example\MessengerDiscovery 2")
    If MyKey Is Nothing Then Return 0
    Dim value As Object = MyKey.GetValue(strValueName)
    MyKey.Close()
    If IsNumeric(value) = True Then
      Return CInt(value)
    End If
    Return 0
  End Function


  '''<summary>Saves a string to the registry</summary>
  Public Shared Sub SaveString(ByVal strSettingName As String, ByVal value As String, Optional ByVal PerAccount As Boolean = False)
    Try
      ' With no signed-in email, a per-account value falls back to the shared key instead of a
      ' subkey with an empty name.
      If PerAccount AndAlso String.IsNullOrEmpty(CurrentUser.Email) Then
        PerAccount = False
      End If
      If Not PerAccount Then
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Jon Example\MessengerDiscovery 2").Close()
        Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Jon Example\MessengerDiscovery 2", True)
        MyKey.SetValue(strSettingName, value)
        MyKey.Close()
      Else
        ' Adds/gets to and from a section for a user account.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Jon Example\MessengerDiscovery 2\" & CurrentUser.Email).Close()
        Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Jon Example\MessengerDiscovery 2\" & CurrentUser.Email, True)
        MyKey.SetValue(strSettingName, value)
        MyKey.Close()
      End If
    Catch exp As Exception
    End Try
  End Sub

#Region " Retrieve WLM Colour "

  ''' <summary>
  ''' Reads the main window colour stored for the account. The default set on the next line is what
  ''' is returned whenever no usable stored value is found.
  ''' </summary>
  Public Shared Function GetWLMColour(ByVal email As String) As System.Drawing.Color
    Dim Colour As Long = &HFFDEB13A, MyKey As Microsoft.Win32.RegistryKey
    GetWLMColour = System.Drawing.ColorTranslator.FromHtml("#3AB1DE") 'MD default color
    ' A Nothing email, or a missing account key below, ends the function with that default.
    If email Is Nothing Then Exit Function
    ' The per-account subkey name comes from Helpers.getUserId(email); when that key is missing
    ' the default colour stands.
    MyKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\MSNMessenger\PerPassportSettings\" & Helpers.getUserId(email), True)
    If MyKey Is Nothing Then Exit Function

    If Not (MyKey.GetValue("MainWndLastColor") Is Nothing) Then _
            Colour = CLng(MyKey.GetValue("MainWndLastColor"))

    MyKey.Close()

    If Colour < 0 Then Colour += 16777216
    Dim hexColour As String = Convert.ToString(Colour, 16)
    ' Pads the text to six digits so the byte-pair swap below can take positions 0, 2 and 4. For
    ' example, a stored &HFF becomes "0000ff", which then gives "#ff0000".
    While hexColour.Length < 6 : hexColour = "0" & hexColour : End While
    ' Both of these stored values are replaced with the default colour's digits, giving the same
    ' "#3AB1DE" as a missing value.
    If hexColour = "fffffe" Or hexColour = "fffffd" Then hexColour = "DEB13A"
    ' Example: the default &HFFDEB13A is negative as a 32-bit value. Adding 16777216 gives
    ' &HDEB13A, so hexColour is "deb13a", and swapping the byte pairs gives "#3ab1de". The stored
    ' value keeps blue in the high byte and red in the low byte, so the pairs are reversed to
    ' build an HTML colour.
    GetWLMColour = System.Drawing.ColorTranslator.FromHtml("#" & hexColour.Substring(4, 2) & hexColour.Substring(2, 2) & hexColour.Substring(0, 2))
  End Function
    Public Shared Function GetWLMColourIgnore(ByVal email As String) As System.Drawing.Color
        ' The same colour, with the same default, as GetWLMColour.
        Return GetWLMColour(email)
    End Function

  ''' <summary>
  ''' The oMain argument is not used; the colour is always the one for CurrentUser.Email.
  ''' </summary>
  Public Shared Function GetWLMColour(ByVal oMain As MDMain) As System.Drawing.Color
    Return GetWLMColour(CurrentUser.Email)
  End Function

#End Region

#Region " String Load Functions "

  '''<summary>loads a string from the current user's section in the registry</summary>
  Public Shared Function GetString( _
    ByVal strKey As String, _
    ByVal blDeleteAfterUse As Boolean, _
    ByVal PerAccount As Boolean) As String
    ' Returns Nothing when the key or the value is missing. GetValue on a missing key throws into
    ' the empty Catch, and a missing value converts to Nothing.
    GetString = Nothing
    Try
      ' Uses the same fallback as SaveString: with no signed-in email, a per-account read goes to
      ' the shared key.
      If PerAccount And String.IsNullOrEmpty(CurrentUser.Email) Then
        PerAccount = False
      End If
      ' Get the key and section
      Dim MyKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser
      Dim MyKey2 As Microsoft.Win32.RegistryKey
      If PerAccount Then
        MyKey2 = MyKey.OpenSubKey("Software\Jon Example\MessengerDiscovery 2\" & CurrentUser.Email, True)
      Else
        MyKey2 = MyKey.OpenSubKey("Software\Jon Example\MessengerDiscovery 2", True)
      End If
      GetString = CStr(MyKey2.GetValue(strKey))
      ' With blDeleteAfterUse set, the value is read once and then removed, so a second call
      ' returns Nothing. Passing False to DeleteValue keeps a missing value from throwing.
      If blDeleteAfterUse Then
        MyKey2.DeleteValue(strKey, False)
      End If
      MyKey2.Close()
      MyKey.Close()
    Catch ex As Exception
        End Try
  End Function

#End Region

End Class
