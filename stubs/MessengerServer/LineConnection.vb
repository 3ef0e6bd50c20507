' Stand-in helper for the messenger server and client stand-ins (the client links this file): one
' messenger protocol connection, read as lines (CRLF or LF) with a raw payload of a given byte count
' after the lines of the payload commands, and written as CRLF lines.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Class LineConnection
    ''' <summary>Commands whose line ends in a byte count of a payload that follows the line.</summary>
    Public Shared ReadOnly PayloadCommands() As String = {"MSG", "UBX", "UUX", "QRY", "UUN", "RML", "FQY", "UUM", _
        "NFY", "ADL", "NOT", "PUT", "UBN", "GCF", "SDG"}

    Public ReadOnly Client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly writeLock As New Object

    Public Sub New(ByVal client As TcpClient)
        Me.Client = client
        stream = client.GetStream()
    End Sub

    ''' <summary>Reads one line without its line break, or Nothing at the end of the stream.</summary>
    Public Function ReadLine() As String
        Dim bytes As New MemoryStream
        Try
            Do
                Dim b As Integer = stream.ReadByte()
                If b = -1 Then
                    If bytes.Length = 0 Then Return Nothing
                    Exit Do
                End If
                If b = 10 Then Exit Do
                bytes.WriteByte(CByte(b))
            Loop
        Catch ex As Exception
            Return Nothing
        End Try
        Return Encoding.UTF8.GetString(bytes.ToArray()).TrimEnd(ControlChars.Cr)
    End Function

    ''' <summary>The byte count of a payload line ("MSG 4 N 120" gives 120), or -1 for other lines.</summary>
    Public Shared Function PayloadLength(ByVal line As String) As Integer
        Dim fields() As String = line.Split(" "c)
        If fields.Length < 2 OrElse Array.IndexOf(PayloadCommands, fields(0)) < 0 Then Return -1
        Dim length As Integer
        If Integer.TryParse(fields(fields.Length - 1), length) AndAlso length >= 0 Then Return length
        Return -1
    End Function

    ''' <summary>Reads exactly length bytes, or Nothing if the stream ends first.</summary>
    ''' <summary>Reads the next non-empty line and, for a payload command, its bytes. False at the end.</summary>
    Public Function ReadCommand(ByRef line As String, ByRef payload() As Byte) As Boolean
        Do
            line = ReadLine()
            If line Is Nothing Then Return False
        Loop While line = ""
        payload = Nothing
        Dim length As Integer = PayloadLength(line)
        If length >= 0 Then
            payload = ReadPayload(length)
            If payload Is Nothing Then Return False
        End If
        Return True
    End Function

    Public Function ReadPayload(ByVal length As Integer) As Byte()
        Dim buffer(length - 1) As Byte
        Dim done As Integer = 0
        Try
            While done < length
                Dim n As Integer = stream.Read(buffer, done, length - done)
                If n <= 0 Then Return Nothing
                done += n
            End While
        Catch ex As Exception
            Return Nothing
        End Try
        Return buffer
    End Function

    ''' <summary>Writes a line, and the payload after it if there is one. False if the write failed.</summary>
    Public Function Send(ByVal line As String, Optional ByVal payload() As Byte = Nothing) As Boolean
        Try
            SyncLock writeLock
                Dim bytes() As Byte = Encoding.UTF8.GetBytes(line & vbCrLf)
                stream.Write(bytes, 0, bytes.Length)
                If payload IsNot Nothing AndAlso payload.Length > 0 Then stream.Write(payload, 0, payload.Length)
                stream.Flush()
            End SyncLock
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub Close()
        Try
            Client.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
