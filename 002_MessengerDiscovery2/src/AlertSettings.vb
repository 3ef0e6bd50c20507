''' <summary>
''' Layout read by XmlSerializer from a skin's alert.xml: pixel positions for the buttons, status
''' icon, picture and frame, plus the font name, size, HTML color and text rectangle for the contact
''' and event lines.
''' </summary>
Public Class AlertSettings
    Public CloseButton As Point
    Public MoveButton As Point
    Public PinButton As Point

    Public DisplayPicture As RectangleF
    Public DisplayPictureFrame As Point
    Public StatusIcon As Point

    Public ContactFontColor As String
    Public ContactFontPosition As RectangleF
    Public ContactFontSize As Integer
    Public ContactFontName As String

    Public EventFontColor As String
    Public EventFontPosition As RectangleF
    Public EventFontSize As Integer
    Public EventFontName As String
End Class
