''' <summary>
''' Form that builds its designer controls, then reuses MDMain.Instance's icon.
''' </summary>
Public Class frmEasterEgg

    Public Sub New()
        InitializeComponent()
        ' MDMain.Instance must already exist before this form is constructed.
        Me.Icon = MDMain.Instance.Icon
    End Sub

End Class
