Namespace Global.MyExtRichTextBox
    ''' <summary>
    ''' A RichTextBox that can put a picture at the caret, and hold its drawing while many changes
    ''' are made.
    ''' </summary>
    Public Class MyExtRichTextBox
        Inherits System.Windows.Forms.RichTextBox

        Private UpdateCount As Integer

        ''' <summary>
        ''' False under Mono, whose RTF reader puts a picture as the letter "I" at the start of the line
        ''' and breaks the line after it: there InsertImage leaves the text as it is.
        ''' </summary>
        Public ReadOnly Property ShowsImages As Boolean
            Get
                Return Type.GetType("Mono.Runtime") Is Nothing
            End Get
        End Property

        ''' <summary>Replaces the selection with the image, as a PNG picture in RTF.</summary>
        Public Sub InsertImage(ByVal image As System.Drawing.Image)
            If Not ShowsImages Then Exit Sub
            Dim hex As New System.Text.StringBuilder
            Using stream As New System.IO.MemoryStream
                image.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
                For Each b As Byte In stream.ToArray()
                    hex.Append(b.ToString("x2"))
                Next
            End Using
            ' Sizes in twips: 15 to a pixel at 96 dpi.
            SelectedRtf = String.Format("{{\rtf1{{\pict\pngblip\picw{0}\pich{1}\picwgoal{2}\pichgoal{3} {4}}}}}", image.Width, image.Height, image.Width * 15, image.Height * 15, hex)
        End Sub

        Public Sub BeginUpdate()
            UpdateCount += 1
            If UpdateCount = 1 Then SuspendLayout()
        End Sub

        Public Sub EndUpdate()
            UpdateCount -= 1
            If UpdateCount > 0 Then Exit Sub
            UpdateCount = 0
            ResumeLayout()
            Invalidate()
        End Sub
    End Class
End Namespace
