''' <summary>
''' A menu item of the emoticon menu that draws its image instead of text.
''' </summary>
Public Class EmoticonMenuItem
    Inherits MenuItem

    Public ReadOnly Image As Image

    Public Sub New(ByVal image As Image)
        Me.Image = image
        OwnerDraw = True
    End Sub

    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        e.ItemWidth = Image.Width + 4
        e.ItemHeight = Image.Height + 4
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        e.Graphics.DrawImage(Image, e.Bounds.X + 2, e.Bounds.Y + 2, Image.Width, Image.Height)
    End Sub
End Class
