' Draws a skinned push button directly onto a parent control and turns the parent's mouse events
' into button states and a Clicked event. The skin is a horizontal strip of four equal frames
' loaded from DataPath/category/name.png, and its size fixes the button's size; an optional icon
' and the text are painted over the chosen frame. Handlers wired through the WithEvents Parent
' field hit-test the cursor against X, Y, Width and Height, update State, and repaint only the
' button's rectangle. A press sets DragForm.StopMove and MouseDownInMe, which freeze hover
' tracking until the matching mouse up decides whether Clicked fires with _Index.
Imports System.Drawing.Drawing2D

Public Class MDButton
    ''' <summary>
    ''' Passed back unchanged as the argument of Clicked, so one handler can serve several buttons.
    ''' </summary>
    Public _Index As Integer
    Private _strIcon As String
    Private _strCategory As String
    Private _strName As String
    Private _State As ButtonState
    ''' <summary>
    ''' Set on mouse enter and cleared on press. MouseLeave resets the state to Inactive only while
    ''' this is still set, so a button left mid-press keeps its Pressed frame until mouse up.
    ''' </summary>
    Dim blReturnNoFocus As Boolean
    Public _Font As Font
    Public _Brush As Brush

    ''' <summary>
    ''' Inset the text box from the button's edges. They are ignored when an icon is set, because
    ''' the icon layout uses fixed offsets instead.
    ''' </summary>
    Public LeftPadding As Integer
    Public RightPadding As Integer
    Public TopPadding As Integer

    ''' <summary>
    ''' When set, hover and pressed text is drawn bold in a box 4 px wider, and text in every other
    ''' state is drawn in a regular copy of _Font.
    ''' </summary>
    Public BoldOnMouseOver As Boolean

    ''' <summary>
    ''' Forces the pressed frame whatever State holds. It also stops enter and leave from changing
    ''' the state.
    ''' </summary>
    Public _IsSelected As Boolean

    Private ButtonImage As Image
    Private IconImage As Image

    ''' <summary>
    ''' Position and size in the parent's client coordinates. Width and Height come from the skin in
    ''' Initate and stay 0 if the skin file is missing.
    ''' </summary>
    Public X As Integer
    Public Y As Integer
    Public Width As Integer
    Public Height As Integer

    Private WithEvents Parent As Control

    Private _Visible As Boolean = True

    Private _Text As String
    ''' <summary>
    ''' These values are not frame positions. PaintButton maps Hover to frame 1, Pressed to 2 and
    ''' NoFocus to 3, and both Inactive and Focus to frame 0.
    ''' </summary>
    Enum ButtonState As Integer
        Inactive = 0
        Hover = 1
        Pressed = 2
        NoFocus = 3
        Focus = 4
    End Enum

    ''' <summary>
    ''' True from a press inside the button until the next mouse up anywhere on the parent. It
    ''' blocks enter and leave tracking in MouseMove and gates the MouseUp handler.
    ''' </summary>
    Dim MouseDownInMe As Boolean = False


    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value

            Invalidate()

        End Set
    End Property

    Public Property State() As ButtonState
        Get
            Return _State
        End Get
        Set(ByVal value As ButtonState)
            _State = value
            Invalidate()
        End Set
    End Property

    Public Property Icon() As String
        Get
            Return _strIcon
        End Get
        Set(ByVal value As String)
            _strIcon = value
            ' Clearing the cached image makes PaintButton load the icon again on its next paint.
            IconImage = Nothing
        End Set
    End Property

    Public Event Clicked(ByVal IntIndex As Integer)

    ''' <summary>
    ''' Hit testing reads Cursor.Position rather than e, so every button on the parent checks the
    ''' same point.
    ''' </summary>
    Private Sub Parent_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Parent.MouseDown
        If MouseIsInMe(e) Then
            State = ButtonState.Pressed
            blReturnNoFocus = False
            Invalidate()
            ' StopMove stays set until mouse up, whether or not the release lands on the button.
            DragForm.StopMove = True
            MouseDownInMe = True
        End If
    End Sub

    Private Sub MDButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Parent.MouseUp
        If Not MouseDownInMe Then Exit Sub
        MouseDownInMe = False
        ' Clicked fires only when both the press and the release happen inside the button. MouseIn
        ' is still True afterwards, so the hover frame returns only after the cursor leaves and
        ' re-enters.
        If MouseIsInMe(e) Then
            State = ButtonState.Inactive
            RaiseEvent Clicked(_Index)
        End If

        ' A release outside the button drops the pressed frame without raising Clicked.
        If State = ButtonState.Pressed Then
            State = ButtonState.Inactive
        End If
        DragForm.StopMove = False
    End Sub

    Dim MouseIn As Boolean = False
    ''' <summary>
    ''' Handles the cursor leaving the parent entirely, where MouseMove never reports a point
    ''' outside the button.
    ''' </summary>
    Private Sub Parent_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Parent.MouseLeave
        If MouseIn Then
            MouseIn = False
            MouseLeave()
            Exit Sub
        End If
    End Sub

    Private Sub MouseLeave()
        If Not IsSelected Then
            ' Writes the field rather than the property, so only the Invalidate below repaints. If
            ' a press cleared blReturnNoFocus, the state is left unchanged.
            If blReturnNoFocus Then blReturnNoFocus = False : _State = ButtonState.Inactive
            Invalidate()
        End If

    End Sub

    Private Sub MouseEnter()
        blReturnNoFocus = True
        If Not IsSelected Then
            State = ButtonState.Hover
            Invalidate()
        End If
    End Sub

    Private Sub Parent_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Parent.MouseMove
        ' While the button is pressed, enter and leave are ignored so the Pressed frame stays
        ' until mouse up.
        If MouseDownInMe Then Exit Sub
        ' MouseIn holds the last result, so MouseEnter and MouseLeave run once per crossing rather
        ' than on every move.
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

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            If value <> _Visible Then
                _Visible = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between the two causes no repaint.
            If _Text <> value Then
                _Text = value
                Invalidate()
            End If
        End Set
    End Property

    Private Sub PaintButton(ByVal e As Graphics)
        Dim path As String = MDMain.DataPath & "/"
        Dim Index As Integer

        Select Case _State
            Case ButtonState.Hover
                Index = 1
            Case ButtonState.Pressed
                Index = 2
            Case ButtonState.NoFocus
                Index = 3
            Case ButtonState.Focus
                Index = 0
            Case Else
                Index = 0
        End Select

        ' Selection overrides the state and shows the pressed frame.
        If IsSelected Then
            Index = 2
        End If


        If ButtonImage IsNot Nothing Then
            ' Frame n starts at n*Width in the strip. For example, a 400x30 skin gives Width 100,
            ' and Hover reads the slice from x=100 to x=200.
            Dim clipRect As New Rectangle(Width * Index, 0, Width, Height)
            Dim toRect As New Rectangle(X, Y, Width, Height)
            e.DrawImage(ButtonImage, toRect, clipRect, GraphicsUnit.Pixel)
        End If

        ' The icon is loaded on first paint from DataPath/category/name_icon.png. If that file is
        ' absent, _strIcon is cleared so the lookup isn't retried and the text falls back to the
        ' padded layout.
        If _strIcon IsNot Nothing AndAlso IconImage Is Nothing Then
            Dim iconPath As String = path & _strCategory & "/" & _strName & "_" & _strIcon & ".png"
            If IO.File.Exists(iconPath) Then
                IconImage = Image.FromFile(iconPath)

            Else
                _strIcon = Nothing
            End If
        End If

        If IconImage IsNot Nothing Then
            ' Centers the icon vertically, 5 px in from the left edge. For example, Height 30 with
            ' a 16 px icon gives offset Int(15 - 8) = 7.
            Dim offset As Single = Int(Height / 2 - IconImage.Height / 2)
            e.DrawImage(IconImage, New RectangleF(X + 5, Y + offset, IconImage.Width, IconImage.Height))
        End If


        If _Font IsNot Nothing AndAlso _Brush IsNot Nothing Then

            e.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            e.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit


            ' LineLimit shows only whole lines, trimming adds an ellipsis to overflow, and the
            ' text is centered vertically.
            Dim drawFormat As New StringFormat()
            With drawFormat
                .FormatFlags = StringFormatFlags.LineLimit
                .Trimming = StringTrimming.EllipsisCharacter
                .LineAlignment = StringAlignment.Center
            End With


            Dim newRect As New RectangleF(X + LeftPadding, Y + TopPadding, Width - LeftPadding - RightPadding, Height - TopPadding)
            ' With an icon, the text starts 30 px in and keeps 5 px free at the right, replacing
            ' the padding values.
            If _strIcon IsNot Nothing AndAlso _strIcon.Length > 0 Then
                newRect = New RectangleF(X + 30, Y, Width - 35, Height)
            End If

            ' Bold glyphs run wider, so the box gains 4 px while hovered or pressed. The styled
            ' font is made for this paint only and disposed after it; _Font stays as set.
            Dim paintFont As Font = _Font
            If _State = ButtonState.Hover And BoldOnMouseOver Then
                newRect.Width += 4
                paintFont = New Font(_Font, FontStyle.Bold)
            ElseIf _State = ButtonState.Pressed And BoldOnMouseOver Then
                newRect.Width += 4
                paintFont = New Font(_Font, FontStyle.Bold)

            ElseIf BoldOnMouseOver Then
                paintFont = New Font(_Font, FontStyle.Regular)
            End If
            e.DrawString(Text, paintFont, _Brush, newRect, drawFormat)
            If paintFont IsNot _Font Then paintFont.Dispose()

            drawFormat.Dispose()

        End If

    End Sub

    Private Sub Parent_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Parent.Paint
        If Not Visible Then Exit Sub
        PaintButton(e.Graphics)
    End Sub

    Public Sub New(ByVal fParent As Control, ByVal strCategory As String, ByVal strName As String)
        ' Initate runs before Parent is set. Assigning the WithEvents field is what attaches the
        ' mouse and paint handlers.
        Initate(strCategory, strName, Nothing, Nothing)
        Parent = fParent
    End Sub

    Public Sub New(ByVal fParent As Control, ByVal strCategory As String, ByVal strName As String, ByVal fFont As Font, ByVal bBrush As Brush)
        Initate(strCategory, strName, fFont, bBrush)
        Parent = fParent
    End Sub

    ''' <summary>
    ''' Does not repaint; the new font appears on the parent's next paint.
    ''' </summary>
    Public Sub SetFont(ByVal fFont As Font, ByVal bBrush As Brush)
        _Font = fFont
        _Brush = bBrush
    End Sub

    Private Sub Initate(ByVal strCategory As String, ByVal strName As String, ByVal fFont As Font, ByVal bBrush As Brush)
        Try
            _strCategory = strCategory
            _strName = strName
            _Brush = bBrush
            _Font = fFont
            ' Width is a quarter of the strip, rounded by CInt with banker's rounding, so 402/4 =
            ' 100.5 becomes 100. Any exception, such as an unreadable image, is shown in a message
            ' box and leaves the button without a skin.
            Dim path As String = MDMain.DataPath & "/" & _strCategory & "/" & _strName & ".png"
            If IO.File.Exists(path) Then
                ButtonImage = Image.FromFile(MDMain.DataPath & "/" & _strCategory & "/" & _strName & ".png")
                If ButtonImage IsNot Nothing Then
                    Width = CInt(ButtonImage.Width / 4)
                    Height = ButtonImage.Height
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Invalidate()
        ' Repaints only the button's own rectangle, so the rest of the parent isn't redrawn.
        If Parent IsNot Nothing Then Parent.Invalidate(New Rectangle(X, Y, Width, Height))
    End Sub

    Private Function MouseIsInMe(ByVal e As MouseEventArgs) As Boolean
        If Parent Is Nothing Then Return False
        If Parent.IsDisposed Then Return False
        Dim p As Point = Parent.PointToClient(System.Windows.Forms.Cursor.Position)
        ' Bounds are inclusive at both ends, so X=10 with Width=100 hits for x from 10 to 110. A
        ' hidden button never reports a hit.
        If p.X >= X And p.X <= Width + X AndAlso _
            p.Y >= Y And p.Y <= Height + Y Then
            Return Visible
        Else
            Return False
        End If
    End Function

End Class
