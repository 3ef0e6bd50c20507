Namespace Global.Controls
    ''' <summary>The settings window's text box: a plain TextBox, since it uses no member of its own.</summary>
    Public Class TextBoxEx
        Inherits System.Windows.Forms.TextBox
    End Class
End Namespace
