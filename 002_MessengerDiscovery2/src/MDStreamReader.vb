Imports System.IO
Imports System.Text

''' <summary>
''' Reads a line without its CRLF, then exactly the payload bytes that follow it, from one buffer, so
''' nothing read ahead for a line is lost to the payload.
''' </summary>
Public Class MDStreamReader
    Private ReadOnly mStream As Stream
    Private ReadOnly mBuffer(8191) As Byte
    Private mStart As Integer
    Private mEnd As Integer

    Public Sub New(ByVal stream As Stream)
        mStream = stream
    End Sub

    Private Function Fill() As Boolean
        mStart = 0
        mEnd = mStream.Read(mBuffer, 0, mBuffer.Length)
        Return mEnd > 0
    End Function

    ''' <summary>Returns Nothing at the end of the stream.</summary>
    Public Function ReadLine() As String
        Dim line As New MemoryStream()
        Do
            If mStart >= mEnd AndAlso Not Fill() Then
                If line.Length = 0 Then Return Nothing
                Exit Do
            End If
            Dim b As Byte = mBuffer(mStart)
            mStart += 1
            If b = 10 Then Exit Do
            line.WriteByte(b)
        Loop
        Dim bytes() As Byte = line.ToArray()
        Dim length As Integer = bytes.Length
        If length > 0 AndAlso bytes(length - 1) = 13 Then length -= 1
        Return Encoding.UTF8.GetString(bytes, 0, length)
    End Function

    ''' <summary>Fills the whole buffer, or returns False when the stream ends first.</summary>
    Public Function ReadAbsolute(ByVal buffer() As Byte) As Boolean
        Dim offset As Integer = 0
        While offset < buffer.Length
            If mStart >= mEnd AndAlso Not Fill() Then Return False
            Dim count As Integer = Math.Min(buffer.Length - offset, mEnd - mStart)
            Array.Copy(mBuffer, mStart, buffer, offset, count)
            mStart += count
            offset += count
        End While
        Return True
    End Function
End Class
