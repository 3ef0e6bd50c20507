Imports System.Xml.Serialization

''' <summary>
''' One messenger contact as the events see it. The user's settings keep the list of these, so the
''' public members are written to the settings file, except those marked XmlIgnore.
''' </summary>
Public Class Contact
    ''' <summary>
    ''' Status codes become these values only through CodeToStatus; any code it does not list, and
    ''' Nothing, becomes Offline.
    ''' </summary>
    Public Enum Statuses
        Offline
        Online
        Busy
        Away
        Idle
        BeRightBack
        OnThePhone
        OutToLunch
        AppearOffline
    End Enum

    Public Email As String
    Public PersonalMessage As String
    Public PreviousPersonalMessage As String
    Public NetworkID As Long
    Public ClientID As Long
    Public MachineGUID As String
    Public DisplayPictureFileName As String
    Public FontName As String
    Public FontColor As String
    Public FontEffect As String
    Public FontPitch As String = "22"
    Public FontRightAlign As Boolean
    Public CurrentMedia As String = ""
    Public CurrentMediaPlayer As String
    Public CurrentMediaFormat As String
    Public CurrentMediaSong As String
    Public CurrentMediaArtist As String
    Public CurrentMediaAlbum As String
    Public SentMessageCount As Integer
    Public ReceivedMessageCount As Integer
    ' -1, -1: no place saved yet (PinnedContacts.Load then picks one).
    Public PinX As Integer = -1
    Public PinY As Integer = -1
    Public Skin As String = "Default"
    ''' <summary>
    ''' MDMain's auto-unblock timer reads this and unblocks the contact once it is not later than
    ''' Now. Left unset, it holds Date's default, the earliest date, so it has always passed.
    ''' </summary>
    Public UnblockDateTime As Date
    ''' <summary>
    ''' Neither previous value is written to the settings file, so after a reload each stays Nothing
    ''' until the next change.
    ''' </summary>
    <XmlIgnore()> Public PreviousFriendlyName As String
    <XmlIgnore()> Public PreviousStatusCode As String

    Private _friendlyNameEncoded As String
    Private _statusCode As String

    ''' <summary>Setting it keeps the name it replaces in PreviousFriendlyName.</summary>
    Public Property FriendlyNameEncoded() As String
        Get
            Return _friendlyNameEncoded
        End Get
        Set(ByVal value As String)
            ' The old name is kept in decoded form. It is read through FullFriendlyName before the
            ' new encoded value replaces the field.
            PreviousFriendlyName = FullFriendlyName
            _friendlyNameEncoded = value
        End Set
    End Property

    <XmlIgnore()> Public ReadOnly Property FullFriendlyName() As String
        Get
            Return Helpers.URLDecode(_friendlyNameEncoded)
        End Get
    End Property

    ''' <summary>The name without its formatting codes, for showing.</summary>
    <XmlIgnore()> Public ReadOnly Property DisplayFriendlyName() As String
        Get
            ' Built on FullFriendlyName, so the codes are stripped from the decoded text.
            Return Helpers.RemoveBBCode(FullFriendlyName)
        End Get
    End Property

    ''' <summary>Setting it keeps the code it replaces in PreviousStatusCode. Nothing is offline.</summary>
    <XmlIgnore()> Public Property StatusCode() As String
        Get
            Return _statusCode
        End Get
        Set(ByVal value As String)
            ' The old code is copied before the field changes. Setting "NLN" and then "NLN" again
            ' leaves PreviousStatusCode equal to the current "NLN".
            PreviousStatusCode = _statusCode
            _statusCode = value
        End Set
    End Property

    ''' <summary>
    ''' Matching is exact and case-sensitive, so "nln", Nothing and any unlisted code all fall to
    ''' Offline.
    ''' </summary>
    Public Shared Function CodeToStatus(ByVal strCode As String) As Statuses
        Select Case strCode
            Case "NLN" : Return Statuses.Online
            Case "BSY" : Return Statuses.Busy
            Case "AWY" : Return Statuses.Away
            Case "IDL" : Return Statuses.Idle
            Case "BRB" : Return Statuses.BeRightBack
            Case "PHN" : Return Statuses.OnThePhone
            Case "LUN" : Return Statuses.OutToLunch
            Case "HDN" : Return Statuses.AppearOffline
            Case Else : Return Statuses.Offline
        End Select
    End Function

    <XmlIgnore()> Public ReadOnly Property Status() As Statuses
        Get
            Return CodeToStatus(_statusCode)
        End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property PreviousStatus() As Statuses
        Get
            Return CodeToStatus(PreviousStatusCode)
        End Get
    End Property

    ''' <summary>The status as the newer messenger groups it: online, away, busy or offline.</summary>
    <XmlIgnore()> Public ReadOnly Property Status2009() As Statuses
        Get
            ' Folds the nine statuses into four. "LUN" gives OutToLunch, which lands in Away;
            ' "HDN" gives AppearOffline, which falls to Offline with the rest.
            Select Case Status
                Case Statuses.Away, Statuses.Idle, Statuses.BeRightBack, Statuses.OutToLunch : Return Statuses.Away
                Case Statuses.Busy, Statuses.OnThePhone : Return Statuses.Busy
                Case Statuses.Online : Return Statuses.Online
                Case Else : Return Statuses.Offline
            End Select
        End Get
    End Property

    ''' <summary>Index into MDMain.lstStatusIcons: 0 available, 1 offline or other, 2 away.</summary>
    <XmlIgnore()> Public ReadOnly Property StatusAsImageIndex() As Integer
        Get
            ' Built on Status2009, so Busy and OnThePhone also take index 1, the same as offline.
            Select Case Status2009
                Case Statuses.Online : Return 0
                Case Statuses.Away : Return 2
                Case Else : Return 1
            End Select
        End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property Blocked() As Boolean
        Get
            Return WLMAPI.IsBlocked(Email)
        End Get
    End Property

    ''' <summary>The cached picture file named by the contact's display picture object.</summary>
    <XmlIgnore()> Public ReadOnly Property DisplayPicturePath() As String
        Get
            ' Returns Nothing, rather than a bare folder path, when no picture name is known or
            ' the tile folder is unknown. Callers test for Nothing before touching the file.
            If String.IsNullOrEmpty(DisplayPictureFileName) OrElse WLMAPI.ContactTileDirectory Is Nothing Then Return Nothing
            Return IO.Path.Combine(WLMAPI.ContactTileDirectory, DisplayPictureFileName)
        End Get
    End Property

    Public Sub ShowAlert(ByVal strEvent As String)
        MDMain.Instance.Alerts.ShowAlert(Me, strEvent)
    End Sub

    Public Sub LogEvent(ByVal strEvent As String, ByVal Icon As frmEventLog.MD_EVENTLOG_ICON)
        EventLog.Log(Me, strEvent, Icon)
    End Sub

    Public Sub OpenIMWindow()
        WLMAPI.OpenIMWindow(Email)
    End Sub

    Public Sub DrawDisplayPicture(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        ' Any failure to read or draw the picture, such as a missing or bad file, ends at the
        ' white fill below, so the area is always painted. The Using block disposes the image,
        ' which releases the file.
        Try
            If DisplayPicturePath IsNot Nothing AndAlso IO.File.Exists(DisplayPicturePath) Then
                Using dp As Image = Image.FromFile(DisplayPicturePath)
                    g.DrawImage(dp, x, y, width, height)
                End Using
                Exit Sub
            End If
        Catch
        End Try
        g.FillRectangle(Brushes.White, x, y, width, height)
    End Sub

    Public Sub DrawDisplayPictureFrame(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Dim frame As Image
        ' The frame follows Status2009, so four frames cover all nine statuses.
        Select Case Status2009
            Case Statuses.Online : frame = Resources.AwailableDPFrame
            Case Statuses.Away : frame = Resources.AwayDPFrame
            Case Statuses.Busy : frame = Resources.BusyDPFrame
            Case Else : frame = Resources.OfflineDPFrame
        End Select
        g.DrawImage(frame, x, y, width, height)
    End Sub

    ''' <summary>The Copy methods put the value on the clipboard and make it the user's own.</summary>
    Public Sub CopyDisplayPicture()
        ' Leaves the clipboard and the user's picture untouched when the file is gone. Otherwise
        ' the image is opened only long enough to put it on the clipboard, and then the user's
        ' picture is set from the same cached path.
        If DisplayPicturePath Is Nothing OrElse Not IO.File.Exists(DisplayPicturePath) Then Exit Sub
        Using dp As Image = Image.FromFile(DisplayPicturePath)
            Clipboard.SetImage(dp)
        End Using
        WLMAPI.ChangeDisplayPicture(DisplayPicturePath)
    End Sub

    Public Sub CopyFriendlyName()
        ' An empty name changes nothing, so the user is never given an empty name here.
        If String.IsNullOrEmpty(FullFriendlyName) Then Exit Sub
        Clipboard.SetText(FullFriendlyName)
        WLMAPI.ChangeFriendlyName(FullFriendlyName)
    End Sub

    Public Sub CopyPersonalMessage()
        ' Unlike the name, an empty or missing message still goes to ChangePSM as "", which sets
        ' the user's own message to empty; only the clipboard step is skipped.
        If Not String.IsNullOrEmpty(PersonalMessage) Then Clipboard.SetText(PersonalMessage)
        WLMAPI.ChangePSM(If(PersonalMessage, ""))
    End Sub

    ''' <summary>
    ''' Each step replaces the clipboard in turn. After the last line it holds the name and the
    ''' message on two lines, not the picture.
    ''' </summary>
    Public Sub CopyAllProperties()
        CopyFriendlyName()
        CopyPersonalMessage()
        CopyDisplayPicture()
        Clipboard.SetText(FullFriendlyName & vbNewLine & PersonalMessage)
    End Sub
End Class
