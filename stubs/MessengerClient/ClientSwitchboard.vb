' Stand-in for the messenger client's conversation with one contact: a switchboard connection that
' it opened (XFR SB, USR, CAL) or answered (RNG, ANS). Messages wait until the contact has joined.
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class ClientSwitchboard
    Public ReadOnly Contact As String
    Public Conn As LineConnection
    Public ReadOnly Members As New List(Of String)
    Private ReadOnly pending As New List(Of KeyValuePair(Of String, Byte()))
    Private ready As Boolean
    Private calling As Boolean

    Public Sub New(ByVal contact As String)
        Me.Contact = contact.ToLower
    End Sub

    ''' <summary>Opens the connection named by XFR and signs in to it with USR.</summary>
    Public Sub Open(ByVal address As String, ByVal auth As String)
        If Connect(address) Then SendLine("USR " & NextTrid() & " " & MyEmail & " " & auth)
    End Sub

    ''' <summary>Answers a RNG: opens the connection it names and joins with ANS.</summary>
    Public Sub Answer(ByVal address As String, ByVal auth As String, ByVal sessionID As String)
        If Connect(address) Then SendLine("ANS " & NextTrid() & " " & MyEmail & " " & auth & " " & sessionID)
    End Sub

    Private Function Connect(ByVal address As String) As Boolean
        Try
            Dim host As String = address.Substring(0, address.LastIndexOf(":"))
            Dim port As Integer = CInt(address.Substring(address.LastIndexOf(":") + 1))
            Conn = New LineConnection(New TcpClient(host, port))
        Catch ex As Exception
            Say("(cannot open the conversation with " & Contact & " at " & address & ": " & ex.Message & ")")
            Forget()
            Return False
        End Try
        Dim t As New Thread(AddressOf Run)
        t.IsBackground = True
        t.Start()
        Return True
    End Function

    Private Sub SendLine(ByVal line As String, Optional ByVal payload() As Byte = Nothing)
        Say(">> " & line)
        If payload IsNot Nothing Then SayPayload(">> ", payload)
        Conn.Send(line, payload)
    End Sub

    ''' <summary>Sends a MSG (type A, N or U) now if the contact is here, else after it joins.</summary>
    Public Sub Post(ByVal type As String, ByVal payload() As Byte)
        pending.Add(New KeyValuePair(Of String, Byte())(type, payload))
        Flush()
    End Sub

    Private Sub Flush()
        If Not ready Then Return
        If Not Members.Contains(Contact) Then
            If Not calling AndAlso pending.Count > 0 Then
                calling = True
                SendLine("CAL " & NextTrid() & " " & Contact)
            End If
            Return
        End If
        For Each message As KeyValuePair(Of String, Byte()) In pending
            SendLine("MSG " & NextTrid() & " " & message.Key & " " & message.Value.Length, message.Value)
        Next
        pending.Clear()
    End Sub

    ''' <summary>Calls another contact into this conversation.</summary>
    Public Sub Invite(ByVal other As String)
        SendLine("CAL " & NextTrid() & " " & other)
    End Sub

    Public Sub Close()
        If Conn IsNot Nothing Then SendLine("OUT")
        Forget()
    End Sub

    Private Sub Forget()
        If Switchboards.ContainsKey(Contact) AndAlso Switchboards(Contact) Is Me Then Switchboards.Remove(Contact)
    End Sub

    Private Sub Run()
        Dim c As LineConnection = Conn
        Do
            Dim line As String = Nothing, payload() As Byte = Nothing
            If Not c.ReadCommand(line, payload) Then Exit Do
            Say("<< " & line)
            If payload IsNot Nothing Then SayPayload("<< ", payload)
            SyncLock Gate
                Handle(line.Split(" "c))
            End SyncLock
        Loop
        c.Close()
        SyncLock Gate
            Forget()
        End SyncLock
        Say("(conversation with " & Contact & " closed)")
    End Sub

    Private Sub Handle(ByVal p() As String)
        Select Case p(0)
            Case "USR"
                ready = True
                calling = True
                SendLine("CAL " & NextTrid() & " " & Contact)
            Case "ANS"
                ready = True
                Flush()
            Case "IRO"
                Members.Add(PlainEmail(p(4)))
                Flush()
            Case "JOI"
                Members.Add(PlainEmail(p(1)))
                If PlainEmail(p(1)) = Contact Then calling = False
                Flush()
            Case "BYE"
                Members.Remove(PlainEmail(p(1)))
            Case "MSG"
            Case Else
                If IsNumeric(p(0)) Then
                    ' An error reply to CAL: the contact cannot be reached now.
                    Say("(" & Contact & " cannot be reached: error " & p(0) & ")")
                    calling = False
                    pending.Clear()
                End If
        End Select
    End Sub
End Class
