''' <summary>
''' A search box drawn from the search_left, search_middle and search_right images. It adds itself
''' to the form it is made for, shows DefaultText while empty, raises SearchChanged as the text
''' changes and Searchcancel when it is emptied.
''' </summary>
Public Class MDSearch
    Inherits Panel

    ''' <summary>
    ''' The inner text box sits between the left and right caps, and the handlers below listen to
    ''' it.
    ''' </summary>
    Public WithEvents TextBox As New TextBox
    Public Event SearchChanged()
    Public Event Searchcancel()
    Private _DefaultText As String = ""
    ''' <summary>
    ''' True while the gray placeholder is in the box; SearchText then reads as empty.
    ''' </summary>
    Private ShowingDefault As Boolean

    Public Sub New(ByVal form As Form)
        Height = My.Resources.search_middle.Height
        Width = 200
        TextBox.BorderStyle = BorderStyle.None
        TextBox.Left = My.Resources.search_left.Width
        Controls.Add(TextBox)
        ' The control adds itself to the form here, so callers need not add it.
        form.Controls.Add(Me)
        ShowDefault()
    End Sub

    Public Property DefaultText() As String
        Get
            Return _DefaultText
        End Get
        Set(ByVal value As String)
            _DefaultText = value
            ' A new default replaces the shown text only while the placeholder is up, never text
            ' the user typed.
            If ShowingDefault Then ShowDefault()
        End Set
    End Property

    ''' <summary>What was typed; empty while the default text shows.</summary>
    Public ReadOnly Property SearchText() As String
        Get
            If ShowingDefault Then Return ""
            Return TextBox.Text
        End Get
    End Property

    Public Sub ClearTextBox()
        TextBox.Text = ""
        ShowDefault()
    End Sub

    Private Sub ShowDefault()
        ShowingDefault = True
        TextBox.ForeColor = Color.Gray
        ' Setting the text raises TextChanged, which sees the gray color and the matching text and
        ' raises no event.
        TextBox.Text = _DefaultText
    End Sub

    Private Sub TextBox_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox.Enter
        If Not ShowingDefault Then Exit Sub
        ShowingDefault = False
        TextBox.ForeColor = Color.Black
        ' Clearing the placeholder raises TextChanged with black text. So Searchcancel fires on
        ' entry whenever the default text was not empty.
        TextBox.Text = ""
    End Sub

    Private Sub TextBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox.Leave
        If TextBox.Text.Length = 0 Then ShowDefault()
    End Sub

    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox.TextChanged
        ' Skips only the change made by ShowDefault. Typing the same words as the default still
        ' counts, because the color is then black.
        If TextBox.ForeColor = Color.Gray AndAlso TextBox.Text = _DefaultText Then Exit Sub
        ShowingDefault = False
        TextBox.ForeColor = Color.Black
        If TextBox.Text.Length = 0 Then RaiseEvent Searchcancel() Else RaiseEvent SearchChanged()
    End Sub

    Private Sub MDSearch_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        TextBox.Width = Width - My.Resources.search_left.Width - My.Resources.search_right.Width
        ' Integer division centers the box: a panel height of 24 and a box height of 20 give a top
        ' of 2.
        TextBox.Top = (Height - TextBox.Height) \ 2
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim left As Image = My.Resources.search_left
        Dim right As Image = My.Resources.search_right
        ' The caps keep their own width and stretch to the full height, and the middle image fills
        ' the width between them.
        e.Graphics.DrawImage(left, 0, 0, left.Width, Height)
        e.Graphics.DrawImage(My.Resources.search_middle, left.Width, 0, Width - left.Width - right.Width, Height)
        e.Graphics.DrawImage(right, Width - right.Width, 0, right.Width, Height)
    End Sub
End Class
