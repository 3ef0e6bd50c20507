Imports System.Drawing
Imports System.IO
Imports System.Net.Sockets

Public Class StartTests
    <Fact>
    Public Sub RelaysALineBothWaysAndParsesTheVersion()
        ' Relay fills both ByRef ends: client talks to the relay's client side, server to its
        ' server side, and both time out reads after 5 s; the Nothing values only give the
        ' variables a start value.
        Dim client As TcpClient = Nothing, server As TcpClient = Nothing
        Relay(client, server)
        ' The relay works in CRLF-ended lines, and ReadLine hands back the line without its end,
        ' so the sent text and the expected text differ only by vbCrLf.
        Send(client, "VER 1 MSNP15 CVR0" & vbCrLf)
        Assert.Equal("VER 1 MSNP15 CVR0", ReadLine(server))
        Send(server, "VER 1 MSNP15 CVR0" & vbCrLf)
        Assert.Equal("VER 1 MSNP15 CVR0", ReadLine(client))
        ' After the server's VER reply the version is expected as the number in the MSNP15 token.
        Assert.Equal(15, MDMain.Instance.MSNPVer)
        ' Under MSNP15, events are already allowed after the VER exchange, with no USR line
        ' needed.
        Assert.True(MDMain.Instance.AllowEvents)
        ' MSNP18 allows events from the second "USR x OK ... 1 0" on.
        For Each line As String In {"VER 2 MSNP18 CVR0", "USR 3 OK alice@example.com 1 0", "USR 4 OK alice@example.com 1 0"}
            Send(server, line & vbCrLf)
            Assert.Equal(line, ReadLine(client))
            ' Traced: "VER 2 MSNP18" switches to 18 and gives False, "USR 3 OK" gives False, and
            ' only the second OK line, "USR 4", gives True.
            Assert.Equal(line.StartsWith("USR 4"), MDMain.Instance.AllowEvents)
        Next
    End Sub

    <Fact>
    Public Sub StreamReaderSplitsLineAndPayloadWithoutLosingBytes()
        ' The stream holds a CRLF line, 5 payload bytes, a second line ended by a bare LF, and
        ' then only 2 bytes.
        Dim reader As New MDStreamReader(New MemoryStream(Encoding.UTF8.GetBytes("MSG a b 5" & vbCrLf & "helloUSR 2" & vbLf & "xy")))
        Assert.Equal("MSG a b 5", reader.ReadLine())
        ' In VB, payload(4) has upper bound 4, so it holds 5 bytes, which is the length the MSG
        ' line announces.
        Dim payload(4) As Byte
        Assert.True(reader.ReadAbsolute(payload))
        Assert.Equal("hello", Encoding.UTF8.GetString(payload))
        ' A bare LF also ends a line, and reading the payload before it consumed exactly 5 bytes.
        Assert.Equal("USR 2", reader.ReadLine())
        ' Three bytes are asked for where only "xy" remains, so the read reports False; after
        ' that, ReadLine is expected to give Nothing.
        Dim tooLong(2) As Byte
        Assert.False(reader.ReadAbsolute(tooLong))
        Assert.Null(reader.ReadLine())
    End Sub

    <Fact>
    Public Sub ReplaceParamsPutsTheNewValueAtItsIndex()
        Assert.Equal("XFR 1 SB 127.0.0.1:1864 CKI", Helpers.ReplaceParams(Split("XFR 1 SB 10.0.0.1:1863 CKI", " "), "127.0.0.1:1864", 3))
        ' Replacing the last parameter leaves a trailing space after it, and the test holds that
        ' exact output.
        Assert.Equal("MSG x ", Helpers.ReplaceParams(Split("MSG a", " "), "x", 1))
        ' An index past the end of the array, 5 of 2, returns the line unchanged.
        Assert.Equal("MSG a", Helpers.ReplaceParams(Split("MSG a", " "), "x", 5))
    End Sub

    <Fact>
    Public Sub MessageIsParsedAndRebuiltWithItsNewLength()
        Dim body As String = "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & "X-MMS-IM-Format: FN=Segoe%20UI; EF=B; CO=0; PF=22" & vbCrLf & vbCrLf & "hi"
        ' body.Length counts characters, but this body is all ASCII, so the count equals its UTF-8
        ' byte count.
        Dim m As New Message("MSG bob@example.com Bob " & body.Length, Encoding.UTF8.GetBytes(body))
        Assert.Equal(Message.ContentType.Text_Plain, m.Type)
        Assert.Equal("bob@example.com", m.FromEmail)
        Assert.Equal("hi", m.DecodedMessage)
        ' The FN value "Segoe%20UI" comes back percent-decoded.
        Assert.Equal("Segoe UI", m.Font)
        m.DecodedMessage = "hello é"
        m.FontEffect = "U"
        Dim rebuilt As String = Encoding.UTF8.GetString(m.Bytes())
        Assert.EndsWith(vbCrLf & vbCrLf & "hello é", rebuilt)
        Assert.Contains("EF=U;", rebuilt)
        ' "é" is two UTF-8 bytes, so the rebuilt header must count bytes; a character count would
        ' be one short.
        Assert.Equal("MSG bob@example.com Bob " & Encoding.UTF8.GetByteCount(rebuilt), m.PayloadHeader())
        m.ChatName = "Room"
        ' Writing ChatName back as its own read value must keep "Room", so reading and writing are
        ' each other's inverse.
        m.ChatName = m.ChatName
        Assert.Equal("Room", m.ChatName)
        ' A message the program makes up counts its payload in bytes too.
        Dim made() As String = Helpers.GenerateRecvMessage("N", "100", "é", "0", "", "Verdana").Split({vbCrLf}, 2, StringSplitOptions.None)
        ' The payload here is "é", and the header's last field is again its UTF-8 byte count, not
        ' its length in characters.
        Assert.Equal("MSG 100 N " & Encoding.UTF8.GetByteCount(made(1)), made(0))
    End Sub

    <Fact>
    Public Sub CopyDirectoryReportsASubfolderItCouldNotCopy()
        ' A GUID in "N" format gives a unique folder name, and the target sits beside it with
        ' "-copy" added.
        Dim source As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), target As String = source & "-copy"
        Directory.CreateDirectory(Path.Combine(source, "sub"))
        File.WriteAllText(Path.Combine(source, "sub", "a.txt"), "new")
        Directory.CreateDirectory(Path.Combine(target, "sub"))
        File.WriteAllText(Path.Combine(target, "sub", "a.txt"), "old")
        ' With False as the third argument, the existing sub\a.txt in the target is not replaced,
        ' and the call is expected to report False for that subfolder.
        Assert.False(Helpers.CopyDirectory(source, target, False))
        ' With True the same copy succeeds and overwrites the file, which the next line checks.
        Assert.True(Helpers.CopyDirectory(source, target, True))
        Assert.Equal("new", File.ReadAllText(Path.Combine(target, "sub", "a.txt")))
        Directory.Delete(source, True) : Directory.Delete(target, True)
    End Sub

    <Fact>
    Public Sub AnAnimationWhoseImageIsMissingCanBeShownAndHidden()
        OnUi(Sub()
                 Dim f As New Form
                 ' The image name "missing" is expected to be absent; the test passes if switching
                 ' Visible on and off throws nothing.
                 Dim a As New MDAnimation(f, "Facebook", "missing", 6, 2)
                 a.Visible = True
                 a.Visible = False
                 f.Dispose()
             End Sub)
    End Sub

    <Fact>
    Public Sub AHiddenLabelTakesNoClick()
        OnUi(Sub()
                 ' A manual position fixes where the form sits, so client point (10, 10) maps to a
                 ' known spot on screen.
                 Dim f As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100)}
                 f.Show()
                 ' The label's rectangle, 0,0 to 200x50, covers point (10, 10), where both the
                 ' cursor and the click are placed.
                 Dim l As New MDLabel2(f, New Rectangle(0, 0, 200, 50), "x", f.Font, Brushes.Black)
                 Dim clicks As Integer = 0
                 AddHandler l.Click, Sub() clicks += 1
                 Cursor.Position = f.PointToScreen(New Point(10, 10))
                 ' OnClick is not public on Control, so it is reached by reflection to raise the
                 ' form's Click without real mouse input.
                 Dim click As Action = Sub() GetType(Form).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0)})
                 click()
                 l.Visible = False
                 click()
                 f.Close()
                 ' Only the first click, made while the label was visible, is expected to reach
                 ' its handler.
                 Assert.Equal(1, clicks)
             End Sub)
    End Sub
End Class
