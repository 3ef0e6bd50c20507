''' <summary>
''' A small dialog listing the members of a conversation, for the commands that act on one of them.
''' </summary>
Public Class fContactChoose
    Inherits Form

    Private ReadOnly Connection As WLMConnection
    Private WithEvents lstMembers As New ListBox
    Private WithEvents btnOk As New Button
    Private WithEvents btnCancel As New Button
    Private ReadOnly lblPrompt As New Label

    Public Sub New(ByVal connection As WLMConnection)
        Me.Connection = connection
        Text = "MessengerDiscovery"
        Icon = My.Resources.MainIcon
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(300, 230)
        lblPrompt.SetBounds(10, 8, 280, 34)
        lstMembers.SetBounds(10, 45, 280, 140)
        btnOk.SetBounds(134, 195, 75, 25)
        btnOk.Text = "OK"
        btnOk.DialogResult = DialogResult.OK
        btnCancel.SetBounds(215, 195, 75, 25)
        btnCancel.Text = Language.Settings("Cancel", "Cancel")
        btnCancel.DialogResult = DialogResult.Cancel
        AcceptButton = btnOk
        CancelButton = btnCancel
        Controls.AddRange(New Control() {lblPrompt, lstMembers, btnOk, btnCancel})
    End Sub

    ''' <summary>
    ''' Returns the chosen member, or Nothing when the dialog is cancelled. With excludeUser set, the
    ''' signed-in user is not offered.
    ''' </summary>
    Public Function Choose(ByVal strPrompt As String, ByVal excludeUser As Boolean) As Contact
        lblPrompt.Text = strPrompt
        For Each Member As Contact In Connection.Members
            If excludeUser AndAlso Member.Email = CurrentUser.Email Then Continue For
            lstMembers.Items.Add(Member.Email)
        Next
        If lstMembers.Items.Count > 0 Then lstMembers.SelectedIndex = 0
        If ShowDialog() <> DialogResult.OK OrElse lstMembers.SelectedIndex < 0 Then Return Nothing
        Return ContactHandler.Find(CStr(lstMembers.SelectedItem), False)
    End Function

    Private Sub lstMembers_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstMembers.DoubleClick
        DialogResult = DialogResult.OK
    End Sub
End Class
