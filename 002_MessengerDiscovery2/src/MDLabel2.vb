' Draws a single-line text label directly on a Form during its Paint and raises Click when the
' form is clicked inside the label's rectangle. Position, size, font and brush are held as fields.
' Text changes repaint the form on their own, while changes to geometry, font, Visible and glow
' take effect on the next paint, which UpdateLabel forces. An optional glow draws the text many
' times in faint white around its position before the normal pass.
Imports System.Drawing.Drawing2D
Public Class MDLabel2
    Private szFilePath As String
    Private WithEvents fParent As Form
    Private _X As Long
    Private _Y As Long
    Private _Width As Long
    Private _Height As Long
    Private MaxWidth As Long

    Private _Font As Font
    Private _Brush As Brush

    Private _Text As String
    Private _Visible As Boolean = True

    Private _drawGlow As Boolean = False

    Private _glowAmount As Int32

    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Turns the glow on for all later paints; nothing here turns it off again. amount is the
    ''' offset reach in pixels, so 2 covers every offset from -2 to 2 on both axes for 25 passes. A
    ''' negative amount makes the loops run zero times.
    ''' </summary>
    Public Sub Glow(ByVal amount As Int32)
        _drawGlow = True
        _glowAmount = amount
    End Sub

    Public Property Width() As Long
        Get
            Return _Width
        End Get
        Set(ByVal value As Long)
            _Width = value
        End Set
    End Property

    Public Property Height() As Long
        Get
            Return _Height
        End Get
        Set(ByVal value As Long)
            _Height = value
        End Set
    End Property

    Public Property X() As Long
        Get
            Return _X
        End Get
        Set(ByVal value As Long)
            _X = value
        End Set
    End Property

    Public Property Y() As Long
        Get
            Return _Y
        End Get
        Set(ByVal value As Long)
            _Y = value
        End Set
    End Property

    ''' <summary>
    ''' Both font setters build a new Font from the current name, size and style, so _Font must
    ''' already be set. Neither setter repaints.
    ''' </summary>
    Public Property FontSize() As Single
        Get
            Return _Font.Size
        End Get
        Set(ByVal value As Single)
            _Font = New Font(_Font.Name, value, _Font.Style)
        End Set
    End Property

    Public Property FontStyle() As System.Drawing.FontStyle
        Get
            Return _Font.Style
        End Get
        Set(ByVal value As System.Drawing.FontStyle)
            _Font = New Font(_Font.Name, _Font.Size, value)
        End Set
    End Property

    ''' <summary>
    ''' Repaints the whole form. Use it after changes that don't repaint on their own.
    ''' </summary>
    Public Sub UpdateLabel()
        fParent.Invalidate()
    End Sub

    Public Sub New(ByVal Parent As Form, ByVal Rect As Rectangle, ByVal Text As String, ByVal Font As Font, ByVal Brush As Brush)
        fParent = Parent

        _Text = Text
        _Font = Font
        _Brush = Brush
        _X = Rect.X
        _Y = Rect.Y
        _Width = Rect.Width
        _Height = Rect.Height

    End Sub

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            ' String.Compare ranks Nothing below an empty string, so assigning "" to a label whose
            ' text is Nothing still repaints.
            If String.Compare(_Text, value) <> 0 Then
                _Text = value
                fParent.Invalidate()
            End If
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            ' Doesn't invalidate; call UpdateLabel to show or hide the label at once.
            If value <> _Visible Then
                _Visible = value
            End If
        End Set
    End Property


    Private Sub fParent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fParent.Click
        If Not _Visible Then Exit Sub
        ' Raised only for clicks where the current cursor position falls inside the label's
        ' inclusive rectangle.
        If Not MouseIsInMe(e) Then Exit Sub
        RaiseEvent Click(Me, e)
    End Sub

    ''' <summary>
    ''' Falls through to the function's default False when the cursor is outside.
    ''' </summary>
    Private Function MouseIsInMe(ByVal e As MouseEventArgs) As Boolean
        Dim p As Point = fParent.PointToClient(System.Windows.Forms.Cursor.Position)
        If p.X >= _X And p.X <= _Width + _X AndAlso _
            p.Y >= _Y And p.Y <= _Height + _Y Then
            Return True
        End If
    End Function

    Private Sub fParent_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fParent.Paint
        If Not _Visible Then Exit Sub
        Dim g As Graphics = e.Graphics

        ' A Nothing text draws nothing, including no glow.
        If _Text Is Nothing Then Exit Sub

        If _Font IsNot Nothing AndAlso _Brush IsNot Nothing Then

            Dim drawFormat As New StringFormat()
            With drawFormat
                ' NoWrap keeps the text on one line and the ellipsis trims it to Width. No
                ' LineAlignment is set, so the text sits at the top of the rectangle.
                .FormatFlags = StringFormatFlags.NoWrap
                .Trimming = StringTrimming.EllipsisCharacter
            End With

            Dim drawRect As New RectangleF(_X, _Y, _Width, _Height)
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            If _drawGlow = True Then
                ' Each pass uses alpha 15 of 255. The passes add up, so the halo is brightest
                ' close to the glyphs, where the most offsets overlap.
                Dim Brush As Brush = New SolidBrush(Color.FromArgb(15, Color.White))
                For offsetX As Int32 = -_glowAmount To _glowAmount
                    For offsetY As Int32 = -_glowAmount To _glowAmount
                        g.DrawString(_Text, _Font, Brush, New Rectangle(drawRect.X + offsetX, drawRect.Y + offsetY, drawRect.Width, drawRect.Height), drawFormat)
                    Next
                Next
                Brush.Dispose()
            End If
            ' Drawn after the glow so the real text sits on top.
            g.DrawString(_Text, _Font, _Brush, drawRect, drawFormat)
            drawFormat.Dispose()

        End If
    End Sub

    Public Function PointToClient(ByVal p As System.Drawing.Point) As System.Drawing.Point
        Return fParent.PointToClient(p)
    End Function

    ''' <summary>
    ''' Returns the form the label paints on, for callers that need a Control.
    ''' </summary>
    Public Function AsControl() As Control
        Return fParent
    End Function
End Class
