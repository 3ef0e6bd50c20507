' Stand-in for one client's connection to a messenger switchboard (see Switchboard.vb).
Imports System.Text

''' <summary>
''' Serves one client's switchboard connection: Run reads commands until the connection ends or
''' Handle returns False, handles each under the shared Gate lock after stamping LastActivity (which
''' IdleWatch reads), and then leaves and closes. USR with an XFR authorisation opens a new board,
''' and ANS with a board's RNG authorisation joins one, sending the newcomer an IRO for each member
''' and each member a JOI. CAL rings a visible user through their notification session, MSG relays
''' the payload to the other members, and Leave sends BYE and drops an empty board.
''' </summary>
Public Class SwitchboardMember
    Public ReadOnly Conn As LineConnection
    Public Email As String = "?"
    Public Name As String = "?"
    Public Board As Switchboard
    Public LastActivity As DateTime = DateTime.Now

    Public Sub New(ByVal conn As LineConnection)
        Me.Conn = conn
    End Sub

    Public Sub Run()
        Do
            Dim line As String = Nothing, payload() As Byte = Nothing
            If Not Conn.ReadCommand(line, payload) Then Exit Do
            Log("[SB " & Email & "] << " & line)
            Dim keep As Boolean
            SyncLock Gate
                LastActivity = DateTime.Now
                Try
                    keep = Handle(line, payload)
                Catch ex As Exception
                    Log("[SB " & Email & "] error: " & ex.Message)
                    keep = True
                End Try
            End SyncLock
            If Not keep Then Exit Do
        Loop
        SyncLock Gate
            Leave(False)
        End SyncLock
        Conn.Close()
    End Sub

    Public Sub Send(ByVal line As String, Optional ByVal payload() As Byte = Nothing)
        Log("[SB " & Email & "] >> " & line)
        Conn.Send(line, payload)
    End Sub

    ''' <summary>The client id as this member's protocol version writes it in JOI and IRO.</summary>
    Private Function ClientIDFor(ByVal reader As SwitchboardMember) As String
        Dim user As NotificationSession = FindUser(Email)
        Dim id As String = If(user Is Nothing, "0", user.ClientBase)
        Dim other As NotificationSession = FindUser(reader.Email)
        If other IsNot Nothing AndAlso other.Version >= 18 Then id &= ":0"
        Return id
    End Function

    Private Function Handle(ByVal line As String, ByVal payload() As Byte) As Boolean
        Dim p() As String = line.Split(" "c)
        Dim trid As String = If(p.Length > 1, p(1), "0")
        Select Case p(0)
            Case "USR"
                Dim email As String = Nothing
                If Board IsNot Nothing OrElse p.Length < 4 OrElse Not Switchboard.PendingAuth.TryGetValue(p(3), email) _
                    OrElse email.ToLower <> PlainEmail(p(2)).ToLower Then
                    Send("911 " & trid)
                    Return False
                End If
                Switchboard.PendingAuth.Remove(p(3))
                Join(email)
                Board = New Switchboard
                Board.Members.Add(Me)
                Send("USR " & trid & " OK " & p(2) & " " & Name)
            Case "ANS"
                Dim board As Switchboard = Nothing
                Dim email As String = Nothing
                If Me.Board IsNot Nothing OrElse p.Length < 5 OrElse Not Switchboard.Sessions.TryGetValue(p(4), board) _
                    OrElse Not board.Invited.TryGetValue(p(3), email) OrElse email.ToLower <> PlainEmail(p(2)).ToLower Then
                    Send("911 " & trid)
                    Return False
                End If
                board.Invited.Remove(p(3))
                Join(email)
                Dim n As Integer = 0
                For Each m As SwitchboardMember In board.Members
                    n += 1
                    Send("IRO " & trid & " " & n & " " & board.Members.Count & " " & m.Email & " " & m.Name & " " & m.ClientIDFor(Me))
                Next
                Send("ANS " & trid & " OK")
                For Each m As SwitchboardMember In board.Members
                    m.Send("JOI " & Email & " " & Name & " " & ClientIDFor(m))
                Next
                Me.Board = board
                board.Members.Add(Me)
            Case "CAL"
                If Board Is Nothing OrElse p.Length < 3 Then Return False
                Dim callee As NotificationSession = FindUser(p(2))
                If callee Is Nothing OrElse callee.Status Is Nothing OrElse callee.Status = "HDN" _
                    OrElse (ListBits(callee.Email, Email) And 4) <> 0 Then
                    Send("217 " & trid)
                ElseIf Board.Has(callee.Email) Then
                    Send("215 " & trid)
                Else
                    Dim auth As String = NewAuth()
                    Board.Invited(auth) = callee.Email
                    Send("CAL " & trid & " RINGING " & Board.Id)
                    callee.Send("RNG " & Board.Id & " 127.0.0.1:" & SbPort & " CKI " & auth & " " & Email & " " & Name & " U messenger.msn.com")
                End If
            Case "MSG"
                If Board Is Nothing Then Return False
                Dim others As Integer = 0
                For Each m As SwitchboardMember In Board.Members
                    If m IsNot Me Then
                        m.Send("MSG " & Email & " " & Name & " " & payload.Length, payload)
                        others += 1
                    End If
                Next
                If p.Length > 2 AndAlso (p(2) = "A" OrElse p(2) = "D") Then Send(If(others > 0, "ACK ", "NAK ") & trid)
            Case "OUT"
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Takes the name this email has on the notification server.</summary>
    Private Sub Join(ByVal email As String)
        Me.Email = email
        Dim user As NotificationSession = FindUser(email)
        Name = If(user Is Nothing, email, user.Name)
    End Sub

    ''' <summary>Leaves the conversation: the others get BYE (with " 1" when idle). A second call does nothing.</summary>
    Public Sub Leave(ByVal idle As Boolean)
        If Board Is Nothing Then Return
        Dim left As Switchboard = Board
        Board = Nothing
        left.Members.Remove(Me)
        For Each m As SwitchboardMember In left.Members
            m.Send("BYE " & Email & If(idle, " 1", ""))
        Next
        If left.Members.Count = 0 Then Switchboard.Sessions.Remove(left.Id)
        If idle Then
            Log("[SB " & Email & "] timed out")
            Conn.Close()
        End If
    End Sub
End Class
