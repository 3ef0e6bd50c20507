Namespace Global.Controls
    ''' <summary>
    ''' A TabControl whose tab headers are hidden: its pages fill the whole control, and the window
    ''' that holds it switches pages with its own buttons.
    ''' </summary>
    Public Class TabControlEx
        Inherits System.Windows.Forms.TabControl

        Public Overrides ReadOnly Property DisplayRectangle() As System.Drawing.Rectangle
            Get
                Return ClientRectangle
            End Get
        End Property
    End Class
End Namespace
