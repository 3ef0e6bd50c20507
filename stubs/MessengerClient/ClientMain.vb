' Stand-in for the messenger client that MessengerDiscovery 2 sits in front of and whose bridge
' (MessengerDiscovery2Core) it talks to. Driven by typed commands; prints every line it receives
' (<<) and sends (>>).
'   mono MessengerClient.exe email host port [bridgePort] [--msnp 15|18] [--contacts a@x,b@y] [--name text]
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Module ClientMain
    ''' <summary>Commands, connection lines and bridge requests are carried out under this lock.</summary>
    Public ReadOnly Gate As New Object
    Public MyEmail As String
    Public SignedIn As Boolean
    Public ReadOnly Blocked As New List(Of String)
    Public ReadOnly Switchboards As New Dictionary(Of String, ClientSwitchboard)

    Private host As String
    Private port As Integer
    Private bridgePort As Integer = 0
    Private version As Integer = 15
    Private ReadOnly contacts As New List(Of String)
    Private myName As String
    Private status As String = "NLN"
    Private psm As String = ""
    Private media As String = ""
    Private msnObj As String = "0"
    Private format As String = "FN=Segoe%20UI; EF=; CO=0; CS=1; PF=0"
    Private ReadOnly machineGuid As String = "{" & Guid.NewGuid().ToString() & "}"
    Private ns As LineConnection
    Private signOutReported As Boolean = True
    Private ReadOnly xfrWaiting As New Dictionary(Of String, ClientSwitchboard)
    Private trid As Integer = 0

    Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.WriteLine("usage: MessengerClient email host port [bridgePort] [--msnp 15|18] [--contacts a@x,b@y] [--name text]")
            Return
        End If
        MyEmail = args(0).ToLower
        host = args(1)
        port = CInt(args(2))
        myName = MyEmail.Split("@"c)(0)
        Dim i As Integer = 3
        While i < args.Length
            Select Case args(i).TrimStart("-"c).ToLower
                Case "msnp" : i += 1 : version = CInt(args(i))
                Case "contacts" : i += 1 : AddContacts(args(i))
                Case "name" : i += 1 : myName = args(i)
                Case Else : bridgePort = CInt(args(i))
            End Select
            i += 1
        End While
        If bridgePort > 0 Then Bridge.Start(bridgePort)
        SyncLock Gate
            SignIn()
        End SyncLock

        Dim line As String = Console.ReadLine()
        Do Until line Is Nothing
            line = line.Trim()
            If line.Length > 0 Then
                SyncLock Gate
                    Try
                        Command(line)
                    Catch ex As Exception
                        Say("(" & ex.Message & ")")
                    End Try
                End SyncLock
            End If
            line = Console.ReadLine()
        Loop
        ' The end of the input does not sign out: the bridge may still drive the client.
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Say(ByVal text As String)
        SyncLock Console.Out
            Try
                Console.WriteLine(text)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    Public Sub SayPayload(ByVal prefix As String, ByVal payload() As Byte)
        For Each line As String In Encoding.UTF8.GetString(payload).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
            Say(prefix & "  " & line)
        Next
    End Sub

    Public Function NextTrid() As String
        Return Interlocked.Increment(trid).ToString
    End Function

    ''' <summary>"1:bob@x" and "bob@x;{guid}" give "bob@x".</summary>
    Public Function PlainEmail(ByVal email As String) As String
        If email.Contains(":") Then email = email.Substring(email.IndexOf(":") + 1)
        If email.Contains(";") Then email = email.Substring(0, email.IndexOf(";"))
        Return email.ToLower
    End Function

    Private Sub AddContacts(ByVal list As String)
        For Each email As String In list.Split(","c)
            If email.Trim.Length > 0 AndAlso Not contacts.Contains(email.Trim.ToLower) Then contacts.Add(email.Trim.ToLower)
        Next
    End Sub

    Private Sub Command(ByVal line As String)
        Dim word As String = line.Split(" "c)(0).ToLower
        Dim rest As String = If(line.Contains(" "), line.Substring(line.IndexOf(" ") + 1).Trim, "")
        Dim email As String = rest.Split(" "c)(0).ToLower
        Dim text As String = If(rest.Contains(" "), rest.Substring(rest.IndexOf(" ") + 1), "")
        Select Case word
            Case "status" : SetStatus(rest.ToUpper)
            Case "name" : SetName(rest)
            Case "psm"
                psm = rest
                SendUux()
            Case "music"
                ' "music artist - song"; "music" alone stops it.
                If rest.Length = 0 Then
                    media = ""
                Else
                    Dim artist As String = rest
                    Dim song As String = ""
                    If rest.Contains(" - ") Then
                        artist = rest.Substring(0, rest.IndexOf(" - "))
                        song = rest.Substring(rest.IndexOf(" - ") + 3)
                    End If
                    media = "WMP\0Music\01\0{0} - {1}\0" & song & "\0" & artist & "\0"
                End If
                SendUux()
            Case "chat" : Chat(email, text)
            Case "font" : format = rest
            Case "invite"
                If Switchboards.ContainsKey(email) Then Switchboards(email).Invite(text.ToLower) Else Say("(no conversation with " & email & ")")
            Case "typing"
                Conversation(email).Post("U", Encoding.UTF8.GetBytes("MIME-Version: 1.0" & vbCrLf & _
                    "Content-Type: text/x-msmsgscontrol" & vbCrLf & "TypingUser: " & MyEmail & vbCrLf & vbCrLf & vbCrLf))
            Case "close"
                If Switchboards.ContainsKey(email) Then Switchboards(email).Close() Else Say("(no conversation with " & email & ")")
            Case "block" : Block(email, True)
            Case "unblock" : Block(email, False)
            Case "add"
                AddContacts(email)
                SendList("ADL", email, 3)
            Case "delete" : Delete(email)
            Case "signin" : If Not SignedIn Then SignIn()
            Case "signout" : SignOut()
            Case "quit"
                SignOut()
                ReportSignOut()
                Thread.Sleep(300)
                Environment.Exit(0)
            Case "toastclick" : Bridge.Send("TOASTCLICK " & email & " 0")
            Case "toastoptions" : Bridge.Send("TOASTOPTIONS " & email & " 0")
            Case "toastclose" : Bridge.Send("TOASTCLOSE " & email & " 0")
            Case Else
                Say("(commands: status NLN|BSY|AWY|IDL|BRB|PHN|LUN|HDN, name text, psm text, music artist - song, " & _
                    "chat email text, font FN=name; EF=BIUS; CO=bgr, invite email other, typing email, close email, block email, unblock email, add email, delete email, " & _
                    "signin, signout, toastclick id, toastoptions id, toastclose id, quit)")
        End Select
    End Sub

    ''' <summary>Carries out one request from the bridge (see MessengerDiscovery2Core/MessengerAPI.vb).</summary>
    Public Sub BridgeRequest(ByVal line As String)
        Dim word As String = line.Split(" "c)(0)
        Dim rest As String = If(line.Contains(" "), line.Substring(line.IndexOf(" ") + 1), "")
        Dim arg() As String = rest.Split(" "c)
        Select Case word
            Case "STATUS" : SetStatus(rest)
            Case "SIGNOUT" : SignOut()
            Case "BLOCK" : If arg.Length > 1 Then Block(arg(0).ToLower, arg(1) = "1")
            Case "DELETE" : Delete(rest.ToLower)
            Case "DP"
                msnObj = PictureObject(rest)
                SetStatus(status)
            Case "PSM"
                psm = rest
                SendUux()
            Case "NAME" : SetName(rest)
            Case "OPENIM"
                Say("OPEN CONVERSATION " & rest)
                Conversation(rest.ToLower)
            Case "TOAST" : Say("TOAST " & rest)
        End Select
    End Sub

    Private Sub SignIn()
        signOutReported = False
        Connect(host, port)
    End Sub

    Private Sub Connect(ByVal toHost As String, ByVal toPort As Integer)
        Try
            ns = New LineConnection(New TcpClient(toHost, toPort))
        Catch ex As Exception
            Say("(cannot connect to " & toHost & ":" & toPort & ": " & ex.Message & ")")
            ns = Nothing
            ReportSignOut()
            Return
        End Try
        Dim c As LineConnection = ns
        Dim t As New Thread(Sub() Receive(c))
        t.IsBackground = True
        t.Start()
        SendNs("VER " & NextTrid() & " MSNP" & version & " CVR0")
    End Sub

    Private Sub SignOut()
        For Each sb As ClientSwitchboard In New List(Of ClientSwitchboard)(Switchboards.Values)
            sb.Close()
        Next
        If ns IsNot Nothing Then SendNs("OUT")
    End Sub

    Private Sub ReportSignOut()
        SignedIn = False
        If signOutReported Then Return
        signOutReported = True
        Say("(signed out)")
        Bridge.Send("SIGNOUT")
    End Sub

    Private Sub SendNs(ByVal line As String, Optional ByVal payload() As Byte = Nothing)
        If ns Is Nothing Then
            Say("(not connected)")
            Return
        End If
        Say(">> " & line)
        If payload IsNot Nothing Then SayPayload(">> ", payload)
        ns.Send(line, payload)
    End Sub

    Private Sub Receive(ByVal c As LineConnection)
        Do
            Dim line As String = Nothing, payload() As Byte = Nothing
            If Not c.ReadCommand(line, payload) Then Exit Do
            Say("<< " & line)
            If payload IsNot Nothing AndAlso payload.Length > 0 Then SayPayload("<< ", payload)
            SyncLock Gate
                Try
                    Handle(line.Split(" "c))
                Catch ex As Exception
                    Say("(" & ex.Message & ")")
                End Try
            End SyncLock
        Loop
        c.Close()
        SyncLock Gate
            ' A connection left for an XFR NS referral ends quietly.
            If ns Is c Then
                ns = Nothing
                ReportSignOut()
            End If
        End SyncLock
    End Sub

    ''' <summary>The notification server's lines that need an answer.</summary>
    Private Sub Handle(ByVal p() As String)
        Select Case p(0)
            Case "VER"
                If version >= 18 Then
                    SendNs("CVR " & NextTrid() & " 0x0409 winnt 6.1.0 i386 MSNMSGR 14.0.8117.0416 msmsgs " & MyEmail)
                Else
                    SendNs("CVR " & NextTrid() & " 0x0409 winnt 5.1 i386 MSNMSGR 8.5.1302 msmsgs " & MyEmail)
                End If
            Case "CVR"
                SendNs("USR " & NextTrid() & " SSO I " & MyEmail)
            Case "USR"
                ' The SSO S answer here is only the Base64 of the text "response:" followed by the
                ' server's last parameter, with a fixed ticket. The real client instead derives
                ' its response from that nonce, using a key it gets from the sign-in service.
                If p.Length > 3 AndAlso p(2) = "SSO" AndAlso p(3) = "S" Then
                    ' The sign-in service is a stand-in too: any ticket will do.
                    Dim answer As String = "USR " & NextTrid() & " SSO S t=standin-ticket&p= " & _
                        Convert.ToBase64String(Encoding.ASCII.GetBytes("response:" & p(p.Length - 1)))
                    If version >= 18 Then answer &= " " & machineGuid
                    SendNs(answer)
                ElseIf p.Length > 2 AndAlso p(2) = "OK" Then
                    SignedIn = True
                    Bridge.Send("SIGNIN " & MyEmail)
                    If contacts.Count + Blocked.Count > 0 Then
                        Dim entries As New List(Of KeyValuePair(Of String, Integer))
                        For Each email As String In contacts
                            entries.Add(New KeyValuePair(Of String, Integer)(email, If(Blocked.Contains(email), 5, 3)))
                        Next
                        For Each email As String In Blocked
                            If Not contacts.Contains(email) Then entries.Add(New KeyValuePair(Of String, Integer)(email, 4))
                        Next
                        Dim payload() As Byte = ListXml(entries)
                        SendNs("ADL " & NextTrid() & " " & payload.Length, payload)
                    End If
                    SendNs("PRP " & NextTrid() & " MFN " & Uri.EscapeDataString(myName))
                    SendNs("CHG " & NextTrid() & " " & status & " " & ClientID() & " " & msnObj)
                    If psm.Length > 0 OrElse media.Length > 0 Then SendUux()
                End If
            Case "XFR"
                If p.Length > 3 AndAlso p(2) = "NS" Then
                    ' Referred to another notification server: sign in there.
                    Dim address As String = p(3)
                    Dim old As LineConnection = ns
                    ns = Nothing
                    old.Close()
                    Connect(address.Substring(0, address.LastIndexOf(":")), CInt(address.Substring(address.LastIndexOf(":") + 1)))
                ElseIf p.Length > 5 AndAlso p(2) = "SB" Then
                    Dim sb As ClientSwitchboard = Nothing
                    If xfrWaiting.TryGetValue(p(1), sb) Then
                        xfrWaiting.Remove(p(1))
                        sb.Open(p(3), p(5))
                    End If
                End If
            Case "RNG"
                ' RNG sessid address CKI auth email name ...: answer it.
                If p.Length > 5 Then
                    Dim sb As New ClientSwitchboard(PlainEmail(p(5)))
                    Switchboards(sb.Contact) = sb
                    sb.Answer(p(2), p(4), p(1))
                End If
        End Select
    End Sub

    Private Function ClientID() As String
        Return If(version >= 18, "2788999228:0", "2788999228")
    End Function

    Private Sub SetStatus(ByVal code As String)
        If Array.IndexOf(New String() {"NLN", "BSY", "AWY", "IDL", "BRB", "PHN", "LUN", "HDN"}, code) < 0 Then
            Say("(unknown status " & code & ")")
            Return
        End If
        status = code
        SendNs("CHG " & NextTrid() & " " & status & " " & ClientID() & " " & msnObj)
    End Sub

    Private Sub SetName(ByVal text As String)
        myName = text
        SendNs("PRP " & NextTrid() & " MFN " & Uri.EscapeDataString(text))
    End Sub

    Private Sub SendUux()
        Dim xml As String = "<Data><PSM>" & Security.SecurityElement.Escape(psm) & "</PSM><CurrentMedia>" & _
            Security.SecurityElement.Escape(media) & "</CurrentMedia><MachineGuid>" & machineGuid & "</MachineGuid></Data>"
        Dim payload() As Byte = Encoding.UTF8.GetBytes(xml)
        SendNs("UUX " & NextTrid() & " " & payload.Length, payload)
    End Sub

    ''' <summary>The ADL/RML payload for these emails and list bits (1 forward, 2 allow, 4 block).</summary>
    Private Function ListXml(ByVal entries As List(Of KeyValuePair(Of String, Integer))) As Byte()
        Dim xml As New StringBuilder("<ml l=""1"">")
        For Each entry As KeyValuePair(Of String, Integer) In entries
            Dim parts() As String = entry.Key.Split("@"c)
            xml.Append("<d n=""" & parts(1) & """><c n=""" & parts(0) & """ l=""" & entry.Value & """ t=""1"" /></d>")
        Next
        xml.Append("</ml>")
        Return Encoding.UTF8.GetBytes(xml.ToString)
    End Function

    Private Sub SendList(ByVal command As String, ByVal email As String, ByVal bits As Integer)
        If Not email.Contains("@") Then
            Say("(not an email: " & email & ")")
            Return
        End If
        Dim entries As New List(Of KeyValuePair(Of String, Integer))
        entries.Add(New KeyValuePair(Of String, Integer)(email, bits))
        Dim payload() As Byte = ListXml(entries)
        SendNs(command & " " & NextTrid() & " " & payload.Length, payload)
    End Sub

    ''' <summary>Block: RML from the allow list, then ADL to the block list (unblock the other way round).</summary>
    Private Sub Block(ByVal email As String, ByVal block As Boolean)
        If Not email.Contains("@") Then
            Say("(not an email: " & email & ")")
            Return
        End If
        If block Then
            SendList("RML", email, 2)
            SendList("ADL", email, 4)
            If Not Blocked.Contains(email) Then Blocked.Add(email)
        Else
            SendList("RML", email, 4)
            SendList("ADL", email, 2)
            Blocked.Remove(email)
        End If
        Bridge.Send("BLOCKED " & email & If(block, " 1", " 0"))
    End Sub

    Private Sub Delete(ByVal email As String)
        contacts.Remove(email)
        SendList("RML", email, 1)
    End Sub

    Private Sub Chat(ByVal email As String, ByVal text As String)
        Conversation(email).Post("A", Encoding.UTF8.GetBytes("MIME-Version: 1.0" & vbCrLf & _
            "Content-Type: text/plain; charset=UTF-8" & vbCrLf & _
            "X-MMS-IM-Format: " & format & vbCrLf & vbCrLf & text))
    End Sub

    ''' <summary>The conversation with this contact, opened with XFR SB if there is none.</summary>
    Private Function Conversation(ByVal email As String) As ClientSwitchboard
        Dim sb As ClientSwitchboard = Nothing
        If Switchboards.TryGetValue(email, sb) Then Return sb
        sb = New ClientSwitchboard(email)
        Switchboards(email) = sb
        Dim t As String = NextTrid()
        xfrWaiting(t) = sb
        SendNs("XFR " & t & " SB")
        Return sb
    End Function

    ''' <summary>The URL-encoded msnobj of a display picture file (its SHA1 if it can be read).</summary>
    Private Function PictureObject(ByVal path As String) As String
        Dim data() As Byte
        Try
            data = IO.File.ReadAllBytes(path.Replace("\", "/"))
        Catch ex As Exception
            ' If the picture file cannot be read, the hash and Size are taken from the path text
            ' itself, so an object is still sent; the real client builds the object from the image
            ' it actually has.
            data = Encoding.UTF8.GetBytes(path)
        End Try
        Dim sha1 As String = Convert.ToBase64String(New SHA1Managed().ComputeHash(data))
        Dim fileName As String = path.Substring(Math.Max(path.LastIndexOf("\"), path.LastIndexOf("/")) + 1)
        Dim xml As String = "<msnobj Creator=""" & MyEmail & """ Size=""" & data.Length & """ Type=""3"" Location=""" & _
            Security.SecurityElement.Escape(fileName) & """ Friendly=""AAA="" SHA1D=""" & sha1 & """ SHA1C=""" & sha1 & """/>"
        Return Uri.EscapeDataString(xml)
    End Function
End Module
