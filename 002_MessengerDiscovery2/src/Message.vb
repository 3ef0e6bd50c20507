' Wraps one messenger MSG payload. The constructor decodes the raw bytes as UTF-8, splits the text
' before the first blank line (CRLF CRLF) into header lines, and classifies the message by its
' exact Content-Type value, keeping the body for text, control and emoticon types. The header
' lines in _Header are state shared by HeaderProperty, ChatName and the font properties; the font
' properties read and edit the key=value pairs on the X-MMS-IM-Format line. Bytes rebuilds the
' payload from those lines and the body. PayloadHeader then rewrites the trailing length of the
' command line from the rebuilt bytes, so Bytes must be called before PayloadHeader.
Imports System.Text

Public Class Message
    Enum ContentType
        Unknown
        Text_Plain
        Control
        Emoticon
        AniEmoticon
        Profile
    End Enum
    Enum MSGControlType
        NotControlMessage
        TypingUser
        RecordingUser
    End Enum

    ''' <summary>
    ''' PayloadHeader rewrites this value in place, replacing its last space-separated token with
    ''' the payload length.
    ''' </summary>
    Private _sPayloadHeader As String  ' Sample: MSG <email> <encoded friendly name> <length>
    Private _sMessage As String  ' Actual Message Text
    ''' <summary>
    ''' Holds the received payload until Bytes regenerates it for editable types.
    ''' </summary>
    Private _bBytes As Byte()  ' Full Message Bytes
    ''' <summary>
    ''' Header lines without their CRLF terminators, in received order. Every lookup cuts the name
    ''' at the first space, so each line is expected to contain one.
    ''' </summary>
    Private _Header() As String
    Public Type As ContentType = ContentType.Unknown
    Public ControlType As MSGControlType = MSGControlType.NotControlMessage
    Public FromEmail As String
    Public FromFriendlyNameEncoded As String
    Public CancelMessage As Boolean
    Private strPayload As String
    Private strHeader As String


    Public Sub Cancel()
        CancelMessage = True
    End Sub
    ''' <summary>
    ''' The setter silently ignores values for Control, Profile and Unknown messages, so their body
    ''' never changes through this property.
    ''' </summary>
    Public Property DecodedMessage() As String
        Get
            Return _sMessage
        End Get
        Set(ByVal value As String)
            If Type = ContentType.Text_Plain Or Type = ContentType.AniEmoticon Or Type = ContentType.Emoticon Then _sMessage = value
        End Set
    End Property
    Public Sub New(ByVal strPayloadHeader As String, ByVal bBytes() As Byte)
        ' Parse Bytes into Message Object

        ' Initialize
        Dim Header() As String = strPayloadHeader.Split
        FromEmail = ParseEmail(Header(1))
        _bBytes = bBytes
        _sPayloadHeader = strPayloadHeader

        strPayload = System.Text.Encoding.UTF8.GetString(bBytes)
        ' The payload must contain a blank line (CRLF CRLF). Without one, IndexOf gives -1 and
        ' Left raises an exception.
        strHeader = Left(strPayload, strPayload.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10)))

        _Header = Split(strHeader, Chr(13) & Chr(10))
        ' Read Message Header
        Select Case HeaderProperty("Content-Type:")
            ' TEXT PLAIN
            Case "text/plain; charset=UTF-8"
                _sMessage = strPayload.Substring(strPayload.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10)) + 4)
                Type = ContentType.Text_Plain
                ' CONTROL MESSAGE
            Case "text/x-msmsgscontrol"
                _sMessage = strPayload.Substring(strPayload.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10)) + 4)
                Type = ContentType.Control
                ' VB compares an empty string as equal to Nothing, so a TypingUser header with an
                ' empty value does not count. If both headers are present, RecordingUser wins
                ' because it is checked last.
                If HeaderProperty("TypingUser:") <> Nothing Then ControlType = Message.MSGControlType.TypingUser
                If HeaderProperty("RecordingUser:") <> Nothing Then ControlType = Message.MSGControlType.RecordingUser
                ' EMOTICON
            Case "text/x-mms-emoticon"
                _sMessage = strPayload.Substring(strPayload.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10)) + 4)
                Type = ContentType.Emoticon
            Case "text/x-mms-animemoticon"
                _sMessage = strPayload.Substring(strPayload.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10)) + 4)
                Type = ContentType.AniEmoticon
            ' Profile messages keep no body text, so DecodedMessage stays Nothing for them.
            Case "text/x-msmsgsprofile; charset=UTF-8"
                Type = ContentType.Profile
            Case Else
                Type = ContentType.Unknown
        End Select

    End Sub
    ''' <summary>
    ''' Reassembles the payload as each header line plus CRLF, then one more CRLF, then the body,
    ''' which reproduces the received layout. For example, lines "A: 1" and "B: 2" with body "hi"
    ''' give "A: 1", CRLF, "B: 2", CRLF, CRLF, "hi".
    ''' </summary>
    Private Sub GenerateBytes()
        Dim sbMessage As New System.Text.StringBuilder
        For i As Integer = 0 To UBound(_Header)
            sbMessage.Append(_Header(i))
            sbMessage.Append(Chr(13) & Chr(10))
        Next i
        sbMessage.Append(Chr(13) & Chr(10))
        sbMessage.Append(_sMessage)
        _bBytes = System.Text.ASCIIEncoding.UTF8.GetBytes(sbMessage.ToString)
    End Sub
    ''' <summary>
    ''' Profile and Unknown messages return the bytes exactly as received, so header edits made on
    ''' them are not written out.
    ''' </summary>
    Public Function Bytes() As Byte()
        Select Case Me.Type
            Case ContentType.Text_Plain, ContentType.Control, ContentType.Emoticon, ContentType.AniEmoticon
                GenerateBytes()
        End Select
        Return _bBytes
    End Function
    Public Function PayloadHeader() As String
        _sPayloadHeader = _sPayloadHeader.Substring(0, _sPayloadHeader.LastIndexOf(" ") + 1)
        _sPayloadHeader &= _bBytes.Length.ToString
        Return _sPayloadHeader
    End Function
    ''' <summary>
    ''' The getter works only on Text_Plain messages and wraps every failure, including the type
    ''' check, in a new exception, while the setter writes regardless of type. The FN value goes
    ''' through URLDecode on read and URLEncode on write, whereas FontEncoded reads and writes it
    ''' unchanged.
    ''' </summary>
    Public Property Font() As String
        Get
            Try
                If Me.Type = ContentType.Text_Plain Then
                    Return URLDecode(MSGFormatProperty("FN"))
                Else
                    Throw New Exception("Message is not Text_Plain!")
                End If
            Catch ex As Exception
                Throw New Exception("MessageFont.Get exception", ex)
            End Try
        End Get
        Set(ByVal Value As String)
            SetXMSSFormat("FN", URLEncode(Value))
        End Set
    End Property
    Public Property FontEncoded() As String
        Get
            Try
                If Me.Type = ContentType.Text_Plain Then
                    Return MSGFormatProperty("FN")
                Else
                    Throw New Exception("Message is not Text_Plain!")
                End If
            Catch ex As Exception
                Throw New Exception("MessageFont.Get exception", ex)
            End Try
        End Get
        Set(ByVal Value As String)
            SetXMSSFormat("FN", Value)
        End Set
    End Property
    Public Property FontEffect() As String
        Get
            Try
                If Me.Type = ContentType.Text_Plain Then
                    Return MSGFormatProperty("EF")
                Else
                    Throw New Exception("Message is not Text_Plain!")
                End If
            Catch ex As Exception
                Throw New Exception("MessageFont.Get exception", ex)
            End Try
        End Get
        Set(ByVal Value As String)
            SetXMSSFormat("EF", Value)
        End Set
    End Property
    ''' <summary>
    ''' The getter returns True only when RL is exactly "1", and a missing RL pair gives False. The
    ''' setter writes "1" or "0".
    ''' </summary>
    Public Property FontRightAlign() As Boolean
        Get
            Try
                If Me.Type = ContentType.Text_Plain Then
                    If MSGFormatProperty("RL") = "1" Then
                        Return True
                    End If
                Else
                    Throw New Exception("Message is not Text_Plain!")
                End If
            Catch ex As Exception
                Throw New Exception("MessageFont.Get exception", ex)
            End Try
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then SetXMSSFormat("RL", "1") Else SetXMSSFormat("RL", "0")
        End Set
    End Property
    Public Property FontColor() As String
        Get
            Try
                If Me.Type = ContentType.Text_Plain Then
                    Return MSGFormatProperty("CO")
                Else
                    Throw New Exception("Message is not Text_Plain!")
                End If
            Catch ex As Exception
                Throw New Exception("MessageFontColor.Get exception", ex)
            End Try
        End Get
        Set(ByVal Value As String)
            SetXMSSFormat("CO", Value)
        End Set
    End Property
    Public Property FontPitch() As String
        Get
            Try
                If Me.Type = ContentType.Text_Plain Then
                    Return MSGFormatProperty("PF")
                Else
                    Throw New Exception("Message is not Text_Plain!")
                End If
            Catch ex As Exception
                Throw New Exception("MessageFontPitch.Get exception", ex)
            End Try
        End Get
        Set(ByVal Value As String)
            SetXMSSFormat("PF", Value)
        End Set
    End Property
    ''' <summary>
    ''' The getter returns Nothing when no P4-Context line exists.
    ''' </summary>
    Public Property ChatName() As String
        Get
            Dim i As Integer
            For i = 0 To UBound(_Header)
                If _Header(i).Substring(0, _Header(i).IndexOf(" ")) = "P4-Context:" Then
                    ' The result has no leading space. For example, "P4-Context: Room" returns
                    ' "Room".
                    Return _Header(i).Substring(_Header(i).IndexOf(" ") + 1)
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As String)
            ' If no P4-Context line exists, the loop ends with i one past the last index. ReDim
            ' Preserve then grows the array by one, and the new line is appended at the end.
            Dim i As Integer
            For i = 0 To UBound(_Header)
                If _Header(i).Substring(0, _Header(i).IndexOf(" ")) = "P4-Context:" Then
                    _Header(i) = "P4-Context: " & Value
                    Exit Property
                End If
            Next i
            ReDim Preserve _Header(i)
            _Header(i) = "P4-Context: " & Value
        End Set
    End Property
    Private Sub SetXMSSFormat(ByRef Format As String, ByVal Value As String)
        'Used to update the X-MMS-IM-Format header in the message
        'Useful for adding new format information such as font color, effects, pitch, alignments
        'General Settings ===>   FN={Font}; EF={FontEffect(s)}; CO={CSS style representation of a hex color}; PF={Font Pitch(etc. Variable)}
        'Font Effects ===> B,I,U,S - bold, italic, underline, strikethrough
        'Font Pitch ===> 18 or 0 for default  (Not Sure)
        'Extra - RL=1; BS=0 (Right to left; not sure)
        Try
            Dim intLine As Integer, strBodyTMP As String
            For intLine = 0 To UBound(_Header)
                Dim strTMP As String
                strTMP = _Header(intLine).Substring(0, _Header(intLine).IndexOf(" "))
                If strTMP = "X-MMS-IM-Format:" Then
                    'Need to add a value pair (i.e. FN=Tahoma)
                    If _Header(intLine).IndexOf(Format & "=") = -1 Then
                        _Header(intLine) &= "; " & Format & "=" & Value
                        Exit Sub
                    Else
                        'Matching value pair found and needs to be changed
                        'Find Value Pair
                        strBodyTMP = _Header(intLine).Substring(_Header(intLine).IndexOf(Format & "="))

                        'Remove stuff after the key-pair (i.e. if FN, right until the ;)
                        If strBodyTMP.IndexOf(";") <> -1 Then strBodyTMP = strBodyTMP.Substring(0, strBodyTMP.IndexOf(";"))

                        ' Must be last item on line
                        If strBodyTMP.IndexOf(";") = -1 Then
                            ' Replace changes every occurrence of the old pair text in the line,
                            ' not only the one located above.
                            _Header(intLine) = _Header(intLine).Replace(strBodyTMP, Format & "=" & Value)
                        Else
                            _Header(intLine) = _Header(intLine).Replace(strBodyTMP, Format & "=" & Value & ";")
                        End If
                        Exit Sub
                    End If
                End If
            Next intLine
        Catch ex As Exception
            MsgBox("Error in SetXMSSFormat:" & Chr(13) & Chr(10) & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text after the first space of the first line whose name matches exactly,
    ''' trailing colon included. An absent name gives Nothing. A line with no space makes Substring
    ''' fail, which is reported in a message box and also returns Nothing.
    ''' </summary>
    Public Function HeaderProperty(ByVal strProperty As String) As String
        ' Handles all types of headers
        Try

            Dim intLine As Integer
            For intLine = 0 To UBound(_Header)
                If _Header(intLine).Substring(0, _Header(intLine).IndexOf(" ")) = strProperty Then
                    HeaderProperty = _Header(intLine).Substring(_Header(intLine).IndexOf(" ") + 1)
                    Exit Function
                End If
            Next
            HeaderProperty = Nothing
            Exit Function
        Catch ex As Exception
            MsgBox("Error in MSGHeaderProperty:" & Chr(13) & Chr(10) & ex.Message)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the first "key=" occurrence on the X-MMS-IM-Format line and returns the text up to the
    ''' next semicolon. For "FN=Arial; EF=B; CO=0" and key "EF", it cuts "EF=B; CO=0", then "B;
    ''' CO=0", then returns "B". A missing line or key gives Nothing, and unlike HeaderProperty,
    ''' exceptions are not caught here.
    ''' </summary>
    Private Function MSGFormatProperty(ByRef strFormat As String) As String
        If strFormat Is Nothing Then Return Nothing
        Dim intLine As Integer, strBodyTMP As String
        For intLine = 0 To UBound(_Header)
            Dim strTMP As String
            strTMP = _Header(intLine).Substring(0, _Header(intLine).IndexOf(" "))
            If strTMP = "X-MMS-IM-Format:" Then
                If _Header(intLine).Contains(strFormat & "=") Then
                    'Matching value pair found
                    'Find Value Pair
                    strBodyTMP = _Header(intLine).Substring(_Header(intLine).IndexOf(strFormat & "="))
                    If strBodyTMP.Contains("=") Then
                        strBodyTMP = strBodyTMP.Substring(strBodyTMP.IndexOf("=") + 1)

                        'Remove stuff after the key-pair (i.e. if FN, right until the ;)
                        If strBodyTMP.Contains(";") Then strBodyTMP = strBodyTMP.Substring(0, strBodyTMP.IndexOf(";"))
                        Return strBodyTMP
                    End If
                End If
            End If
        Next intLine
        Return Nothing
    End Function

End Class
