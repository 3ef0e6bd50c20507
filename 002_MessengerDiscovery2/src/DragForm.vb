''' <summary>
''' Lets the user move the given form by dragging its client area with the left mouse button. Mouse
''' down records the pointer position, and each move shifts the form by the pointer's displacement
''' from it. Mouse up ends the drag, and the shared StopMove flag pauses moving for every instance.
''' </summary>
Public Class DragForm
    Public Sub New(ByVal frmForm As Form)
        MyBase.New()
        Parent = frmForm
    End Sub
    Dim WithEvents Parent As Form
    Protected Friend Shared StopMove As Boolean
    Private Sub Parent_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Parent.FormClosed
        ' Setting the WithEvents field to Nothing unhooks its handlers.
        Parent = Nothing
    End Sub
    Dim IsFormBeingDragged As Boolean = False
    Dim MouseDownX As Integer
    Dim MouseDownY As Integer


    Private Sub Parent_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Parent.MouseDown
        If e.Button = MouseButtons.Left Then
            IsFormBeingDragged = True
            MouseDownX = e.X
            MouseDownY = e.Y
        End If
    End Sub

    Private Sub Parent_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Parent.MouseMove
        If IsFormBeingDragged Then
            If StopMove = True Then Exit Sub
            Dim TmpPosition As Point = New Point()
            ' Pressed at (10,5) and moved to (15,8) shifts the form by (5,3), after which the
            ' pointer is back at (10,5) relative to the form.
            TmpPosition.X = Parent.Location.X + (e.X - MouseDownX)
            TmpPosition.Y = Parent.Location.Y + (e.Y - MouseDownY)
            Parent.Location = TmpPosition
        End If
    End Sub

    Private Sub Parent_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Parent.MouseUp
        If e.Button = MouseButtons.Left Then
            IsFormBeingDragged = False
        End If
    End Sub
End Class
