' Stand-in for one client's connection to the messenger notification server: sign-in (any ticket
' is accepted), contact/allow/block lists, presence, personal message, name and switchboard
' referrals, in the MSNP15 forms, or the MSNP18 forms when the client's VER asks for MSNP18.
Imports System.Text
Imports System.Xml

''' <summary>
''' Run reads each command and its payload through the LineConnection and handles it while holding
''' the shared Gate lock. A handler error is logged and the connection kept, and when the stream
''' ends or a handler returns False the session signs out and closes. Before sign-in only VER, CVR,
''' USR, PNG and OUT are answered; any other command gets 715 unless this session is the one
''' registered in Users for its email. A second USR SSO S for the same email sends OUT OTH to the
''' earlier session, signs it out, closes it and takes its place. Every list, status, name or UBX
''' change goes through Refresh for each pair of sessions affected, and Seen records what each
''' watcher has already been sent, so NLN, UBX and FLN go out only when that view changes or a
''' resend is forced.
''' </summary>
Public Class NotificationSession
    Public ReadOnly Conn As LineConnection
    Public Version As Integer = 15
    Public Email As String = "?"
    ''' <summary>Nothing until the first CHG: before it the user gets and gives no presence.</summary>
    Public Status As String
    Public ClientID As String = "0"
    Public MsnObj As String = "0"
    Public Ubx() As Byte
    ''' <summary>The contacts this user is currently shown online.</summary>
    Public ReadOnly Seen As New HashSet(Of String)

    Public Sub New(ByVal conn As LineConnection)
        Me.Conn = conn
    End Sub

    Public ReadOnly Property Name() As String
        Get
            If Names.ContainsKey(Email.ToLower) Then Return Names(Email.ToLower)
            Return Email
        End Get
    End Property

    Public ReadOnly Property ClientBase() As String
        Get
            Return ClientID.Split(":"c)(0)
        End Get
    End Property

    Public Sub Run()
        Do
            Dim line As String = Nothing, payload() As Byte = Nothing
            If Not Conn.ReadCommand(line, payload) Then Exit Do
            Log("[NS " & Email & "] << " & line)
            If payload IsNot Nothing AndAlso payload.Length > 0 Then Log("[NS " & Email & "] <<   " & Encoding.UTF8.GetString(payload).Replace(vbCrLf, vbCrLf & "    "))
            Dim keep As Boolean
            SyncLock Gate
                Try
                    keep = Handle(line, payload)
                Catch ex As Exception
                    Log("[NS " & Email & "] error: " & ex.Message)
                    keep = True
                End Try
            End SyncLock
            If Not keep Then Exit Do
        Loop
        SyncLock Gate
            SignOut()
        End SyncLock
        Conn.Close()
    End Sub

    Public Sub Send(ByVal line As String, Optional ByVal payload() As Byte = Nothing)
        Log("[NS " & Email & "] >> " & line)
        If payload IsNot Nothing AndAlso payload.Length > 0 Then Log("[NS " & Email & "] >>   " & Encoding.UTF8.GetString(payload).Replace(vbCrLf, vbCrLf & "    "))
        Conn.Send(line, payload)
    End Sub

    ''' <summary>Carries out one command. False ends the connection.</summary>
    Private Function Handle(ByVal line As String, ByVal payload() As Byte) As Boolean
        Dim p() As String = line.Split(" "c)
        Dim trid As String = If(p.Length > 1, p(1), "0")
        Dim signedIn As Boolean = FindUser(Email) Is Me
        Select Case p(0)
            Case "VER"
                If Array.IndexOf(p, "MSNP18") > 0 Then
                    Version = 18
                ElseIf Array.IndexOf(p, "MSNP15") > 0 Then
                    Version = 15
                Else
                    Send("VER " & trid & " 0")
                    Return False
                End If
                Send("VER " & trid & " MSNP" & Version)
            Case "CVR"
                Send("CVR " & trid & " 14.0.8117.0416 14.0.8117.0416 8.5.1302 http://127.0.0.1/ http://127.0.0.1/")
            Case "USR"
                If p.Length > 4 AndAlso p(2) = "SSO" AndAlso p(3) = "I" Then
                    Email = PlainEmail(p(4))
                    Send("USR " & trid & " SSO S MBI_KEY_OLD " & Convert.ToBase64String(Encoding.ASCII.GetBytes(NewAuth())))
                ElseIf p.Length > 4 AndAlso p(2) = "SSO" AndAlso p(3) = "S" AndAlso Email <> "?" Then
                    Dim old As NotificationSession = FindUser(Email)
                    If old IsNot Nothing Then
                        old.Send("OUT OTH")
                        old.SignOut()
                        old.Conn.Close()
                    End If
                    Users(Email.ToLower) = Me
                    Send("USR " & trid & " OK " & Email & " 1 0")
                Else
                    Send("911 " & trid)
                    Return False
                End If
            Case "PNG"
                Send("QNG 60")
            Case "OUT"
                Return False
            Case Else
                If Not signedIn Then
                    Send("715 " & trid)
                    Return True
                End If
                Return HandleSignedIn(p, trid, payload)
        End Select
        Return True
    End Function

    Private Function HandleSignedIn(ByVal p() As String, ByVal trid As String, ByVal payload() As Byte) As Boolean
        Select Case p(0)
            Case "BLP"
                Send(String.Join(" ", p))
            Case "ADL", "RML"
                Dim entries As List(Of KeyValuePair(Of String, Integer)) = ParseList(payload)
                If entries Is Nothing Then
                    Send("241 " & trid)
                    Return True
                End If
                For Each entry As KeyValuePair(Of String, Integer) In entries
                    Dim bits As Integer = ListBits(Email, entry.Key)
                    If p(0) = "ADL" Then bits = bits Or entry.Value Else bits = bits And Not entry.Value
                    SetListBits(Email, entry.Key, bits)
                Next
                Send(p(0) & " " & trid & " OK")
                ' What each side now sees of the other: a block hides this user, a new contact shows.
                For Each entry As KeyValuePair(Of String, Integer) In entries
                    Dim other As NotificationSession = FindUser(entry.Key)
                    If other IsNot Nothing AndAlso other IsNot Me Then
                        Refresh(other, Me, False)
                        Refresh(Me, other, False)
                    End If
                Next
            Case "CHG"
                If p.Length < 4 Then
                    Send("201 " & trid)
                    Return True
                End If
                Dim first As Boolean = Status Is Nothing
                Status = p(2)
                ClientID = p(3)
                MsnObj = If(p.Length > 4, p(4), "0")
                Send("CHG " & trid & " " & Status & " " & ClientID & " " & MsnObj)
                If first Then
                    For Each other As NotificationSession In Others()
                        Refresh(Me, other, True, trid)
                    Next
                End If
                For Each other As NotificationSession In Others()
                    Refresh(other, Me, True)
                Next
            Case "PRP"
                If p.Length > 3 AndAlso p(2) = "MFN" Then
                    Names(Email.ToLower) = p(3)
                    Send("PRP " & trid & " MFN " & p(3))
                    For Each other As NotificationSession In Others()
                        Refresh(other, Me, True)
                    Next
                Else
                    Send(String.Join(" ", p))
                End If
            Case "UUX"
                Ubx = payload
                Send("UUX " & trid & " 0")
                For Each other As NotificationSession In Others()
                    If other.Seen.Contains(Email.ToLower) Then SendUbxTo(other)
                Next
            Case "XFR"
                If p.Length > 2 AndAlso p(2) = "SB" Then
                    Dim auth As String = NewAuth()
                    Switchboard.PendingAuth(auth) = Email
                    Send("XFR " & trid & " SB 127.0.0.1:" & SbPort & " CKI " & auth)
                Else
                    Send("201 " & trid)
                End If
        End Select
        Return True
    End Function

    ''' <summary>The c elements of an ADL/RML payload as email and list bits, or Nothing if it is not the XML.</summary>
    Private Shared Function ParseList(ByVal payload() As Byte) As List(Of KeyValuePair(Of String, Integer))
        Dim entries As New List(Of KeyValuePair(Of String, Integer))
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(Encoding.UTF8.GetString(payload))
            For Each d As XmlElement In doc.GetElementsByTagName("d")
                For Each c As XmlElement In d.GetElementsByTagName("c")
                    entries.Add(New KeyValuePair(Of String, Integer)((c.GetAttribute("n") & "@" & d.GetAttribute("n")).ToLower, CInt(c.GetAttribute("l"))))
                Next
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return entries
    End Function

    Private Function Others() As List(Of NotificationSession)
        Dim list As New List(Of NotificationSession)
        For Each user As NotificationSession In Users.Values
            If user IsNot Me Then list.Add(user)
        Next
        Return list
    End Function

    Public Function NlnLine(ByVal forVersion As Integer) As String
        If forVersion >= 18 Then
            Dim caps As String = If(ClientID.Contains(":"), ClientID.Substring(ClientID.IndexOf(":") + 1), "0")
            Return "NLN " & Status & " 1:" & Email & " " & Name & " " & ClientBase & ":" & caps & " " & MsnObj
        End If
        Return "NLN " & Status & " " & Email & " 1 " & Name & " " & ClientBase & " " & MsnObj
    End Function

    Public Function FlnLine(ByVal forVersion As Integer) As String
        Return "FLN " & If(forVersion >= 18, "1:", "") & Email
    End Function

    Public Sub SendUbxTo(ByVal watcher As NotificationSession)
        If Ubx Is Nothing Then Return
        If watcher.Version >= 18 Then
            watcher.Send("UBX 1:" & Email & " " & Ubx.Length, Ubx)
        Else
            watcher.Send("UBX " & Email & " 1 " & Ubx.Length, Ubx)
        End If
    End Sub

    ''' <summary>
    ''' Brings what watcher is shown of user up to date: NLN (ILN with a transaction id) and UBX when
    ''' it comes into sight, NLN again when always is set, FLN when it goes out of sight (nothing when
    ''' the watcher has just taken it off its forward list). It is in sight when both have sent CHG,
    ''' the watcher lists the user, the user is not HDN and has not blocked the watcher.
    ''' </summary>
    Public Shared Sub Refresh(ByVal watcher As NotificationSession, ByVal user As NotificationSession, ByVal always As Boolean, Optional ByVal ilnTrid As String = Nothing)
        If watcher Is user Then Return
        Dim key As String = user.Email.ToLower
        Dim listed As Boolean = (ListBits(watcher.Email, user.Email) And 1) <> 0
        Dim visible As Boolean = listed AndAlso FindUser(user.Email) Is user AndAlso FindUser(watcher.Email) Is watcher _
            AndAlso watcher.Status IsNot Nothing AndAlso user.Status IsNot Nothing AndAlso user.Status <> "HDN" _
            AndAlso (ListBits(user.Email, watcher.Email) And 4) = 0
        If visible Then
            Dim newly As Boolean = Not watcher.Seen.Contains(key)
            If newly Or always Then
                If ilnTrid IsNot Nothing Then
                    watcher.Send("ILN " & ilnTrid & " " & user.Status & " " & user.Email & " 1 " & user.Name & " " & user.ClientBase & " " & user.MsnObj)
                Else
                    watcher.Send(user.NlnLine(watcher.Version))
                End If
            End If
            If newly Then
                watcher.Seen.Add(key)
                user.SendUbxTo(watcher)
            End If
        ElseIf watcher.Seen.Remove(key) Then
            If listed Then watcher.Send(user.FlnLine(watcher.Version))
        End If
    End Sub

    ''' <summary>Ends the sign-in: those who saw the user get FLN.</summary>
    Public Sub SignOut()
        If FindUser(Email) IsNot Me Then Return
        Users.Remove(Email.ToLower)
        For Each other As NotificationSession In Users.Values
            Refresh(other, Me, False)
        Next
        Seen.Clear()
    End Sub
End Class
