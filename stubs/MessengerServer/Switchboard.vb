' Stand-in for a messenger switchboard: one conversation between the members that joined it with
' USR (the caller) or ANS (those it called with CAL), relaying their MSG payloads, and BYE when a
' member leaves, or "BYE email 1" when it times a member out for being idle.
Imports System.Threading

Public Class Switchboard
    ''' <summary>Authorisation strings given out with XFR, by the email they were given to.</summary>
    Public Shared ReadOnly PendingAuth As New Dictionary(Of String, String)
    Public Shared ReadOnly Sessions As New Dictionary(Of String, Switchboard)

    Public ReadOnly Id As String
    Public ReadOnly Members As New List(Of SwitchboardMember)
    ''' <summary>Authorisation strings sent with RNG, by the email of the one called.</summary>
    Public ReadOnly Invited As New Dictionary(Of String, String)

    Public Sub New()
        Id = NewNumber().ToString
        Sessions(Id) = Me
    End Sub

    Public Function Has(ByVal email As String) As Boolean
        For Each m As SwitchboardMember In Members
            If m.Email.ToLower = email.ToLower Then Return True
        Next
        Return False
    End Function

    ''' <summary>Times out members that sent nothing for IdleSeconds.</summary>
    Public Shared Sub IdleWatch()
        Do
            Thread.Sleep(1000)
            SyncLock Gate
                For Each board As Switchboard In New List(Of Switchboard)(Sessions.Values)
                    For Each m As SwitchboardMember In New List(Of SwitchboardMember)(board.Members)
                        If (DateTime.Now - m.LastActivity).TotalSeconds >= IdleSeconds Then m.Leave(True)
                    Next
                Next
            End SyncLock
        Loop
    End Sub
End Class
