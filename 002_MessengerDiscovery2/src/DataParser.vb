Imports MessengerDiscovery2Core
Imports System.Xml

Public Class DataParser
  ''' <summary>
  ''' The connection this parser serves; it is passed to every MessengerEvents call, receives JOI
  ''' and IRO members, and becomes MainConnection on CHG.
  ''' </summary>
  Public Connection As WLMConnection

  Public Enum ContentType
    TEXT_PLAIN = 1
    CONTROL = 2
    EMOITCON = 3
    DATACAST = 4
    P2P = 5
    PROFILE = 6
    APPLICATION = 7
    SESSIONREQ = 8
    MDENCRYPT = 10
  End Enum

  ''' <summary>
  ''' Address taken from the last outgoing RML entry with list value 2; a later ADL for the same
  ''' address with value 4 raises Event_BlockContact. It is kept across calls.
  ''' </summary>
  Private sTempUnblock As String

  ''' <summary>
  ''' Any exception, such as a missing token, ends handling silently and leaves strData with
  ''' whatever rewrite was already made.
  ''' </summary>
  Public Sub ParseIncomming(ByRef strData As String)
    Try
      Select Case Left(strData, 3)
        Case "PRP"
          Dim strParams() As String = Split(strData, " ")
          ' Only the MFN property is handled: the encoded token is kept and its URL-decoded form
          ' becomes the display name.
          If strParams(2) = "MFN" Then
            CurrentUser.FriendlyNameEncoded = strParams(3)
            CurrentUser.FriendlyName = Helpers.URLDecode(CurrentUser.FriendlyNameEncoded)
            Exit Select
          End If

        Case "USR"
          Dim strParams() As String = Split(strData, " ")
          ' Only for versions 18 and above. The first "USR x OK ... 1 0" sets USROKStart, and the
          ' second turns on AllowEvents. Anything before that is treated as initial state.
          If MDMain.Instance.MSNPVer >= 18 Then

            ' Only a six-token reply with OK in slot 2 and "1", "0" at the end counts.
            If UBound(strParams) = 5 AndAlso strParams(2) = "OK" AndAlso strParams(4) = "1" AndAlso strParams(5) = "0" Then
              If MDMain.Instance.USROKStart = True Then MDMain.Instance.AllowEvents = True
              MDMain.Instance.USROKStart = True
            End If
            Exit Select
          End If

        Case "VER"
          Dim strParams() As String = Split(strData, " ")
          ' The version is the third token with its first four characters dropped, so four letters
          ' followed by 18 give 18. Below 18, events are allowed at once; from 18 up, both flags
          ' reset, so the two USR replies must follow.
          MDMain.Instance.MSNPVer = Int(strParams(2).Substring(4))
          If MDMain.Instance.MSNPVer < 18 Then
            MDMain.Instance.AllowEvents = True
          Else
            MDMain.Instance.USROKStart = False
            MDMain.Instance.AllowEvents = False
          End If
          Exit Select

        Case "ILN"
          Dim strParams() As String = Split(strData, " ")
          ' Initial presence has the status in slot 2, the address in 3, the network in 4, the
          ' encoded name in 5 and the client in 6; it raises only the initialize event.
          Dim c As Contact = ContactHandler.Find(strParams(3), True)
          c.FriendlyNameEncoded = strParams(5)
          c.StatusCode = strParams(2)
          c.NetworkID = CLng(strParams(4))
          c.ClientID = CLng(strParams(6))
          MessengerEvents.Event_ContactInitialize(Connection, c)
          strData = Helpers.ReplaceParams(strParams, c.FriendlyNameEncoded, 5)
          Exit Select

        Case "FLN"
          Dim strParams() As String = Split(strData, " ")
          Dim c As Contact = ContactHandler.Find(Helpers.ParseEmail(strParams(1)), True)
          ' Sign-out is raised only for a contact not already offline, before its StatusCode is
          ' cleared.
          If c.Status <> Contact.Statuses.Offline Then MessengerEvents.Event_ContactSignOut(Connection, c)
          c.StatusCode = Nothing
          Exit Select

        Case "NLN"
          Dim strParams() As String = Split(strData, " ")
          Dim c As Contact = ContactHandler.Find(Helpers.ParseEmail(strParams(2)), True)
          ' Version 18 packs the network and address into slot 2 as "network:address", the name
          ' into slot 3 and the client number before a colon into slot 4; other versions use
          ' separate slots 3, 4 and 5 for network, name and client.
          If MDMain.Instance.MSNPVer = 18 Then
            c.FriendlyNameEncoded = strParams(3)
            ' A malformed number is ignored and the earlier values stay, though ClientID may
            ' already be updated if only the NetworkID parse fails.
            Try
              c.ClientID = CLng(strParams(4).Split(":")(0))
              c.NetworkID = CLng(strParams(2).Split(":")(0))
            Catch ex As Exception
            End Try
          Else
            c.NetworkID = CLng(strParams(3))
            c.ClientID = CLng(strParams(5))
            c.FriendlyNameEncoded = strParams(4)
          End If
          c.StatusCode = strParams(1)

          ' A contact coming from offline raises sign-in only once AllowEvents is on; during login
          ' it is reported as initialization instead. Otherwise status and name changes each raise
          ' their own event, with the name change waiting until a previous name is known.
          If c.PreviousStatus = Contact.Statuses.Offline Then
            If MDMain.Instance.AllowEvents = True Then
              MessengerEvents.Event_ContactSignIn(Connection, c)
            Else
              MessengerEvents.Event_ContactInitialize(Connection, c)
            End If
          Else
            If c.Status <> c.PreviousStatus Then MessengerEvents.Event_ContactPropertyChange(Connection, c, MessengerEvents.ContactProperty.Status)
            If c.PreviousFriendlyName IsNot Nothing AndAlso c.PreviousFriendlyName <> c.FullFriendlyName Then MessengerEvents.Event_ContactPropertyChange(Connection, c, MessengerEvents.ContactProperty.FriendlyName)
          End If

          If MDMain.Instance.MSNPVer = 18 Then
            strData = Helpers.ReplaceParams(strParams, c.FriendlyNameEncoded, 3)
          Else
            strData = Helpers.ReplaceParams(strParams, c.FriendlyNameEncoded, 4)
          End If

          ' The object token is optional; an index past the end leaves MSNObj as Nothing.
          Dim MSNObj As String = Nothing
          Try
            If MDMain.Instance.MSNPVer = 18 Then
              MSNObj = strParams(5)
            Else
              MSNObj = strParams(6)
            End If
          Catch ex As Exception
          End Try
          If MSNObj IsNot Nothing Then
            If MSNObj.Length > 0 Then
              MSNObj = Helpers.URLDecode(MSNObj)
              ' Only an object with Type="3" and SHA1D yields a file name: the text after SHA1D="
              ' (seven characters) up to the next quote, with "/" turned into "2F". For example,
              ' SHA1D="ab/cd=" gives ab2Fcd=.
              If MSNObj.Contains("Type=""3""") Then
                If MSNObj.Contains("SHA1D=""") Then
                  MSNObj = MSNObj.Substring(MSNObj.IndexOf("SHA1D=""") + 7)
                  MSNObj = MSNObj.Substring(0, MSNObj.IndexOf(""""))
                  MSNObj = Replace(MSNObj, "/", "2F")
                  c.DisplayPictureFileName = MSNObj
                End If
              End If
            End If
            Exit Select
          End If

        Case "JOI"
          Dim strParams() As String = Split(strData, " ")
          Connection.strEmail = Helpers.ParseEmail(strParams(1))
          Connection.strFriendlyNameHex = strParams(2)

          Dim c As Contact = ContactHandler.Find(Connection.strEmail, True)
          ' Members holds each contact once, so a repeated join raises no second event.
          If Not Connection.Members.Contains(c) Then
            Connection.Members.Add(c)
            MessengerEvents.Event_ContactJoinConversation(Connection, c)
          End If
          Exit Select

        Case "IRO"
          Dim strParams() As String = Split(strData, " ")
          ' IRO lists a member with the address in slot 4 and the encoded name in slot 5; unlike
          ' JOI, it also updates the contact's name.
          Connection.strEmail = Helpers.ParseEmail(strParams(4))
          Connection.strFriendlyNameHex = strParams(5)

          Dim c As Contact = ContactHandler.Find(Connection.strEmail, True)
          c.FriendlyNameEncoded = Connection.strFriendlyNameHex
          If Not Connection.Members.Contains(c) Then
            Connection.Members.Add(c)
            MessengerEvents.Event_ContactJoinConversation(Connection, c)
          End If
          Exit Select
          '<-2.5.036
        Case "RNG"
          Dim strParams() As String = Split(strData, " ")
          Dim c As Contact = ContactHandler.Find(Helpers.ParseEmail(strParams(5)), True)
          c.FriendlyNameEncoded = strParams(6)
          MDMain.Instance.CacheIP = strParams(2)
          Dim intPort As Integer = 1863
          ' The port must be read before CacheIP is cut at the colon. A non-numeric port shows a
          ' message box, and an address with no colon throws at the cut, so the line passes
          ' unchanged.
          If (Integer.TryParse(MDMain.Instance.CacheIP.Substring(MDMain.Instance.CacheIP.IndexOf(":") + 1), intPort) = False) Then MsgBox("Port is non numeric!")
          MDMain.Instance.CachePort = intPort
          MDMain.Instance.CacheIP = MDMain.Instance.CacheIP.Substring(0, MDMain.Instance.CacheIP.IndexOf(":"))

          strData = Helpers.ReplaceParams(strParams, "127.0.0.1:" & MessengerDiscovery2Core.SharedValues.DiscoveryPort, 2)
          MessengerEvents.Event_ConversationConnectionOpen(Connection, c)

          Exit Select
          '->
        Case "XFR"
          Dim strParams() As String = Split(strData, " ")
          ' Only SB and NS transfers are redirected, as with RNG but using slot 3; other XFR lines
          ' pass unchanged.
          If strParams(2) = "SB" Or strParams(2) = "NS" Then
            MDMain.Instance.CacheIP = strParams(3)
            Dim intPort As Integer = 1863
            If (Integer.TryParse(MDMain.Instance.CacheIP.Substring(MDMain.Instance.CacheIP.IndexOf(":") + 1), intPort) = False) Then MsgBox("Port is non numeric!")
            MDMain.Instance.CachePort = intPort
            MDMain.Instance.CacheIP = MDMain.Instance.CacheIP.Substring(0, MDMain.Instance.CacheIP.IndexOf(":"))
            strData = Helpers.ReplaceParams(strParams, "127.0.0.1:" & MessengerDiscovery2Core.SharedValues.DiscoveryPort.ToString, 3)
          End If
          Exit Select
        Case "BYE"
          Dim strParams() As String = Split(strData, " ")
          Dim c As Contact = ContactHandler.Find(Helpers.ParseEmail(strParams(1)), True)
          Dim idle As Boolean = False
          ' A three-token BYE marks the close as idle; the contact leaves Members before the
          ' event.
          If UBound(strParams) = 2 Then idle = True
          Connection.Members.Remove(c)
          MessengerEvents.Event_ConversationConnectionClose(Connection, c, idle)
          Exit Select

      End Select
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Handles a line the client is about to send; as with incoming lines, an exception ends handling
  ''' and keeps any change already made.
  ''' </summary>
  Public Sub ParseOutgoing(ByRef strData As String)
    Try
      Select Case Left(strData, 3)
        Case "CVR"
          Dim strParams() As String = Split(strData, " ")
          ' Only a ten-token CVR is used: a last token containing "@" goes to FBWindow.UpdateColor
          ' when that window exists.
          If UBound(strParams) = 9 Then
            Dim sEmail As String = strParams(9)
            If sEmail.Contains("@") AndAlso MDMain.Instance.FBWindow IsNot Nothing Then MDMain.Instance.FBWindow.UpdateColor(sEmail)
            Exit Select
          End If

        Case "PRP"
          Dim strParams() As String = Split(strData, " ")
          If strParams(2) = "MFN" Then
            ' The first name sent after start is the user's own, not a change.
            Dim blChanged As Boolean = CurrentUser.FriendlyName IsNot Nothing AndAlso CurrentUser.FriendlyNameEncoded <> strParams(3)
            CurrentUser.FriendlyNameEncoded = strParams(3)
            CurrentUser.FriendlyName = Helpers.URLDecode(CurrentUser.FriendlyNameEncoded)
            If blChanged Then MessengerEvents.Event_UserPropertyChange(Connection, MessengerEvents.ContactProperty.FriendlyName)
            Exit Select
          End If

        Case "CHG"
          Dim strParams() As String = Split(strData, " ")
          Try
            MDMain.Instance.MainConnection = Connection
          Catch ex As Exception
          End Try
          '<-2.5.036
          If MDMain.Instance.Online = False Then
            ' While not online, the status is only recorded and no event is raised.
            CurrentUser.StatusCode = strParams(2)
          Else
            If CurrentUser.StatusCode <> strParams(2) Then
              CurrentUser.StatusCode = strParams(2)
              CurrentUser.MSNObj = strParams(4)
              ' A handler returning True cancels the line by setting strData to Nothing, which
              ' also skips the mobile rewrite below.
              If MessengerEvents.Event_UserPropertyChange(Connection, MessengerEvents.ContactProperty.Status) Then
                strData = Nothing
              End If
            End If
          End If
          '->
          If CurrentUser.Settings.ShowAsMobile AndAlso strData IsNot Nothing Then
            ' Show-as-mobile applies to version 18 only: the number before the colon in slot 3 is
            ' ORed with 1. For example, "2788999212:48" becomes "2788999213:48", and an odd number
            ' stays the same.
            Dim sClientID As String
            If MDMain.Instance.MSNPVer = 18 Then
              sClientID = strParams(3)
              If sClientID.Contains(":") Then
                Dim sterms As String() = sClientID.Split(":")
                Dim newid As Double = CDbl(sterms(0))
                newid = newid Or 1
                strData = Helpers.ReplaceParams(strParams, newid.ToString & ":" & sterms(1), 3)
              End If
            End If
          End If
          Exit Select

        Case "USR"
          Dim strParams() As String = Split(strData, " ")
          If strParams(2) = "SSO" And strParams(3) = "I" Then
            CurrentUser.Email = strParams(4)
          End If
      End Select
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Header and bytes are both ByRef, and setting both to Nothing cancels the message.
  ''' </summary>
  Public Sub ParseIncommingPayLoad(ByRef strPayloadHeader As String, ByRef bPayloadBytes() As Byte)
    Try
      Select Case Left(strPayloadHeader, 3)
        Case "MSG"
          ' Received-event handlers may edit or cancel msgThis, and the returned header and bytes
          ' are read from it afterwards.
          Dim msgThis As New Message(strPayloadHeader, bPayloadBytes)
          MessengerEvents.Event_MessageReceived(Connection, msgThis)

          If msgThis.CancelMessage Then
            bPayloadBytes = Nothing : strPayloadHeader = Nothing
          Else
            bPayloadBytes = msgThis.Bytes : strPayloadHeader = msgThis.PayloadHeader
          End If
          Exit Select
        Case "NFY"
          ' A NotifyCommand is only constructed here; the header and bytes are left as they were.
          Dim msgThis As New NotifyCommand(Connection, strPayloadHeader, bPayloadBytes)

        Case "UBX"
          Dim strParams() As String = Split(strPayloadHeader, " ")
          Dim strData As String = System.Text.Encoding.UTF8.GetString(bPayloadBytes)
          If strData.Length = 0 Then
            Exit Sub
          End If
          Dim from As Contact = ContactHandler.Find(Helpers.ParseEmail(strParams(1)), True)
          Try
            Dim msgXML As New XmlDocument
            ' With no resolver, LoadXml fetches no external DTDs or entities named in the payload.
            msgXML.XmlResolver = Nothing
            msgXML.LoadXml(strData)
            If from IsNot Nothing Then
              If strData.Contains("<PSM>") Then
                Dim msgList As XmlNodeList
                msgList = msgXML.GetElementsByTagName("PSM")
                from.PreviousPersonalMessage = from.PersonalMessage
                from.PersonalMessage = msgList(0).InnerText.Trim
                ' The event fires only when the old and new texts differ and both are non-empty,
                ' so setting a first message or clearing one raises nothing.
                If from.PreviousPersonalMessage <> msgList(0).InnerText.Trim AndAlso Not from.PreviousPersonalMessage Is Nothing AndAlso (from.PersonalMessage.Length > 0 And from.PreviousPersonalMessage.Length > 0) Then
                  MessengerEvents.Event_ContactPropertyChange(Connection, from, MessengerEvents.ContactProperty.PersonalMessage)
                End If
                If strData.Contains("<CurrentMedia>") Then
                  msgList = msgXML.GetElementsByTagName("CurrentMedia")
                  Dim foundMusic As String = msgList(0).InnerText.Trim()

                  If foundMusic IsNot Nothing AndAlso foundMusic.Length > 0 Then
                    ' The pattern \\0 matches a backslash followed by 0. At least six fields are
                    ' needed, and field 1 must be "music" in any case. For example,
                    ' Player\0Music\01\0{0} - {1}\0Song\0Artist\0Album gives player Player, format
                    ' {0} - {1}, song Song, artist Artist and album Album.
                    Dim splitMusic As String() = System.Text.RegularExpressions.Regex.Split(foundMusic, "\\0")
                    If splitMusic.Length >= 6 Then
                      Try
                        If splitMusic(1).ToLower = "music" Then
                          from.CurrentMediaPlayer = splitMusic(0)
                          from.CurrentMediaFormat = splitMusic(3)
                          from.CurrentMediaSong = splitMusic(4)
                          from.CurrentMediaArtist = splitMusic(5)
                          If splitMusic.Length > 6 Then
                            from.CurrentMediaAlbum = splitMusic(6)
                          End If
                        End If
                      Catch ex As Exception
                      End Try
                    End If
                  End If

                  ' CurrentMedia is replaced only when it already holds a value that differs; the
                  ' music event also needs a non-empty song and artist.
                  If from.CurrentMediaSong IsNot Nothing And from.CurrentMediaArtist IsNot Nothing And from.CurrentMedia IsNot Nothing Then
                    If from.CurrentMedia <> foundMusic Then
                      from.CurrentMedia = foundMusic
                      If from.CurrentMediaSong.Length <> 0 And from.CurrentMediaArtist.Length <> 0 Then
                        MessengerEvents.Event_ContactPropertyChange(Connection, from, MessengerEvents.ContactProperty.CurrentMusic)
                      End If
                    End If
                  End If
                End If

                If strData.Contains("<MachineGuid>") Then
                  msgList = msgXML.GetElementsByTagName("MachineGuid")
                  ' A MachineGuid is read only from payloads that also contain a PSM element.
                  from.MachineGUID = msgList(0).InnerText.Trim()
                End If
              End If
            End If
          Catch ex As Exception
          End Try
          Exit Select
      End Select
    Catch ex As Exception
    End Try
  End Sub

  Public Sub ParseOutgoingPayLoad(ByRef strPayloadHeader As String, ByRef bPayloadBytes() As Byte)
    Try
      Select Case Left(strPayloadHeader, 3)
        Case "SDG"
          Try
            Dim strData As String = System.Text.Encoding.UTF8.GetString(bPayloadBytes)
            ' The payload is split on blank lines and the fourth block is taken as the body. A
            ' plain-text body starting with the command prefix becomes a local alert and is
            ' dropped, and any exception leaves the message untouched.
            Dim strMsgThis() As String = Split(strData, vbCrLf & vbCrLf)
            If strMsgThis.Length >= 3 AndAlso strMsgThis(2).Contains("Content-Type: Text/plain; charset=UTF-8" & vbCrLf) AndAlso strMsgThis(3).Length > 1 AndAlso strMsgThis(3).Substring(0, 1) = CurrentUser.Settings.CommandPrefix Then
              MDMain.Instance.Alerts.ShowAlert(CurrentUser.AsContact, Language.ErrorMessage("GroupError", "Commands are not supported in groups."))
              strPayloadHeader = Nothing
              bPayloadBytes = Nothing
            End If
          Catch ex As Exception
          End Try
          Exit Select
        Case "MSG"
          Dim msgThis As New Message(strPayloadHeader, bPayloadBytes)

          'The command code should probably go in MessengerEvents.
          If msgThis.Type = Message.ContentType.Text_Plain Then
            ' An unset prefix defaults to "!" and is saved into the settings; texts of two
            ' characters or fewer are never commands.
            If CurrentUser.Settings.CommandPrefix = Nothing Then CurrentUser.Settings.CommandPrefix = "!"
            If msgThis.DecodedMessage.Length > 2 Then
              If Left(msgThis.DecodedMessage, 1) = CurrentUser.Settings.CommandPrefix Then
                ' For example, "!!hi" becomes "!hi" and then goes through the sent event like any
                ' message.
                If Left(msgThis.DecodedMessage, 2) = CurrentUser.Settings.CommandPrefix & CurrentUser.Settings.CommandPrefix Then
                  'Normal message being escaped with two command characters at the beginning.
                  msgThis.DecodedMessage = Right(msgThis.DecodedMessage, msgThis.DecodedMessage.Length - 1)
                Else
                  'Handle command.
                  Dim strCmdArgs As String = Nothing
                  ' The command runs up to the first space and the arguments start after it;
                  ' lowercasing comes after the cut. For example, "!Away back soon" gives command
                  ' away and arguments back soon. With no space, the arguments stay Nothing.
                  Dim strCommand As String = msgThis.DecodedMessage.Substring(1)
                  If strCommand.Contains(" ") Then
                    strCommand = Left(strCommand, strCommand.IndexOf(" "))
                    strCmdArgs = msgThis.DecodedMessage.Substring(strCommand.Length + 2)
                  End If
                  strCommand = strCommand.ToLower
                  ' If no handler claims the command, an action message reports it as unknown.
                  ' Either way the message is consumed and the sent event is skipped.
                  If Not MessengerEvents.Raise_ParseCommand(strCommand, strCmdArgs, Connection) Then
                    Connection.SendActionMessage(String.Format(Language.ErrorMessage("UnknownCommand", "{0} is not a known command."), strCommand), True, False)
                  End If
                  strPayloadHeader = Nothing
                  bPayloadBytes = Nothing
                  Exit Sub
                End If
              End If
            End If
          End If

          MessengerEvents.Event_MessageSent(Connection, msgThis)
          If msgThis.CancelMessage Then
            bPayloadBytes = Nothing : strPayloadHeader = Nothing
          Else
            bPayloadBytes = msgThis.Bytes : strPayloadHeader = msgThis.PayloadHeader
          End If
          Exit Select

        Case "RML"
          If MDMain.Instance.AllowEvents Then
            Try
              Dim strData As String = System.Text.Encoding.UTF8.GetString(bPayloadBytes)
              Dim strSplit As String = Split(strData, "<c")(1)
              strSplit = Split(strSplit, "/>")(0)
              Dim strType As String = strSplit
              strSplit = Split(strSplit, "l=""")(1)
              strSplit = Split(strSplit, """")(0)
              If strSplit = "2" Then
                strType = Split(strType, "n=""")(1)
                strType = Split(strType, """")(0)
                Dim strDomain As String
                strDomain = Split(strData, "<d n=""")(1)
                strDomain = Split(strDomain, """>")(0)
                strType &= "@" & strDomain
                sTempUnblock = strType
              End If
            Catch ex As Exception
              MsgBox("RML handler exception: " & ex.Message & vbCrLf & ex.StackTrace.ToString)
            End Try
          End If
          Exit Select
        Case "ADL"
          If MDMain.Instance.AllowEvents Then
            Try
              Dim strData As String = System.Text.Encoding.UTF8.GetString(bPayloadBytes)
              Dim strSplit As String = Split(strData, "<c")(1)
              strSplit = Split(strSplit, "/>")(0)
              Dim strType As String = strSplit
              strSplit = Split(strSplit, "l=""")(1)
              strSplit = Split(strSplit, """")(0)
              ' A block event needs an RML with value 2 followed by an ADL with value 4 for the
              ' same address.
              If strSplit = "4" Then
                strType = Split(strType, "n=""")(1)
                strType = Split(strType, """")(0)

                Dim strDomain As String
                strDomain = Split(strData, "<d n=""")(1)
                strDomain = Split(strDomain, """>")(0)

                strType &= "@" & strDomain

                If sTempUnblock = strType Then
                  Dim c As Contact = ContactHandler.Find(strType, True)
                  MessengerEvents.Event_BlockContact(Connection, c)
                End If
              End If
            Catch ex As Exception
              MsgBox("RML handler exception: " & ex.Message & vbCrLf & ex.StackTrace.ToString)
            End Try
          End If
          Exit Select
      End Select
    Catch ex As Exception
    End Try
  End Sub

  Public Sub New(ByVal CreatorConnection As WLMConnection)
    Connection = CreatorConnection
  End Sub
End Class
