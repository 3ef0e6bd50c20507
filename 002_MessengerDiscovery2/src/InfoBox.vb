Namespace Global.Controls
    ''' <summary>A small bordered box showing an information icon and a wrapped info text.</summary>
    Public Class InfoBox
        Inherits System.Windows.Forms.Control

        Private _Info As String = ""
        Private _BorderColor As Color = SystemColors.ControlDark

        Public Sub New()
            ' UserPaint with AllPaintingInWmPaint leaves all drawing to OnPaint. ResizeRedraw
            ' repaints on every resize, so the wrapped text reflows.
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public Property Info() As String
            Get
                Return _Info
            End Get
            Set(ByVal value As String)
                ' Invalidate makes the new text show at the next paint without the caller asking.
                _Info = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return _BorderColor
            End Get
            Set(ByVal value As Color)
                _BorderColor = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(BackColor)
            e.Graphics.DrawIcon(SystemIcons.Information, New Rectangle(5, 5, 16, 16))
            ' The text starts right of the icon at 26 (5 margin, 16 icon, 5 gap) and keeps 5
            ' pixels clear on the right and bottom. At width 200 it spans 26 to 195.
            TextRenderer.DrawText(e.Graphics, _Info, Font, New Rectangle(26, 5, Width - 31, Height - 10), ForeColor, TextFormatFlags.WordBreak)
            Using xPen As New Pen(_BorderColor)
                ' Width - 1 and Height - 1 are used because DrawRectangle's outline covers one
                ' pixel more than the size given; this keeps the border inside the control.
                e.Graphics.DrawRectangle(xPen, 0, 0, Width - 1, Height - 1)
            End Using
        End Sub
    End Class
End Namespace
