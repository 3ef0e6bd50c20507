''' <summary>
''' A skinned button that paints one frame of a four-frame strip onto a Form and raises Click when
''' the form is clicked over it after a press there. The strip is loaded once from
''' DataPath/ResourcePath/ResourceName.png and fixes Width and Height. The form's mouse events move
''' ButtonState between Inactive, Hover and Pressed, and each change repaints the whole form.
''' Entering the button sets DragForm.StopMove and leaving clears it, so the flag follows hover
''' rather than the press.
''' </summary>
Public Class MDButton2
    Private szFilePath As String
    Private WithEvents fParent As Form

    Public X As Integer
    Public Y As Integer
    Private _Width As Integer
    Private _Height As Integer

    Private MouseIn As Boolean = False

    Private Image As Image

    ''' <summary>
    ''' Its integer value doubles as the frame index in the strip, so the enum order must match the
    ''' frame order.
    ''' </summary>
    Private ButtonState As State = State.Inactive

    Private _Visible As Boolean = True

    Private Enum State As Integer
        Inactive = 0
        Hover = 1
        Pressed = 2
        NoFocus = 3
    End Enum

    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New(ByVal Parent As Form, ByVal ResourcePath As String, ByVal ResourceName As String)
        fParent = Parent

        szFilePath = MDMain.DataPath & "/" & ResourcePath & "/" & ResourceName & ".png"
        ' With no image file, Image stays Nothing and the size stays 0. Painting is then skipped,
        ' but the inclusive hit test still matches the single point (X, Y).
        If Not IO.File.Exists(szFilePath) Then Exit Sub
        Image = Image.FromFile(szFilePath)
        _Width = CInt(Image.Width / 4)
        _Height = Image.Height
    End Sub

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            If value <> _Visible Then
                _Visible = value
                fParent.Invalidate()
            End If
        End Set
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return _Width
        End Get
    End Property

    Public ReadOnly Property Height() As Integer
        Get
            Return _Height
        End Get
    End Property

    Private Sub fParent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fParent.Click
        If Not _Visible Then Exit Sub
        If Not MouseIsInMe(e) Then Exit Sub
        ' The form's Click counts only while ButtonState is still Pressed, so a click whose press
        ' began elsewhere is ignored.
        If ButtonState = State.Pressed Then
            RaiseEvent Click(Me, e)
        End If
    End Sub

    Private Sub fParent_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fParent.MouseDown
        If Not MouseIsInMe(e) Then Exit Sub
        MouseDown()
    End Sub

    ''' <summary>
    ''' Reads Cursor.Position rather than e. Bounds are inclusive, so X=20 with width 50 matches x
    ''' from 20 to 70, and a hidden button never matches.
    ''' </summary>
    Private Function MouseIsInMe(ByVal e As MouseEventArgs) As Boolean
        Dim p As Point = fParent.PointToClient(System.Windows.Forms.Cursor.Position)
        If p.X >= X And p.X <= _Width + X AndAlso _
            p.Y >= Y And p.Y <= _Height + Y Then
            Return _Visible
        End If
        Return False
    End Function

    Private Sub fParent_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles fParent.MouseLeave
        ' Needed when the cursor leaves the form straight from the button, because no MouseMove
        ' then reports a point outside it.
        If MouseIn Then
            MouseIn = False
            MouseLeave()
            Exit Sub
        End If
    End Sub

    Private Sub fParent_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fParent.MouseMove
        ' MouseIn remembers the previous result, so MouseEnter and MouseLeave run once per
        ' crossing.
        Dim IsMouseIn As Boolean = MouseIsInMe(e)
        If MouseIn And Not IsMouseIn Then
            MouseIn = False
            MouseLeave()
            Exit Sub
        End If

        If Not MouseIn And IsMouseIn Then
            MouseIn = True
            MouseEnter()
            Exit Sub
        End If
    End Sub

    Private Sub MouseDown()

        ButtonState = State.Pressed
        fParent.Invalidate()

    End Sub

    Private Sub MouseUp()
        ' MouseUp runs only with the cursor over the button, so it shows the hover frame again.
        ButtonState = State.Hover
        fParent.Invalidate()
    End Sub

    Private Sub MouseLeave()
        DragForm.StopMove = False
        ButtonState = State.Inactive
        fParent.Invalidate()
    End Sub

    Private Sub MouseEnter()
        DragForm.StopMove = True
        ButtonState = State.Hover
        fParent.Invalidate()
    End Sub

    Private Sub fParent_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fParent.MouseUp
        ' Releases outside the button are ignored here; leaving the button during the drag has
        ' already restored Inactive through MouseMove.
        If Not MouseIsInMe(e) Then Exit Sub
        MouseUp()
    End Sub

    Private Sub fParent_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fParent.Paint
        If Not _Visible Then Exit Sub
        If Image Is Nothing Then Exit Sub

        Dim DrawArea As Rectangle
        Dim ClipArea As Rectangle

        Dim Graph As Graphics = e.Graphics
        ' Frame n sits at n*Width. With a 320 px strip, Width is 80 and Pressed (2) reads x from
        ' 160 to 240.
        ClipArea = New Rectangle(Me.Width * ButtonState, 0, Me.Width, Me.Height)
        DrawArea = New Rectangle(X, Y, Me.Width, Me.Height)
        Graph.DrawImage(Me.Image, DrawArea, ClipArea, GraphicsUnit.Pixel)
    End Sub


    ''' <summary>
    ''' Converts screen points against the owning form, which is the coordinate space X and Y use.
    ''' </summary>
    Public Function PointToClient(ByVal p As System.Drawing.Point) As System.Drawing.Point
        Return fParent.PointToClient(p)
    End Function

    Public Function AsControl() As Control
        Return fParent
    End Function
End Class
