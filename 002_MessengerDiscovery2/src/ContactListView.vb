''' <summary>
''' Shows the contacts from ContactHandler.Contacts as a single-column details list with a status
''' icon per row, and keeps each row's Contact in its Tag. Rows are filled either all at once by
''' RefreshItems or in timer-driven batches. In batch mode the list stays hidden inside BeginUpdate
''' and a centred progress bar sits on the parent; Finish then sorts, shows the list and raises
''' FinishedLoading. While AsyncLoading is True, the check, filter and removal helpers do nothing.
''' Closing the top-level form detaches the list, clears it and stops the timer.
''' </summary>
Public Class ContactListView
    Inherits ListView
    ''' <summary>
    ''' Used only when there are two columns: the second column gets this width, and the first gets
    ''' Width - 30 - SubColumnWidth.
    ''' </summary>
    Public SubColumnWidth As Integer
    Public Event FinishedLoading()
    ''' <summary>
    ''' Created on the first batch tick, placed on this list's parent, and disposed by Finish.
    ''' </summary>
    WithEvents ParentProgress As ProgressBar

    Public Sub New(ByVal _parent As Control, ByVal Asynchronous As Boolean)
        MyBase.New()

        Me.View = Windows.Forms.View.Details
        Me.Columns.Clear()
        Me.Columns.Add(Language.Contacts("Contacts", "Contacts:"), Me.Width, HorizontalAlignment.Left)

        Me.LargeImageList = MDMain.Instance.lstStatusIcons
        Me.SmallImageList = MDMain.Instance.lstStatusIcons

        Me.Parent = _parent
        ' Reading Handle forces the parents' native windows and then the list's own to be created
        ' here, before any items are added.
        CreateHandles(Me)

        Me.HideSelection = False
        Me.HeaderStyle = ColumnHeaderStyle.Nonclickable
        Me.FullRowSelect = True
        Me.MultiSelect = False

        ' Called directly because no Resize event has fired yet; a list 200 wide gets a first
        ' column of 170.
        ContactsList_Resize(Nothing, Nothing)

        ' The matching EndUpdate and Visible = True happen only in Finish, so the batches never
        ' repaint one by one.
        If Asynchronous Then
            Me.Visible = False
            AsyncLoading = True
            Me.BeginUpdate()
            Async.Interval = 1
            AddHandler Async.Tick, AddressOf AddAsync
            Async.Start()
        Else
            ' The synchronous path never raises FinishedLoading; only Finish does.
            RefreshItems()
        End If

        ' Walks up to the topmost ancestor, which must be a Form or the CType below throws.
        Dim P As Control = Me.Parent
        While P.Parent IsNot Nothing
            P = P.Parent
        End While

        Dim f As Form = CType(P, Form)
        AddHandler f.FormClosed, AddressOf FormClosed
    End Sub
    ''' <summary>
    ''' From the form down: Mono puts a native window inside its parent's only when the parent
    ''' already has one, where Windows creates the parent's first.
    ''' </summary>
    Private Shared Sub CreateHandles(ByVal c As Control)
        If c.Parent IsNot Nothing Then CreateHandles(c.Parent)
        ' Reads Handle only to force creation of the native window.
        Dim x As IntPtr = c.Handle
    End Sub
#Region "Async"
    Private [Async] As New Timer
    Public AsyncLoading As Boolean
    ''' <summary>
    ''' Index into ContactHandler.Contacts of the next contact to add; it carries over between
    ''' ticks.
    ''' </summary>
    Dim CurrentItem As Integer = 0
    ''' <summary>
    ''' Async is Nothing once Finish has run, hence the check.
    ''' </summary>
    Private Sub FormClosed(sender As Object, e As FormClosedEventArgs)
        Me.Parent = Nothing
        Items.Clear()
        If Async IsNot Nothing Then
            Async.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Runs when the contacts are exhausted or a batch throws. Errors inside are ignored so that
    ''' FinishedLoading is still raised.
    ''' </summary>
    Private Sub Finish()
        Try
            If Async IsNot Nothing Then
                Async.Stop()
                Async = Nothing
            End If

            If ParentProgress IsNot Nothing Then
                ParentProgress.Visible = False
                ParentProgress.Dispose()
                ParentProgress = Nothing
            End If

            Sorting = SortOrder.Ascending
            Sort()

            EndUpdate()
            AsyncLoading = False
            Me.Visible = True
        Catch ex As Exception
        End Try
        RaiseEvent FinishedLoading()
    End Sub
    Private Sub AddAsync()
        Try
            ' Checked at the start of each tick, so the tick after the last item is added is the
            ' one that finishes.
            If CurrentItem >= ContactHandler.Contacts.Count Then
                Finish()
                Exit Sub
            End If
            Try
                If ParentProgress Is Nothing Then
                    ParentProgress = New ProgressBar
                    ParentProgress.Minimum = 0
                    ParentProgress.Maximum = ContactHandler.Contacts.Count
                    ParentProgress.Height = 30
                    ParentProgress.Width = 150
                    ' Centres the bar on the list; both controls share the parent's coordinates.
                    ' Left 10 and Width 200 give 10 + 100 - 75 = 35.
                    ParentProgress.Left = CInt(Me.Left + (Me.Width / 2) - (ParentProgress.Width / 2))
                    ParentProgress.Top = CInt(Me.Top + (Me.Height / 2) - (ParentProgress.Height / 2))

                    ParentProgress.Parent = Me.Parent

                End If
            Catch ex As Exception
            End Try
            ' The bounds are fixed at entry, so each tick adds up to 11 contacts. With 25 contacts
            ' the ticks add 11, 11 and 3, and the fourth tick calls Finish.
            For i As Integer = CurrentItem To CurrentItem + 10
                If CurrentItem >= ContactHandler.Contacts.Count Then
                    Exit Sub
                End If
                Items.Add(ContactToItem(ContactHandler.Contacts.Item(CurrentItem)))
                CurrentItem += 1
            Next
            If ParentProgress IsNot Nothing Then
                ParentProgress.Value = CurrentItem
            End If
        Catch ex As Exception
            ' A failing batch ends loading with whatever rows were already added.
            Finish()
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Matches by exact Email: each row whose email is in the list is checked, and every other row
    ''' is unchecked.
    ''' </summary>
    Public Sub CheckFromArrayList(ByVal lstArray As List(Of String))
        If AsyncLoading Then
            MessageBox.Show("Error, CheckFromArrayList called during async loading")
            Exit Sub
        End If
        If lstArray Is Nothing Then
            Exit Sub
        End If
        Me.BeginUpdate()
        For Each item As ListViewItem In Me.Items
            Dim Contact As Contact = CType(item.Tag, Contact)
            If Contact Is Nothing Then Continue For
            item.Checked = lstArray.Contains(Contact.Email)
        Next
        Me.EndUpdate()
    End Sub
    ''' <summary>
    ''' Returns Nothing while loading; otherwise the checked rows' emails in row order.
    ''' </summary>
    Public Function ArrayListFromCheck() As List(Of String)
        If AsyncLoading Then
            Return Nothing
        End If
        Dim r As New List(Of String)
        For Each item As ListViewItem In Me.Items
            Dim Contact As Contact = CType(item.Tag, Contact)
            If item.Checked Then
                r.Add(Contact.Email)
            End If
        Next
        Return r
    End Function
#Region "Filtering/Refreshing"
    Dim sPrevFilter As String
    ''' <summary>
    ''' Because VB compares Nothing and "" as equal, setting "" first does nothing. A value dropped
    ''' during loading leaves sPrevFilter unchanged, so it can be set again later.
    ''' </summary>
    WriteOnly Property Filter As String
        Set(value As String)
            If sPrevFilter = value Then
                Exit Property
            End If
            If AsyncLoading Then
                Exit Property
            End If
            sPrevFilter = value
            RefreshItems(value)
        End Set
    End Property
    Sub RemoveFromList(ByVal Contact As Contact)
        If AsyncLoading Then
            MessageBox.Show("Error, CheckFromArrayList called during async loading")
            Exit Sub
        End If

        Try
            Dim item As ListViewItem
            For Each item In Me.Items
                Dim c As Contact = CType(item.Tag, Contact)
                If c Is Nothing Then
                ElseIf c.Email = Contact.Email Then
                    ' The index is captured before Remove, while the item still belongs to the
                    ' list.
                    Dim index As Integer = item.Index
                    item.Remove()

                    ' The next item has moved up into the removed one's place.
                    If index < Me.Items.Count Then
                        Me.Items(index).Selected = True
                        Me.Items(index).EnsureVisible()
                    ElseIf index > 0 Then
                        Me.Items(index - 1).Selected = True
                        Me.Items(index - 1).EnsureVisible()
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

#End Region

    Private Sub ContactsList_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.Columns.Count = 1 Then
            Me.Columns.Item(0).Width = Me.Width - 30
        ElseIf Me.Columns.Count = 2 Then
            Me.Columns.Item(0).Width = Me.Width - 30 - SubColumnWidth
            Me.Columns.Item(1).Width = SubColumnWidth
        End If
    End Sub

#Region "Adding contacts"
    ''' <summary>
    ''' Sorting is turned off while rows are added so each Add is not re-sorted, then the list is
    ''' sorted ascending by text. The filter is a case-insensitive substring test on Email only:
    ''' "Ob" keeps "bob@x".
    ''' </summary>
    Private Sub RefreshItems(Optional ByVal Filter As String = Nothing)
        Me.BeginUpdate()
        Me.ListViewItemSorter = Nothing
        Me.Sorting = SortOrder.None

        Me.Items.Clear()
        If String.IsNullOrEmpty(Filter) Then
            For Each Contact As Contact In ContactHandler.Contacts
                Me.Items.Add(ContactToItem(Contact))
            Next
        Else
            For Each Contact As Contact In ContactHandler.Contacts
                If Contact.Email.ToLower.Contains(Filter.ToLower) Then
                    Me.Items.Add(ContactToItem(Contact))
                End If
            Next
        End If

        Me.Sorting = SortOrder.Ascending
        Me.Sort()
        Me.EndUpdate()
    End Sub
    Private Function ContactToItem(ByVal Contact As Contact) As ListViewItem
        If Contact Is Nothing Then
            Return Nothing
        End If
        Dim lvi As New ListViewItem
        ' Falls back to Email when the display name is empty.
        If CurrentUser.Settings.ShowContactBy = MessengerDiscovery2Core.Settings.ShowContactByTypes.DisplayName Then
            If String.IsNullOrEmpty(Contact.DisplayFriendlyName) Then
                lvi.Text = Contact.Email
            Else
                lvi.Text = Contact.DisplayFriendlyName
            End If
        Else
            lvi.Text = Contact.Email
        End If
        lvi.Tag = Contact
        ' Index into MDMain.Instance.lstStatusIcons, which the constructor assigns as both image
        ' lists.
        lvi.ImageIndex = Contact.StatusAsImageIndex
        Return lvi
    End Function
#End Region

End Class
