' Loads, holds and saves one user's settings as an XML file under the roaming application-data
' folder, in a subfolder named after that user's ID. Load must run first: it builds the save path,
' reads the file into the shared CurrentUserSettings instance exposed by Values, carries out
' pending skin-folder deletions and then loads contacts. Save writes contacts first and then
' serializes Values back to the same path. CurrentUserSettings is the serialized shape: its public
' fields become XML elements, and its initializer defaults apply to any element missing from the
' file.
Imports System.Xml.Serialization
Public Class UserSettings
    Friend Shared Sub Load(ByVal email As String)
        _userID = Helpers.getUserId(email).ToString()
        _values = New CurrentUserSettings
        ' The path has to exist before LoadFromFile reads it. For example, a user ID of 42 gives
        ' AppData\MessengerDiscovery 2\42\Settings.xml.
        CreateSavePath()
        LoadFromFile(Path)
        ' Alert skins queued for deletion in the settings window go at this next start.
        For Each skin As String In _values.DeleteSkin
            ' The skin name is appended directly to AlertSkinsPath, so that path must end with a
            ' separator. Deletion is recursive.
            If IO.Directory.Exists(MDMain.Instance.Alerts.AlertSkinsPath & skin) Then IO.Directory.Delete(MDMain.Instance.Alerts.AlertSkinsPath & skin, True)
        Next
        ' Clearing the list means the next Save does not write the same deletions back to the
        ' file.
        _values.DeleteSkin.Clear()
        ContactHandler.Load()
    End Sub
    Public Shared Sub Save()
        ContactHandler.Save()
        ' If Load has not run, _path is empty and SaveToFile does nothing.
        SaveToFile(_path)
    End Sub
    ''' <summary>
    ''' Returns current user settings instance
    ''' </summary>
    Public Shared ReadOnly Property Values() As CurrentUserSettings
        Get
            Return _values
        End Get
    End Property
    ''' <summary>
    ''' Returns user save path
    ''' </summary>
    Public Shared ReadOnly Property Path() As String
        Get
            Return _path
        End Get
    End Property
    ''' <summary>
    ''' Serialize and save current user settings to file path
    ''' </summary>
    ''' <param name="strPath">File Path</param>
    Public Shared Sub SaveToFile(ByVal strPath As String)
        ' The guard checks the shared _path rather than strPath, so any save is skipped until a
        ' path has been built. Every failure, such as a locked file or a serialization error, is
        ' ignored silently.
        If String.IsNullOrEmpty(_path) Then Exit Sub
        Try
            Dim fWriter As System.IO.StreamWriter
            Dim x As New XmlSerializer(GetType(CurrentUserSettings))
            fWriter = New System.IO.StreamWriter(strPath)
            x.Serialize(fWriter, Values)
            fWriter.Close()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Deserialize and load current user settings from file path
    ''' </summary>
    ''' <param name="strPath">File path.</param>
    Public Shared Sub LoadFromFile(ByVal strPath As String)
        ' If the file is missing or cannot be deserialized, _values keeps whatever it held before,
        ' which is the fresh instance when called from Load.
        If System.IO.File.Exists(strPath) Then
            Dim fReader As System.IO.StreamReader = Nothing
            Try
                Dim x As New XmlSerializer(GetType(CurrentUserSettings))
                fReader = New System.IO.StreamReader(strPath)
                _values = x.Deserialize(fReader)
            Catch
            End Try
            If Not fReader Is Nothing Then fReader.Close()
        End If
        ' Afterwards Values is never Nothing, so callers can read its fields without a check.
        If Values Is Nothing Then
            _values = New CurrentUserSettings()
        End If
    End Sub
    Private Shared Sub CreateSavePath()
        _path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MessengerDiscovery 2\" & _userID & "\"
        ' _path ends with a separator here, so fi.Directory is that folder itself. A failed create
        ' is ignored, and a later save then fails quietly.
        Dim fi As New System.IO.FileInfo(_path)
        If Not fi.Directory.Exists Then
            Try
                System.IO.Directory.CreateDirectory(_path)
            Catch
            End Try
        End If
        _path &= "Settings.xml"
    End Sub
    Private Shared _path As String
    Private Shared _userID As String
    Private Shared _values As New CurrentUserSettings
End Class
<Serializable()> Public Class CurrentUserSettings
    Public PinnedContactList As New List(Of String)
    Public AlertSkin As String = "Default"
    Public CommandPrefix As String = "!"
    Public ChatName As String
    Public UseGoogle As Boolean
    Public PhishingProtection As Boolean = True
    Public RemoveTypingMessage As Boolean
    Public NoIdle As Boolean
    Public EmoticonProtection As Boolean
    Public SignInOffline As Integer
    Public ShowContactBy As Integer
    Public AlertShowContactBy As Integer
    Public AlertPosition As Integer
    Public FBSounds As Integer = 0
    Public AlertDuration As Integer = 15
    Public FBContactRefresh As Integer = 50
    Public FacebookHeight As Integer = 150
    Public IntTest As Integer
    Public Alert_StatusChange As Boolean
    Public Alert_SignIn As Boolean
    Public Alert_SignOut As Boolean
    Public Alert_ConversationOpen As Boolean
    Public Alert_ConversationClosed As Boolean
    Public Alert_ConversationOpenOffline As Boolean
    Public Alert_ContactNickName As Boolean
    Public Alert_ContactPSM As Boolean
    Public Alert_ContactMusic As Boolean
    Public Alert_OpenIM As Boolean
    Public ShowAsMobile As Boolean
    Public FBAlert_SignIn As Boolean = True
    Public FBAlert_SignOut As Boolean = False
    Public FBAlert_MessageReceived As Boolean = True
    Public FacebookSyncProfilePic As Boolean = False
    Public FacebookSyncStatus As Boolean = False
    Public NoAlertAway As Boolean
    Public NoAlertBusy As Boolean
    Public NoAlertAppearOffline As Boolean
    Public EventLogOnTop As Boolean
    Public OnlyPinOnline As Boolean
    Public MessageFlood As Boolean
    Public RightAlignMessages As Boolean
    Public CapitalizeFirstLetter As Boolean
    Public MessageTrim As Boolean
    Public RemoveReceiveFormat As Boolean
    Public RAContactMessages As Boolean
    Public FlashScroll As Boolean
    Public NoRecordMessage As Boolean
    Public SignOutClear As Boolean
    Public AlertSound As Boolean = True
    Public MDToday As Boolean = True
    Public AutoUnblock As Boolean = True
    Public AlertBlocked As Boolean = True
    Public AutoFBLogin As Boolean = True
    Public EnableFacebook As Boolean = True
    Public FacebookEmoticons As Boolean = True
    Public AlertStyle As Integer
    Public FacebookChatWindowSize As Size
    Public EventLogFile As Boolean
    Public AlertFilter As New List(Of String)
    Public AutoUnblockList As New List(Of String)
    Public DeleteSkin As New List(Of String)
    Public Contacts As New List(Of Contact)
    Public FontName As String
    Public FontColor As String
    Public FontEffect As String
    Public ClientCaption As String
    ''' <summary>
    ''' Because of XmlIgnore, only ClientCaption is written to the file. Reading and writing this
    ''' property go through the Helpers conversions applied to that field.
    ''' </summary>
    <XmlIgnore()> Protected Friend Property FBPassword As String
        Get
            Return Helpers.Base64Decode(ClientCaption)
        End Get
        Set(ByVal value As String)
            ClientCaption = Helpers.Base64Encode(value)
        End Set
    End Property
    Public sFBPassword As String = "YOUR_SECRET_HERE"
    Public FBEmail As String = ""
    Public Polygamy As Boolean
    Public DisableDoubleClickGroup As Boolean
    Public RecvBringToFront As Boolean
    Public NoBlink As Boolean
    Public UnlimitedFileTransfer As Boolean
    Public DisablePhotoshare As Boolean
    Public UnlimitedNudges As Boolean
    Public NoNudgeShake As Boolean
    Public ShowRecentFN As Boolean
    Public RemoveAdvertisingContactList As Boolean
    Public CLCaption As String
    Public FriendlyNameEncodedCache As String
    Public EventLogFilePath As String
    Public WCRecordPath As String
    Public ContactTileDirectory As String
    Public LastNN6, LastNN5, LastNN4, LastNN3, LastNN2, LastNN As String
    Public Sub AddContactAlertFilter(ByVal strEmail As String)
        Try
            If strEmail Is Nothing Then Exit Sub
            If strEmail.Length <= 0 Then Exit Sub
            For Each filter As String In AlertFilter
                If filter.Length > 0 Then
                    If filter = strEmail Then
                        Exit Sub
                    End If
                End If
            Next
            AlertFilter.Add(strEmail)
        Catch ex As Exception
            ' Errors are shown to the user instead of being passed to the caller.
            MsgBox("AddContactAlertFilter error:" & vbCrLf & ex.Message)
        End Try
    End Sub
    Public Sub New()
        ' Every construction repoints CurrentUser.Settings, including the shared field
        ' initializer, the instance created in Load and the one XmlSerializer creates while
        ' deserializing. It therefore ends up referring to the most recently built instance.
        CurrentUser.Settings = Me
    End Sub
End Class
