' Parses one presence notification and copies its data into a contact. The constructor decodes the
' bytes as UTF-8 and splits them into four blocks at blank lines. It reads the sender and the
' content type through HeaderProperty, and for application/user+xml it walks the XML body. IM
' entries supply status and current media, and PE entries supply friendly name and personal
' message. Any exception silently ends parsing, leaving whatever was already applied in place.
Imports System.Xml
Imports MessengerDiscovery2Core
Imports System.Text.RegularExpressions

Public Class NotifyCommand
    Private _payloadString As String

    Sub New(ByVal connection As WLMConnection, ByVal strPayloadHeader As String, ByVal bBytes() As Byte)
        _payloadString = Text.Encoding.UTF8.GetString(bBytes)

        Try
            ' Blocks are separated by CRLF CRLF; any count other than exactly four is ignored.
            Dim thePayload() As String = Regex.Split(_payloadString, vbCrLf & vbCrLf)
            If thePayload.Length <> 4 Then Exit Sub

            Dim strContentType As String = HeaderProperty(thePayload(2), "Content-Type:")

            If strContentType = "application/user+xml" Then
                Dim nextXMLDocument As XmlDocument = New XmlDocument()
                nextXMLDocument.LoadXml(thePayload(3))

                ' A leading XML declaration also fails this check, since it becomes the document's
                ' FirstChild.
                If nextXMLDocument.FirstChild.Name <> "user" Then Exit Sub

                Dim nextContact As Contact = ContactHandler.Find(HeaderProperty(thePayload(0), "From:"), True)
                Dim nextGtag As XmlElement
                ' A non-element child fails the cast to XmlElement, and a child without an n
                ' attribute throws; either ends the loop through the outer Catch.
                For Each nextGtag In nextXMLDocument.FirstChild.ChildNodes
                    ' Status/CurrentMedia for contact
                    If nextGtag.Name = "s" AndAlso nextGtag.Attributes("n").InnerText = "IM" Then
                        If nextGtag("Status") IsNot Nothing Then _
                           nextContact.StatusCode = nextGtag("Status").InnerText

                        ' Current Media
                        If nextGtag("CurrentMedia") IsNot Nothing Then
                            Dim strMedia As String = nextGtag("CurrentMedia").InnerText
                            If strMedia.Length > 0 Then
                                ' The pattern matches a literal backslash followed by 0. In the
                                ' sample below, index 1 is Music, so the player gets index 0, the
                                ' format index 3, the song index 4 and the artist index 5.
                                Dim strMedias() As String = Regex.Split(strMedia, "\\0")
                                If strMedias.Length >= 6 Then
                                    'example: Eye of the Tiger\0Music\01\0{0}\0Two Steps from Hell\0Unleashed
                                    Try
                                        If strMedias(1).ToLower() = "music" Then
                                            nextContact.CurrentMediaPlayer = strMedias(0)
                                            nextContact.CurrentMediaFormat = strMedias(3)
                                            nextContact.CurrentMediaSong = strMedias(4)
                                            nextContact.CurrentMediaArtist = strMedias(5)
                                            If strMedias.Length > 6 Then nextContact.CurrentMediaAlbum = strMedias(6)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            ' The media string is stored, and the event considered, only when
                            ' song, artist and a previous CurrentMedia are all set and the new
                            ' string differs from the old one.
                            If _
                                nextContact.CurrentMediaSong IsNot Nothing And nextContact.CurrentMediaArtist IsNot _
                                Nothing And nextContact.CurrentMedia IsNot Nothing Then
                                If nextContact.CurrentMedia <> strMedia Then
                                    nextContact.CurrentMedia = strMedia
                                    If nextContact.CurrentMediaSong.Length <> 0 And nextContact.CurrentMediaArtist.Length <> 0 Then _
                                       MessengerEvents.Event_ContactPropertyChange(connection, nextContact, _
                                       MessengerEvents.ContactProperty.CurrentMusic)
                                End If
                            End If
                        End If
                    End If

                    ' personal Message / nickname
                    If nextGtag.Name = "s" AndAlso nextGtag.Attributes("n").InnerText = "PE" Then
                        If nextGtag("FriendlyName") IsNot Nothing Then _
                           nextContact.FriendlyNameEncoded = Web.HttpUtility.HtmlDecode(nextGtag("FriendlyName").InnerText)

                        If nextGtag("PSM") IsNot Nothing Then _
                           nextContact.PersonalMessage = Web.HttpUtility.HtmlDecode(nextGtag("PSM").InnerText)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Compares the text before each line's first space, colon included, with property and returns
    ''' the rest, so Content-Type: application/user+xml yields application/user+xml. It returns
    ''' Nothing when no line matches; a line without a space makes Substring throw.
    ''' </summary>
    Function HeaderProperty(ByVal header As String, ByVal [property] As String) As String
        Dim allProperties() As String = Regex.Split(header, vbNewLine)
        Dim curProperty As Integer
        For curProperty = 0 To UBound(allProperties)
            If allProperties(curProperty).Substring(0, allProperties(curProperty).IndexOf(" ")) = [property] Then _
               Return allProperties(curProperty).Substring(allProperties(curProperty).IndexOf(" ") + 1)
        Next

        Return Nothing
    End Function
End Class
