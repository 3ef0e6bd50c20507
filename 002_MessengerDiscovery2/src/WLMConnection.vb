' Sits between a Messenger client socket and the server socket and relays protocol lines both ways
' through DataParser, which can inspect or change them. StartTransferTheads starts one background
' thread per direction. Each thread reads lines, and for a command whose last token is a byte
' count it first reads that many payload bytes, then parses and forwards both. Any read or write
' failure leads to CloseConnections, which shuts both sockets once and sets them to Nothing so
' later writes fail quietly. The Send methods let the rest of the program and plugins inject lines
' or MIME-framed messages toward either side.
Imports System.Threading
Imports System.Text
Imports System.IO
Imports MessengerDiscovery2Core
Imports System.Net.Sockets

    ''' <summary>Holds the data for a WLM connection. Used to pass the connection to plugins.</summary>
Public Class WLMConnection
    Public WLMClientThread As Thread
    Public WLMClient As TcpClient
    Public WLMServerThread As Thread
    Public WLMServer As TcpClient
    Public Index As Integer
#Region "Initializing variables"
    ''' <summary>
    ''' Server commands that can carry a payload; the client list has the same entries plus QRY. A
    ''' listed command is treated as having a payload only when its last token is numeric.
    ''' </summary>
    Private szServerPayloadCommands() As String = {"MSG", "UBX", "UUX", "UUN", "RML", "FQY", "UUM", "NFY", "ADL", _
        "NOT", "PUT", "UBN", "GCF", "SDG"}
    Private szClientPayloadCommands() As String = {"MSG", "UBX", "UUX", "QRY", "UUN", "RML", "FQY", "UUM", "NFY", _
        "ADL", "NOT", "PUT", "UBN", "GCF", "SDG"}
    Friend Parser As DataParser
    ''' <summary>
    ''' Used in the header of MSG lines sent to the client.
    ''' </summary>
    Friend strEmail As String
    Friend strFriendlyNameHex As String
    Public ReadOnly Members As New List(Of Contact)
    Public ReadOnly Properties As New Hashtable
#End Region
    ''' <summary>
    ''' Lets CloseConnections run its body only once, whichever thread fails first.
    ''' </summary>
    Dim Closed As Boolean
    Public Sub CloseConnections()
        If Closed Then Return
        Closed = True
        Try
            Try
                WLMClient.Close()
            Catch ex As Exception
            End Try
            Try
                WLMServer.Close()
            Catch ex As Exception
            End Try
            ' Sign-out is raised only when this is the program's main connection.
            If MDMain.Instance.MainConnection Is Me Then MessengerEvents.RaiseSignOut()
        Catch ex As Exception
        End Try
        ' With both fields Nothing, any later write throws, reaches its Catch and calls back here,
        ' where the Closed check returns at once.
        WLMClient = Nothing
        WLMServer = Nothing 'So ServerWrite() doesnt attempt to write anymore
    End Sub

    Public Sub New(ByVal WMclient As TcpClient, ByVal WMserver As TcpClient)
        WLMClient = WMclient
        WLMServer = WMserver
        Parser = New DataParser(Me)
    End Sub

    Public Sub StartTransferTheads()
        Try
            WLMClientThread = New Thread(AddressOf ClientReceiver)
            ' Background threads, so an open connection does not keep the process alive on exit.
            WLMClientThread.IsBackground = True
            WLMClientThread.Name = "WLMClientThread"
            WLMClientThread.Start()
            WLMServerThread = New Thread(AddressOf ServerReceiver)
            WLMServerThread.IsBackground = True
            WLMServerThread.Name = "WLMServerThread"
            WLMServerThread.Start()
        Catch ex As Exception
            Console.WriteLine("Major problem.. " & ex.Message)
        End Try
    End Sub

    Public Sub ServerWriteLine(ByVal strData As String)
#If DEBUG Then
        Console.WriteLine("SERVER: " & strData)
#End If
        Try
            ' A new writer is made for each call and flushed but not disposed, because disposing
            ' it would close the shared network stream.
            Dim objStreamWriter As New StreamWriter(WLMServer.GetStream)
            objStreamWriter.WriteLine(strData)
            objStreamWriter.Flush()
        Catch ex As Exception
            ' Any write failure closes both directions.
            CloseConnections()
        End Try
    End Sub

    Public Sub ServerWriteBytes(ByVal bBytes As Byte())
#If DEBUG Then
        Console.WriteLine("SERVER + binary data")
#End If
        Try
            Dim nsStream As NetworkStream = WLMServer.GetStream()
            nsStream.Write(bBytes, 0, bBytes.Length)
            nsStream.Flush()
        Catch ex As Exception
            CloseConnections()
        End Try
    End Sub

    Public Sub ClientWriteLine(ByVal strData As String)
#If DEBUG Then
        Console.WriteLine("CLIENT: " & strData)
#End If
        Try
            Dim objStreamWriter As New StreamWriter(WLMClient.GetStream)
            objStreamWriter.WriteLine(strData)
            objStreamWriter.Flush()
        Catch ex As Exception
            CloseConnections()
        End Try
    End Sub

    Public Sub ClientWriteBytes(ByVal bBytes As Byte())
#If DEBUG Then
        Console.WriteLine("CLIENT + binary data")
#End If
        Try
            Dim nsStream As NetworkStream = WLMClient.GetStream()
            nsStream.Write(bBytes, 0, bBytes.Length)
            nsStream.Flush()
        Catch ex As Exception
            CloseConnections()
        End Try
    End Sub

    Private Sub ClientReceiver()
        Try
            Dim streamreader As New MDStreamReader(WLMClient.GetStream)
            ' A first byte of 4 starts a block that is copied raw to the server up to and
            ' including the next 0 byte before line reading begins; any other first byte is the
            ' first character of the first line.
            Dim firstByte As Byte = CByte(WLMClient.GetStream.ReadByte)
            Dim strData As String = Nothing
            If firstByte = 4 Then
                While firstByte <> 0
                    WLMServer.GetStream.WriteByte(firstByte)
                    firstByte = CByte(WLMClient.GetStream.ReadByte)
                End While
                WLMServer.GetStream.WriteByte(firstByte)
                strData = streamreader.ReadLine
            Else
                strData = ChrW(firstByte) & streamreader.ReadLine
            End If
            ' In VB an empty string equals Nothing, so a blank line ends the relay just as the end
            ' of the stream does.
            Do Until strData = Nothing
                If Array.IndexOf(szClientPayloadCommands, Microsoft.VisualBasic.Left(strData, 3)) >= 0 Then
                    ' Takes the text from the last space on, e.g. "MSG 1 N 120" gives " 120";
                    ' IsNumeric accepts the leading space, and the expression below yields 120
                    ' bytes.
                    Dim Lenght As String = strData.Substring(strData.LastIndexOf(" "))
                    If IsNumeric(Lenght) Then
                        Dim bDataChunk() As Byte = ReadPayload(streamreader, CInt(CDbl(Lenght) - 1) + 1)
                        ' The stream ended inside a payload; leaving the loop closes the
                        ' connection.
                        If bDataChunk Is Nothing Then Exit Do
                        Parser.ParseOutgoingPayLoad(strData, bDataChunk)
                        ' The parser can clear the line to drop the message, and then neither the
                        ' header nor the payload reaches the server.
                        If strData <> Nothing Then
                            ServerWriteLine(strData)
                            ServerWriteBytes(bDataChunk)
                        End If
                    Else
                        Parser.ParseOutgoing(strData)
                        ServerWriteLine(strData)
                    End If
                Else
                    Parser.ParseOutgoing(strData)
                    ' A line the parser dropped (an undone idle status) is not sent as a blank line.
                    If strData <> Nothing Then ServerWriteLine(strData)
                End If
                strData = streamreader.ReadLine()
            Loop
            CloseConnections()
        Catch ex As Exception
            CloseConnections()
        End Try
    End Sub

    Private Sub ServerReceiver()
        Try
            Dim streamreader As New MDStreamReader(WLMServer.GetStream)
            Dim firstByte As Byte = CByte(WLMServer.GetStream.ReadByte)
            Dim strData As String
            ' A first byte of 0 is forwarded together with the next seven bytes, eight in all,
            ' before line reading begins.
            If firstByte = 0 Then
                WLMClient.GetStream.WriteByte(firstByte)
                For i As Integer = 0 To 6
                    WLMClient.GetStream.WriteByte(CByte(WLMServer.GetStream.ReadByte))
                Next
                strData = streamreader.ReadLine
            Else
                strData = ChrW(firstByte) & streamreader.ReadLine
            End If
            Do Until strData = Nothing
                If Array.IndexOf(szServerPayloadCommands, Microsoft.VisualBasic.Left(strData, 3)) >= 0 Then
                    Dim Lenght As String = strData.Substring(strData.LastIndexOf(" "))
                    If IsNumeric(Lenght) Then
                        Dim bDataChunk() As Byte = ReadPayload(streamreader, CInt(CDbl(Lenght) - 1) + 1)
                        ' Return still runs the Finally below, so the connection closes just as on
                        ' the client side.
                        If bDataChunk Is Nothing Then Return
                        Parser.ParseIncommingPayLoad(strData, bDataChunk)
                        If strData <> Nothing Then
                            ClientWriteLine(strData)
                            ClientWriteBytes(bDataChunk)
                        End If
                    Else
                        Parser.ParseIncomming(strData)
                        ClientWriteLine(strData)
                    End If
                Else
                    Parser.ParseIncomming(strData)
                    ClientWriteLine(strData)
                End If
                strData = streamreader.ReadLine()
            Loop
        Catch
        Finally
            CloseConnections()
        End Try
    End Sub

    ''' <summary>
    ''' Reads exactly length bytes in pieces of at most 65536, e.g. 150000 is read as 65536, 65536
    ''' and 18928. A length of zero gives an empty array, and a stream that ends early gives
    ''' Nothing.
    ''' </summary>
    Private Shared Function ReadPayload(ByVal reader As MDStreamReader, ByVal length As Integer) As Byte()
        If length < 0 Then Throw New ArgumentOutOfRangeException("length")
        Dim buffer As New MemoryStream()
        Dim remaining As Integer = length
        While remaining > 0
            Dim chunk(Math.Min(remaining, 65536) - 1) As Byte
            If reader.ReadAbsolute(chunk) = False Then Return Nothing
            buffer.Write(chunk, 0, chunk.Length)
            remaining -= chunk.Length
        End While
        Return buffer.ToArray()
    End Function

    Public Sub SendClientData(ByVal strData As String)
        ClientWriteLine(strData)
    End Sub

    Public Sub SendServerData(ByVal strData As String)
        ServerWriteLine(strData)
    End Sub

    Public Sub SendActionMessage(ByVal strMessageData As String, ByVal ToClient As Boolean, ByVal ToServer As Boolean)
        Try
            ' Protocol version 18 sends the text as an ordinary message in Verdana, with the
            ' user's e-mail as nickname; other versions wrap it in a datacast MIME block.
            If MDMain.Instance.MSNPVer = 18 Then
                SendMessage(strMessageData, "Verdana", "FF", "", CurrentUser.Email, ToClient, ToServer, "22", False)
            Else
                Dim strMessage As String
                strMessage = "MIME-Version: 1.0" & ControlChars.CrLf
                strMessage &= "Content-Type: text/x-msnmsgr-datacast" & ControlChars.CrLf
                strMessage &= "PlugIn-Context: 1" & ControlChars.CrLf & ControlChars.CrLf
                strMessage &= "ID: 4" & ControlChars.CrLf
                strMessage &= "Data: " & strMessageData & ControlChars.CrLf & ControlChars.CrLf & ControlChars.CrLf

                Dim MSGEncoding As New System.Text.UTF8Encoding()
                ' The header counts UTF-8 bytes, not characters, so the receiver reads the whole
                ' body; e.g. "é" counts as 2.
                Dim bCachedBytes As Byte() = MSGEncoding.GetBytes(strMessage)

                If ToServer Then
                    ' The server-bound header has the fixed form MSG 100 N followed by the length,
                    ' while the client-bound one names the sender by strEmail and
                    ' strFriendlyNameHex.
                    ServerWriteLine("MSG 100 N " & bCachedBytes.Length.ToString)
                    ServerWriteBytes(MSGEncoding.GetBytes(strMessage))
                End If
                If ToClient Then
                    ClientWriteLine("MSG " & strEmail & " " & strFriendlyNameHex & " " & bCachedBytes.Length.ToString)
                    ClientWriteBytes(MSGEncoding.GetBytes(strMessage))
                End If
            End If
        Catch ex As Exception
            MsgBox("SendActionMessage error:" & vbNewLine & ex.Message)
        End Try
    End Sub

    Public Sub SendMessage(ByVal strMessage As String, ByVal strFontName As String, ByVal strFontColorBGR As String, _
                            ByVal strFontEffect As String, ByVal strNickName As String, ByVal ToClient As Boolean, _
                            ByVal ToServer As Boolean, Optional ByVal strFontPitch As String = "22", Optional ByVal RightAlign As Boolean = False)
        Try
            If IsNothing(strFontColorBGR) Then _
                strFontColorBGR = "00"
            Dim tmpRight As String = ""
            If RightAlign Then
                tmpRight = "; RL=1"
            End If
            Dim strCompleteMessage As String = "MIME-Version: 1.0" & ControlChars.CrLf & _
           "Content-Type: text/plain; charset=UTF-8" & ControlChars.CrLf & _
           "X-MMS-IM-Format: FN=" & Replace(strFontName, " ", "%20") & "; EF=" & strFontEffect & "; CO=" & strFontColorBGR & "; PF=" & strFontPitch & tmpRight & ControlChars.CrLf
            ' A blank line must separate the headers from the body: with a nickname it follows the
            ' P4-Context header, and without one a lone CRLF supplies it.
            If strNickName IsNot Nothing Then strCompleteMessage &= "P4-Context: " & strNickName & ControlChars.CrLf & ControlChars.CrLf Else strCompleteMessage &= ControlChars.CrLf
            strCompleteMessage &= strMessage

            Dim MSGEncoding As New System.Text.UTF8Encoding()
            Dim bCachedBytes As Byte() = MSGEncoding.GetBytes(strCompleteMessage)
            If ToServer Then
                ServerWriteLine("MSG 100 N " & bCachedBytes.Length.ToString)
                ServerWriteBytes(bCachedBytes)
            End If
            If ToClient Then
                ClientWriteLine("MSG " & strEmail & " " & strFriendlyNameHex & " " & bCachedBytes.Length.ToString)
                ClientWriteBytes(bCachedBytes)
            End If
        Catch ex As Exception
            ' Errors are shown in two message boxes, first the text and then the stack trace, and
            ' any send still pending in this call is skipped.
            MsgBox("SendMessage error:" & vbNewLine & ex.Message)
            MsgBox(ex.StackTrace)
        End Try
    End Sub
End Class
