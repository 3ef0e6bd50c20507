' Shared helpers for a messenger tool. They pull fields out of protocol header and format text,
' build MSG payloads whose length is a UTF-8 byte count, strip bracket tags and dot-prefixed
' formatting from message text, and wrap Base64 and URL encoding. Other helpers call Win32 through
' the imports declared below to round a form, show it on top without taking focus, toggle Scroll
' Lock and play a WAV file. No member keeps state between calls. RemoveMSGPlusCode is private and
' is reached only through RemoveBBCode, which hands it its output.
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Public Class Helpers

    Declare Function IsBadWritePtr Lib "kernel32.dll" Alias "IsBadWritePtr" (ByVal Source As Integer, ByVal Length As Integer) As Integer

    <DllImport("Gdi32.dll")>
    Private Shared Function CreateRoundRectRgn(ByVal nLeftRect As Integer, ByVal nTopRect As Integer, ByVal nRightRect As Integer, ByVal nBottomRect As Integer, ByVal nWidthEllipse As Integer, ByVal nHeightEllipse As Integer) As IntPtr
    End Function
    <DllImport("user32.dll")>
    Private Shared Function SetWindowRgn(ByVal hWnd As IntPtr, ByVal hRgn As IntPtr, ByVal bRedraw As Boolean) As Integer
    End Function
    <DllImport("gdi32.dll")>
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function
    Private Declare Auto Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As UInteger) As Boolean
    Private Declare Auto Function ShowWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Boolean


    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Private Declare Auto Function PlaySound Lib "winmm.dll" (ByVal lpszSoundName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Win32 flag values passed to ShowWindow, SetWindowPos, keybd_event and PlaySound in the
    ''' helpers below.
    ''' </summary>
    Private Const SW_SHOWNOACTIVATE As Integer = 4
    Private Const HWND_TOPMOST As Integer = -1
    Private Const SWP_NOACTIVATE As UInteger = &H10
    Private Const VK_SCROLL As Integer = &H91
    Private Const KEYEVENTF_EXTENDEDKEY As Integer = &H1
    Private Const KEYEVENTF_KEYUP As Integer = &H2
    Private Const SND_ASYNC As Integer = &H1
    Private Const SND_NODEFAULT As Integer = &H2

#Region "Dim SharedVars"

    Public Shared Function MSGFormatProperty(ByRef strFormat As String, ByVal strProperty As String) As String
        ' A null format or property name gives Nothing, and so does a property that is not
        ' present.
        If strFormat Is Nothing OrElse strProperty Is Nothing Then Return Nothing
        Try
            If strFormat.IndexOf(strProperty & "=") = -1 Then Return Nothing
            ' The +3 skips a two-character name and its "=". With "FN=Arial; EF=B; CO=0" and "EF",
            ' the match sits at 10, so the value starts at 13 as "B; CO=0" and is then cut at the
            ' first ";" to "B".
            Dim value As String = strFormat.Substring(strFormat.IndexOf(strProperty & "=") + 3)
            If value.IndexOf(";") <> -1 Then value = value.Substring(0, value.IndexOf(";"))
            Return value
        Catch ex As Exception
            MsgBox("Error in MSGFormatProperty:" & vbCrLf & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Shared Function ParseEmail(strEmail As String) As String
        Dim val As String = strEmail
        ' Split(":")(1) keeps only the text between the first and second colon, and the ";" split
        ' then keeps what comes before the first semicolon, so "1:abc;def" gives "abc". Text with
        ' neither character is returned whole.
        If val.Contains(":") Then val = val.Split(":")(1)
        If val.Contains(";") Then val = val.Split(";")(0)
        Return val
    End Function

    Public Shared Function ResFile(strName As String, strFile As String) As String
        ' The parts are joined with forward slashes whatever the platform.
        Return MDMain.DataPath & "/" & strName & "/" & strFile
    End Function

    Public Shared Function MSGHeaderProperty(ByRef strMSGHeader As String, ByVal strProperty As String) As String
        Try
            ' The value is what follows the first space on the line where the property name is
            ' found. With "...\r\nP4-Context: Bob\r\n" and "P4-Context", the line is cut to
            ' "P4-Context: Bob" and "Bob" is returned. A line with no space gives Nothing.
            Dim pos As Long = strMSGHeader.IndexOf(strProperty)
            If pos > 0 Then
                Dim value As String = strMSGHeader.Substring(pos)
                pos = value.IndexOf(vbCrLf)
                If pos > 0 Then value = Left(value, pos)
                pos = value.IndexOf(" ")
                If pos > 0 Then
                    value = value.Substring(pos + 1)
                    Return value
                End If
            End If
            Return Nothing
        Catch ex As Exception
            MsgBox("Error in MSGHeaderProperty:" & vbCrLf & ex.Message)
            Return Nothing
        End Try
    End Function

    Public Shared Function getUserId(ByRef sSigninName As String) As Double
        If sSigninName Is Nothing Then Return 0
        Dim ret As Double = 0
        ' A rolling hash of the lower-cased name, ret = ret * 101 + character code, held below
        ' 4294967296 at each step. For "ab": 0 * 101 + 97 = 97, then 97 * 101 + 98 = 9895.
        For x As Short = 1 To Len(sSigninName)
            ret = CToLong(ret * 101)
            ret = CToLong(ret + Asc(LCase(Mid(sSigninName, x, 1))))
        Next
        Return ret
    End Function

    Private Shared Function CToLong(ByRef d As Double) As Double
        Dim l As Double = d
        ' The value is reduced by repeated subtraction of 4294967296 (2^32), so the loop runs once
        ' for each multiple of 2^32 it is over.
        Do While l > 4294967296
            l -= 4294967296
        Loop
        Return l
    End Function

    Public Shared Function URLDecode(ByVal StringToDecode As String) As String
        If String.IsNullOrEmpty(StringToDecode) Then
            Return StringToDecode
        End If
        ' HttpUtility.UrlDecode also turns "+" into a space and reads %XX sequences as UTF-8
        ' bytes.
        Return System.Web.HttpUtility.UrlDecode(StringToDecode, System.Text.Encoding.UTF8)
    End Function

    Public Shared Function URLEncode(ByVal StringToEncode As String) As String
        If String.IsNullOrEmpty(StringToEncode) Then
            Return StringToEncode
        End If
        ' Only spaces are encoded; every other character passes through as is.
        Return StringToEncode.Replace(" ", "%20")
    End Function

    Public Shared Function Base64Decode(ByVal StringToDecode As String) As String
        If String.IsNullOrEmpty(StringToDecode) Then
            Return StringToDecode
        End If
        Dim decbuff() As Byte
        ' Input that is not valid Base64 makes Convert.FromBase64String throw a FormatException,
        ' and nothing here catches it.
        decbuff = Convert.FromBase64String(StringToDecode)
        Return System.Text.Encoding.UTF8.GetString(decbuff)
    End Function

    Public Shared Function Base64Encode(ByVal StringToEncode As String) As String
        If String.IsNullOrEmpty(StringToEncode) Then
            Return StringToEncode
        End If
        Dim encbuff() As Byte
        encbuff = System.Text.Encoding.UTF8.GetBytes(StringToEncode)
        Return Convert.ToBase64String(encbuff)
    End Function

    Public Shared Function Base64EncodeUnicode(ByVal StringToEncode As String) As String
        If String.IsNullOrEmpty(StringToEncode) Then
            Return StringToEncode
        End If
        Dim encbuff() As Byte
        ' The bytes are UTF-16 little-endian, so each character takes at least two bytes before
        ' encoding, unlike the UTF-8 overload above.
        encbuff = System.Text.Encoding.Unicode.GetBytes(StringToEncode)
        Return Convert.ToBase64String(encbuff)
    End Function

    Public Shared Function Base64Encode(ByVal BytesToEncode As Byte()) As String
        Dim strReturnString As String = Nothing
        ' Null and empty arrays give Nothing, not an empty string.
        If BytesToEncode Is Nothing OrElse BytesToEncode.Length = 0 Then Return strReturnString
        strReturnString = Convert.ToBase64String(BytesToEncode)
        Return strReturnString
    End Function

#End Region

    Public Shared Sub MakeFormRound(ByVal f As Form, ByVal radius As Single)
        ' The region spans the whole window, with its right and bottom bounds one past the size.
        ' The radius is used for both the width and the height of the corner ellipse.
        Dim rgn As IntPtr = CreateRoundRectRgn(0, 0, f.Width + 1, f.Height + 1, radius, radius)
        ' Once set, the region belongs to the window; it is freed here only if setting it failed.
        If SetWindowRgn(f.Handle, rgn, True) = 0 Then DeleteObject(rgn)
    End Sub

    Public Shared Sub ShowInactiveTopmost(frm As Form)
        ' The window is shown first without activation, and only then raised into the topmost band
        ' at its current bounds. SWP_NOACTIVATE keeps focus with whatever window had it.
        ShowWindow(frm.Handle, SW_SHOWNOACTIVATE)
        SetWindowPos(frm.Handle, HWND_TOPMOST, frm.Left, frm.Top, frm.Width, frm.Height, SWP_NOACTIVATE)
    End Sub

    ''' <summary>
    ''' Scales the rectangle down, keeping its proportions and its top-left corner, so that neither
    ''' side is longer than max. A rectangle that fits already is left as it is.
    ''' </summary>
    Public Shared Sub ResizeRect(ByRef r As Rectangle, ByVal max As Long)
        Dim longest As Integer = Math.Max(r.Width, r.Height)
        If longest <= max Then Exit Sub
        ' With a 400 x 200 rectangle and max 100, longest is 400, so the width becomes 100 and the
        ' height 50. The division is floating point and CInt rounds the result.
        r.Width = CInt(r.Width * max / longest)
        r.Height = CInt(r.Height * max / longest)
    End Sub

    Public Shared Sub OpenURL(URL As String)
        Try
            ' Any failure of the first start, whatever its cause, falls through to xdg-open with
            ' the URL in quotes. A failure of that second attempt is swallowed, so the method
            ' never throws.
            Process.Start(URL)
        Catch ex As Exception
            ' Mono's shell execute finds the desktop's opener on the PATH but does not run it, so
            ' it is run here.
            Try
                Process.Start("xdg-open", """" & URL & """")
            Catch
            End Try
        End Try
    End Sub

    Public Shared Sub OpenBuyUrl()
        ' Goes through OpenURL, so the same fallback applies.
        OpenUrl("https://www.paypal.com/cgi-bin/webscr?cmd=_xclick&business=YOUR_MERCHANT_ID&lc=NZ&item_name=MessengerDiscovery&amount=2%2e99&currency_code=USD&button_subtype=services&no_note=1&no_shipping=1&rm=1&return=http%3a%2f%2fvendor%2eexample%2fbegin%2ddownload%2f&cancel_return=http%3a%2f%2fvendor%2eexample%2fdownload%2f&bn=PP%2dBuyNowBF%3abtn_buynowCC_LG%2egif%3aNonHosted")
    End Sub

    Public Shared Sub FakeRecvMessage(Connection As WLMConnection, strMessage As String, Optional strFontColor As String = "0", Optional strFontEffect As String = "", Optional strFont As String = "Verdana", Optional strFakeNick As String = "")
        ' Uses the connection's own friendly name and email as the sender fields and passes the
        ' text to SendClientData.
        Connection.SendClientData(GenerateRecvMessage(Connection.strFriendlyNameHex, Connection.strEmail, strMessage, strFontColor, strFontEffect, strFont, strFakeNick))
    End Sub

    Public Shared Sub FakeSendMessage(Connection As WLMConnection, strMessage As String, Optional strFontColor As String = "0", Optional strFontEffect As String = "", Optional strFont As String = "Verdana", Optional strFakeNick As String = "")
        ' Puts "100" in the email slot and "N" in the nickname slot, so the line begins "MSG 100
        ' N", and passes the text to SendServerData.
        Connection.SendServerData(GenerateRecvMessage("N", "100", strMessage, strFontColor, strFontEffect, strFont, strFakeNick))
    End Sub

    ''' <summary>
    ''' The length after the email and nickname counts every UTF-8 byte after the first CRLF. With
    ''' font Verdana, an empty effect, colour 0, no custom nick and the message "hi", the headers
    ''' and blank line take 109, so the line reads "MSG &lt;Email&gt; &lt;nickname&gt; 111".
    ''' </summary>
    Public Shared Function GenerateRecvMessage(nickname As String, Email As String, Message As String,
                    fontcolor As String, Effect As String, font As String,
                    Optional custnick As String = "") As String
        'make sure font color is valid
        If Len(fontcolor) = 0 Then fontcolor = "0"
        'create header
        GenerateRecvMessage = "MIME-Version: 1.0" & vbCrLf & "Content-Type: text/plain; charset=UTF-8" & vbCrLf & "X-MMS-IM-Format: FN=" & Replace(font, " ", "%20") & "; EF=" & Effect & "; CO=" & fontcolor & "; PF=31" & vbCrLf
        'get nick
        If Len(custnick) = 0 Then
            'no custom nick
            GenerateRecvMessage = GenerateRecvMessage & vbCrLf
        Else
            'custom nick
            GenerateRecvMessage = GenerateRecvMessage & "P4-Context: " & custnick & vbCrLf & vbCrLf
        End If
        GenerateRecvMessage = GenerateRecvMessage & Message
        'add header
        GenerateRecvMessage = "MSG " & Email & " " & nickname & " " & Text.Encoding.UTF8.GetByteCount(GenerateRecvMessage) & vbCrLf & GenerateRecvMessage
    End Function

    ''' <summary>
    ''' Here we are (was easier than I thought :P)
    ''' </summary>
    ''' <param name="strBBCode">String to parse</param>
    ''' <returns>String de-bbcoded</returns>
    ''' <remarks>Can't guarentee for accuracy etc.</remarks>
    Public Shared Function RemoveBBCode(ByRef strBBCode As String) As String
        ' Text without both "[" and "]" is returned untouched, and the dot-code pass below is
        ' skipped as well.
        If String.IsNullOrEmpty(strBBCode) Then Return strBBCode
        If Not strBBCode.Contains("[") Then Return strBBCode
        If Not strBBCode.Contains("]") Then Return strBBCode
        Dim i As Short
        Dim sb As New Text.StringBuilder

        Try
            Dim j As Short = 0
            For i = 0 To strBBCode.Length - 1
                j += 1
                ' j counts loop passes, not characters, because jumps to "]" skip ahead. Once it
                ' passes 255, the original text is returned with nothing stripped and no dot-code
                ' pass.
                If j > 255 Then Return strBBCode
                If strBBCode.Substring(i, 1) = "[" Then
                    'we are at the start of something whether a smiley or bb code
                    If strBBCode.Length <= i + 1 Then 'this is the last char so don't even bother
                        sb.Append(strBBCode.Substring(i, 1))
                    Else
                        Select Case strBBCode.Substring(i, 1)
                            Case "["
                                Select Case strBBCode.Substring(i + 1, 1).ToLower
                                    ' Any bracket whose first letter is a, c, b, i or u (either
                                    ' case), or "/", is dropped through its "]". "[b]hi[/b]"
                                    ' becomes "hi", "[about]" is dropped as well, and "[x]" stays.
                                    Case "a", "c", "b", "i", "u", "/"
                                        'this is bbcode, either way lets just skip over to the ending ]
                                        Dim e As Short = strBBCode.IndexOf("]", i + 1)
                                        If e = -1 Then 'no end, only the [ is skipped
                                        Else
                                            i = e
                                        End If
                                    Case Else
                                        'rare instance we actually have [ in our message, simply redraw
                                        sb.Append(strBBCode.Substring(i, 1))
                                End Select
                            Case Else
                                'rare instance we actually have our secret keys in our message, simply redraw
                                sb.Append(strBBCode.Substring(i, 1))
                        End Select
                    End If
                Else
                    'rare instance we actually have our secret keys in our message, simply redraw
                    sb.Append(strBBCode.Substring(i, 1))
                End If
            Next
            ' Only a fully scanned string goes on to the dot-code pass. Any exception returns the
            ' untouched input.
            Return RemoveMSGPlusCode(sb.ToString)
        Catch ex As Exception
        End Try
        Return strBBCode

    End Function

    Private Shared Function RemoveMSGPlusCode(ByRef strMsgplugCode As String) As String
        If String.IsNullOrEmpty(strMsgplugCode) Then Return strMsgplugCode
        ' Text without "·" is returned as is.
        If Not strMsgplugCode.Contains("·") Then Return strMsgplugCode

        Dim i As Short
        Dim sb As New Text.StringBuilder


        Try
            Dim j As Short
            For i = 0 To strMsgplugCode.Length - 1
                j += 1
                If j > 255 Then Return strMsgplugCode

                If strMsgplugCode.Substring(i, 1) = "·" Then
                    'we are at the start of something whether a smiley or bb code
                    If strMsgplugCode.Length <= i + 2 Then
                        'this is the last char, can't read the code so don't bother
                        sb.Append(strMsgplugCode.Substring(i, 1))
                    Else
                        Select Case strMsgplugCode.Substring(i, 1)
                            Case "·"
                                Select Case strMsgplugCode.Substring(i + 1, 1)
                                    ' Both the "·" and the character after it are dropped: i moves
                                    ' onto that character and the loop steps past it.
                                    Case "#", "&", "@", "'"
                                        'the msg contains these patterns but are only single char, just skip over the ·
                                        i += 1
                                    Case "$" '·$ is the math icon, needs to be done carefully!
                                        ' The two-digit check needs at least four characters
                                        ' counted from the "·". The one-character check below then
                                        ' runs from the position reached after any jump.
                                        If strMsgplugCode.Length >= i + 4 Then
                                            Select Case strMsgplugCode.Substring(i + 2, 2)
                                                Case "10", "11", "12", "13", "14", "15", "16"
                                                    'next is an icon, make sure we ignore it with i + 3
                                                    i += 3
                                            End Select
                                        End If
                                        Select Case strMsgplugCode.Substring(i + 2, 1)
                                            ' "·$4hi" moves i from 0 to 2, so "·$4" is dropped and
                                            ' "hi" is kept.
                                            Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0"
                                                'next char is a number so add 2 to i
                                                i += 2
                                            ' In "·$#304C94text", i jumps from 0 to 8, the last
                                            ' hex digit, so only "text" is kept. A "·$" followed
                                            ' by neither a digit nor "#" drops just the "·".
                                            Case "#"
                                                'here we have $#304C94·##$
                                                i += 8
                                        End Select
                                    Case Else
                                        'rare instance we actually have our secret keys in our message, simply redraw
                                        sb.Append(strMsgplugCode.Substring(i, 1))
                                End Select
                            Case Else
                                'rare instance we actually have our secret keys in our message, simply redraw
                                sb.Append(strMsgplugCode.Substring(i, 1))
                        End Select
                    End If
                Else
                    'rare instance we actually have our secret keys in our message, simply redraw
                    sb.Append(strMsgplugCode.Substring(i, 1))
                End If
            Next
            ' As in RemoveBBCode, more than 255 passes or any exception gives back the input
            ' unchanged.
            Return sb.ToString
        Catch ex As Exception
        End Try
        Return strMsgplugCode

    End Function

    Public Shared Function ReplaceParams(strParams() As String, strNew As String, intIndex As Integer) As String
        Dim strReturn As New Text.StringBuilder

        Try
            ' The parameters are joined with single spaces, and the item at intIndex is swapped
            ' for strNew. {"MSG","a","b"} with "x" at 1 gives "MSG x b". If the swapped item is
            ' the last one, a trailing space follows ("a x "), and an index outside the array
            ' gives the plain join.
            For i As Integer = 0 To UBound(strParams)
                If i = intIndex Then
                    strReturn.Append(strNew & " ")
                ElseIf i = UBound(strParams) Then
                    strReturn.Append(strParams(i))
                Else
                    strReturn.Append(strParams(i) & " ")
                End If
            Next
            Return strReturn.ToString()

        Catch ex As Exception
            MsgBox("Replace params error: " & ex.Message)
            ' After an error, whatever was built so far is returned.
            Return strReturn.ToString()
        End Try
    End Function

    Public Shared Sub SetScrollLock()
        'toggle scroll lock state
        keybd_event(VK_SCROLL, &H45, KEYEVENTF_EXTENDEDKEY, 0)
        ' A key-down followed by a key-up, so each call flips the Scroll Lock state once and
        ' leaves the key released.
        keybd_event(VK_SCROLL, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
    End Sub

    Public Shared Function PlayWav(fileFullPath As String) As Boolean
        Dim ret As Integer = 0

        Try
            ' SND_ASYNC returns while the sound is still playing. SND_NODEFAULT keeps the system
            ' sound from playing in place of a missing file.
            ret = PlaySound(fileFullPath, 0, SND_ASYNC Or SND_NODEFAULT)
        Catch

        End Try

        ' True only when PlaySound reports success. A failing call, including one that throws,
        ' gives False.
        Return ret <> 0
    End Function


    Public Shared Function CopyDirectory(SourcePath As String, DestinationPath As String, overwriteexisting As Boolean) As Boolean

        CopyDirectory = True
        Dim file As IO.FileInfo
        Dim folder As IO.DirectoryInfo
        Dim sfld As String
        Dim dfld As String
        Try
            ' Both paths get a trailing backslash so that file and folder names can be appended
            ' directly.
            SourcePath = If(SourcePath.EndsWith("\"), SourcePath, SourcePath + "\")
            DestinationPath = If(DestinationPath.EndsWith("\"), DestinationPath, DestinationPath + "\")


            ' A missing source folder copies nothing and still returns True.
            If IO.Directory.Exists(SourcePath) Then
                If Not IO.Directory.Exists(DestinationPath) Then
                    IO.Directory.CreateDirectory(DestinationPath)
                End If

                ' Files are copied before subfolders are recursed into. Each subfolder's result
                ' can only turn the overall result False, never back to True.
                For Each sfld In IO.Directory.GetFiles(SourcePath)
                    file = New IO.FileInfo(sfld)
                    file.CopyTo(DestinationPath + file.Name, overwriteexisting)
                Next

                For Each dfld In IO.Directory.GetDirectories(SourcePath)
                    folder = New IO.DirectoryInfo(dfld)
                    If Not CopyDirectory(dfld, DestinationPath + folder.Name, overwriteexisting) Then
                        CopyDirectory = False
                    End If
                Next
            End If
            Return CopyDirectory

        Catch ex As Exception
            ' Any exception gives False, for example CopyTo finding an existing file when
            ' overwriteexisting is False. Files already copied stay in place.
            Return False
        End Try

    End Function

End Class
