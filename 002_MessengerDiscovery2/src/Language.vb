''' <summary>
''' Looks up the user-interface text for the chosen language from an INI file, using the Windows
''' GetPrivateProfileStringW call. Each section wrapper, such as Menu or Alerts, passes its own
''' section name and a fallback text to INIRead, which reads from the shared strLanguageFilePath.
''' Refreshlanguage must set that path before any lookup can work, so the module constructor calls
''' it once. Refreshlanguage falls back to English, relabels the main window's menus, asks the open
''' child windows to refresh, and publishes the path to the core library.
''' </summary>
Public Module Language
    Public strLanguage As String
    Public strLanguageFilePath As String
    ''' <summary>
    ''' Language files whose Info/CurrentVersion is below this number are rejected by
    ''' Refreshlanguage in favour of English.
    ''' </summary>
    Public Const CurrentVersion As Integer = 2
    ''' <summary>
    ''' A module's Sub New runs once before the module is first used, so strLanguageFilePath is set
    ''' before any INIRead call.
    ''' </summary>
    Sub New()
        Refreshlanguage()
    End Sub
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The dialog title is fixed, and the text comes from the ErrorMessages section, or from
    ''' strDefault if the key is absent.
    ''' </summary>
    Public Sub ShowError(ByVal strName As String, ByVal strDefault As String)
        MessageBox.Show(INIRead("ErrorMessages", strName, strDefault), "MessengerDiscovery", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub
    ''' <summary>
    ''' This overload lets the caller pick the buttons and icon, and returns the user's choice.
    ''' </summary>
    Public Function ShowError(ByVal strName As String, ByVal strDefault As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Return MessageBox.Show(INIRead("ErrorMessages", strName, strDefault), "MessengerDiscovery", buttons, icon)
    End Function
    Public Function ErrorMessage(ByVal strName As String, ByVal strDefault As String) As String
        ' An INI value is a single line, so a literal backslash-n in the file is turned into a
        ' real line break.
        Return INIRead("ErrorMessages", strName, strDefault).Replace("\n", vbNewLine)
    End Function
    Public Function Alerts(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Alerts", strName, strDefault)
    End Function
    Public Function Facebook(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Facebook", strName, strDefault)
    End Function
    Public Function Info(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Info", strName, strDefault)
    End Function
    Public Function ChooseDialog(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("ChooseDialog", strName, strDefault)
    End Function
    Public Function Menu(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Menu", strName, strDefault)
    End Function
    Public Function Commands(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Commands", strName, strDefault)
    End Function
    Public Function Messages(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Messages", strName, strDefault)
    End Function
    Public Function Update(ByVal strName As String, ByVal strDefault As String) As String
        Return INIRead("Update", strName, strDefault)
    End Function
    Public Sub Refreshlanguage()
        Try
            strLanguage = MessengerDiscovery2Core.Settings.values.Language
            ' With =, a string compared to Nothing also matches an empty string, so this branch
            ' covers both cases and the language is saved back as English.
            If strLanguage = Nothing Then
                strLanguage = "English"
                MessengerDiscovery2Core.Settings.values.Language = "English"
            End If
            If strLanguage.Length = 0 Then
                strLanguage = "English"
                MessengerDiscovery2Core.Settings.values.Language = "English"
            End If
            ' A missing file also ends up here: the API returns the default "0", which makes the
            ' version 0, below CurrentVersion. The saved setting is left unchanged in this branch.
            If LanguageFileVersion(strLanguage) < CurrentVersion Then
                strLanguage = "English"
            End If
            strLanguageFilePath = MDMain.DataPath + "\Languages\" + strLanguage + ".ini"
            ' This path check comes after the version check, so it only tests the file chosen so
            ' far.
            If System.IO.File.Exists(strLanguageFilePath) = False Then
                strLanguageFilePath = MDMain.DataPath + "\Languages\English.ini"
                MessengerDiscovery2Core.Settings.values.Language = "English"
            End If

            ' The menus are relabelled only if the main window exists. Each item's current text is
            ' the default, so a key missing from the file leaves the label unchanged.
            If MDMain.Instance IsNot Nothing Then
                MDMain.Instance.ContactsToolStripMenuItem1.Text = Menu("Contacts", MDMain.Instance.ContactsToolStripMenuItem1.Text)
                MDMain.Instance.ToolStripMenuItem1.Text = Menu("WCRecorder", MDMain.Instance.ToolStripMenuItem1.Text)
                MDMain.Instance.SettingsToolStripMenuItem2.Text = Menu("Settings", MDMain.Instance.SettingsToolStripMenuItem2.Text)
                MDMain.Instance.Menu_EventLog.Text = Menu("EventLog", MDMain.Instance.Menu_EventLog.Text)
                MDMain.Instance.AboutToolStripMenuItem.Text = Menu("About", MDMain.Instance.AboutToolStripMenuItem.Text)
                MDMain.Instance.MessengerDiscoveryTodayToolStripMenuItem.Text = Menu("Today", MDMain.Instance.MessengerDiscoveryTodayToolStripMenuItem.Text)
                MDMain.Instance.HomeToolStripMenuItem.Text = Menu("Home", MDMain.Instance.HomeToolStripMenuItem.Text)
                MDMain.Instance.GeneralSettingsToolStripMenuItem.Text = Menu("GeneralSettings", MDMain.Instance.GeneralSettingsToolStripMenuItem.Text)
                MDMain.Instance.AccountSettingsToolStripMenuItem.Text = Menu("AccountSettings", MDMain.Instance.AccountSettingsToolStripMenuItem.Text)
                ' These items were set just above, and this lookup uses that result as its
                ' default, so a missing key here keeps the earlier text.
                MDMain.Instance.MessengerDiscoveryTodayToolStripMenuItem.Text = Menu("MessengerDiscoveryToday", MDMain.Instance.MessengerDiscoveryTodayToolStripMenuItem.Text)
                MDMain.Instance.HomeToolStripMenuItem.Text = Menu("MessengerDiscoveryHome", MDMain.Instance.HomeToolStripMenuItem.Text)
                MDMain.Instance.MessenegrDiscoveryTodayToolStripMenuItem.Text = Menu("Today", MDMain.Instance.MessenegrDiscoveryTodayToolStripMenuItem.Text)
                MDMain.Instance.MessengerDiscoveryHomeToolStripMenuItem.Text = Menu("Homepage", MDMain.Instance.MessengerDiscoveryHomeToolStripMenuItem.Text)
                MDMain.Instance.MessengerDisToolStripMenuItem.Text = Menu("Forums", MDMain.Instance.MessengerDisToolStripMenuItem.Text)
            End If

            ' This records the language actually in use, which may be English after a fallback
            ' rather than the name in the settings.
            RegistrySettings.SaveString("Language", strLanguage, False)

            If frmEventLog.Instance IsNot Nothing Then frmEventLog.Instance.RefreshLanguage()
            If MDMain.Instance IsNot Nothing AndAlso MDMain.Instance.CurrentContactsWindow IsNot Nothing AndAlso Not MDMain.Instance.CurrentContactsWindow.IsDisposed Then MDMain.Instance.CurrentContactsWindow.RefreshLanguage()
            If MDMain.Instance IsNot Nothing AndAlso MDMain.Instance.FBWindow IsNot Nothing AndAlso Not MDMain.Instance.FBWindow.IsDisposed Then MDMain.Instance.FBWindow.RefreshLanguage()
            ' Other parts of the program can read the resolved file path from here.
            MessengerDiscovery2Core.SharedValues.LanguageFilePath = strLanguageFilePath
        Catch ex As Exception
            ' Any exception stops the remaining refresh steps and only shows the stack trace.
            MsgBox(ex.StackTrace)
        End Try
    End Sub
    Public Function EventLog(ByVal strEvent As String, ByVal strDefault As String) As String
        Return INIRead("EventLog", strEvent, strDefault)
    End Function
    Public Function Settings(ByVal strString As String, ByVal strDefault As String) As String
        Return INIRead("Settings", strString, strDefault)
    End Function
    Public Function URLCheck(ByVal strString As String, ByVal strDefault As String) As String
        ' As in ErrorMessage, literal backslash-n sequences become line breaks.
        Return Replace(INIRead("URLCheck", strString, strDefault), "\n", vbNewLine)
    End Function
    Public Function Contacts(ByVal strString As String, ByVal strDefault As String) As String
        Return INIRead("Contacts", strString, strDefault)
    End Function
    Public Function WebcamRecorder(ByVal strString As String, ByVal strDefault As String) As String
        Return INIRead("WebcamRecorder", strString, strDefault)
    End Function
    Public Function AutoUnblock(ByVal strString As String, ByVal strDefault As String) As String
        Return INIRead("AutoUnblock", strString, strDefault)
    End Function
    ''' <summary>
    ''' This maps three-letter presence codes to translated status names. Any unrecognised code,
    ''' including an empty one, is shown as Offline.
    ''' </summary>
    Public Function StatusCodeToString(ByVal strStatusCode As String) As String
        Select Case strStatusCode
            Case "NLN"
                Return INIRead("Status", "Available", "Available")
            Case "AWY"
                Return INIRead("Status", "Away", "Away")
            Case "IDL"
                Return INIRead("Status", "Idle", "Idle")
            Case "LUN"
                Return INIRead("Status", "Lunch", "Out to lunch")
            Case "BRB"
                Return INIRead("Status", "BeRightBack", "Be right back")
            Case "BSY"
                Return INIRead("Status", "Busy", "Busy")
            Case "PHN"
                Return INIRead("Status", "InACall", "In a call")
            Case "HDN"
                Return INIRead("Status", "AppearingOffline", "Appearing offline")
            Case Else
                Return INIRead("Status", "Offline", "Offline")
        End Select
    End Function
    ''' <summary>
    ''' The API copies the value, or the default if the key is absent, into a 512-character buffer
    ''' and returns the number of characters written. For example, with the key absent and the
    ''' default "Busy", it returns 4, and Substring(0, 4) gives "Busy". Longer values are cut to fit
    ''' the buffer.
    ''' </summary>
    Public Function INIRead(ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String) As String
        Dim result As String
        Dim Size As Integer
        Dim Value As String = Space(512)
        Size = GetPrivateProfileString(SectionName, KeyName, DefaultValue, Value, Value.Length, strLanguageFilePath)
        If Size > 0 Then
            result = Value.Substring(0, Size)
        Else
            result = DefaultValue
        End If
        Return result
    End Function
    Public Function LanguageFileVersion(ByVal LanguageName As String) As Integer
        Dim retVal As String = Space(512)
        Dim s As Integer
        ' The path is built from the name passed in, not from strLanguageFilePath, so a candidate
        ' language can be checked before it is adopted.
        s = GetPrivateProfileString("Info", "CurrentVersion", "0", retVal, retVal.Length, MDMain.DataPath + "\Languages\" + LanguageName + ".ini")
        If s > 0 Then
            retVal = retVal.Substring(0, s)
            ' A non-numeric version string falls through to 0. Int drops any fraction, so "2.7"
            ' gives 2.
            If IsNumeric(retVal) Then
                Return Int(retVal)
            End If
        End If
        Return 0
    End Function
End Module
