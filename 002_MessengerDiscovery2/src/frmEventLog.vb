' A contact event log window that is kept as one shared instance and hidden instead of closed.
' Events sit in lstEvents. Each change in the docked MDSearch box rebuilds lstResults from the
' rows whose contact column matches, then swaps which list is visible. Searchcancel swaps the
' lists back. Both lists overlay each other at the origin and are resized together on every form
' resize, with the Event column taking the leftover width. The right-click menu works from the
' selected row's Tag, which holds an email address.
Imports System.ComponentModel

Public Class frmEventLog
    Inherits Form
    ''' <summary>
    ''' Set only by the first form constructed; later constructions leave it pointing at that first
    ''' form.
    ''' </summary>
    Public Shared Instance As frmEventLog

    Public Enum MD_EVENTLOG_ICON
        MD_ONLINE_ICON = 0
        MD_OFFLINE_ICON = 1
        MD_BUSY_ICON = 2
        MD_AWAY_ICON = 3
        MD_MSN_MESSENGER = 4
        MD_MSN_CONVERSATION = 5
        MD_PLUS = 6
        MD_DELETE = 7
    End Enum

    ''' <summary>
    ''' Restores the window if it was minimized and brings it to the front. The search text is
    ''' written once before and again after the form is shown.
    ''' </summary>
    Public Sub ShowEventsFor(ByVal strEmail As String)
        SearchBox.TextBox.Text = strEmail
        Me.WindowState = FormWindowState.Normal
        Me.BringToFront()
        Me.Show()
        SearchBox.TextBox.Text = strEmail
    End Sub

    Private Sub frmEventLog_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling the close keeps the form alive, so Instance and the logged rows survive; the
        ' search is cleared for the next opening.
        e.Cancel = True
        SearchBox.ClearTextBox()
        Me.Hide()
    End Sub

    Private Sub frmEventLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.MainIcon
        ' Both lists share the top-left corner, so only their Visible flags decide which one is
        ' seen.
        Me.lstEvents.Location = New Point(0, 0)
        Me.lstResults.Location = Me.lstEvents.Location
        RefreshLanguage()
    End Sub
    
    ''' <summary>
    ''' Fits the Time column to its content when rows exist, else sets it to 80. The Event column
    ''' gets the remaining width minus 20; for example, width 600 with Time 120 and Contact 150
    ''' gives Event 310. Any error is swallowed.
    ''' </summary>
    Protected Friend Sub RefreshColumns()
        Try
            If Me.lstEvents.Items.Count > 0 Then
                Me.lstEvents.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
            Else
                Me.lstEvents.Columns(0).Width = 80
            End If
            Me.lstEvents.Columns(2).Width = Me.ClientSize.Width - Me.lstEvents.Columns(0).Width - Me.lstEvents.Columns(1).Width - 20
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same layout rule as RefreshColumns, applied to the search results list but without exception
    ''' handling.
    ''' </summary>
    Private Sub RefreshSearchColumns()
        If Me.lstResults.Items.Count > 0 Then
            Me.lstResults.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
        Else
            Me.lstResults.Columns(0).Width = 80
        End If
        Me.lstResults.Columns(2).Width = Me.ClientSize.Width - Me.lstResults.Columns(0).Width - Me.lstResults.Columns(1).Width - 20
    End Sub
    ''' <summary>
    ''' Created with this form passed in; its SearchChanged and Searchcancel events drive the
    ''' switching between the two lists.
    ''' </summary>
    Public WithEvents SearchBox As New MDSearch(Me)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        If Not Instance Is Nothing Then Exit Sub
        ' Only the first form registers itself and sizes its columns and docks the search box; any
        ' later instance exits before these steps.
        Instance = Me
        RefreshColumns()
        RefreshSearchColumns()
        SearchBox.Dock = DockStyle.Bottom

    End Sub
    ''' <summary>
    ''' Each label is looked up through Language with an English default, and the IM item falls back
    ''' to its current text. An error skips the labels after it.
    ''' </summary>
    Protected Friend Sub RefreshLanguage()
        Try
            Me.SearchBox.DefaultText = Language.EventLog("Search", "Search for contact events...")
            Me.lstResults.Columns(0).Text = Language.EventLog("Time", "Time")
            Me.lstResults.Columns(1).Text = Language.EventLog("Contact", "Contact")
            Me.lstResults.Columns(2).Text = Language.EventLog("Event", "Event")

            Me.lstEvents.Columns(0).Text = Language.EventLog("Time", "Time")
            Me.lstEvents.Columns(1).Text = Language.EventLog("Contact", "Contact")
            Me.lstEvents.Columns(2).Text = Language.EventLog("Event", "Event")

            Me.ClearEventLogToolStripMenuItem.Text = Language.EventLog("Clear", "Clear Event Log")
            Me.OpenInstantMessageWindowToolStripMenuItem.Text = Language.Alerts("OpenIM", Me.OpenInstantMessageWindowToolStripMenuItem.Text)

            Me.Text = Language.EventLog("Title", "Event Log")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Set while the Resize handler runs, so that Resize events raised by the size changes inside
    ''' it return at once.
    ''' </summary>
    Dim blInResize As Boolean = False
    Dim blOR2 As Boolean = False
    Private Sub frmEventLog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If blInResize Then Exit Sub
        blInResize = True
        ' The lists fill the client area above the search box, which is docked at the bottom.
        Me.lstEvents.Height = Me.ClientSize.Height - Me.SearchBox.Height
        Me.lstEvents.Width = Me.ClientSize.Width

        Me.lstResults.Height = Me.lstEvents.Height
        Me.lstResults.Width = Me.ClientSize.Width

        Me.RefreshColumns()
        Me.RefreshSearchColumns()
        blInResize = False
    End Sub
    ''' <summary>
    ''' The column last sorted. Its Tag holds "&gt;" for ascending or "&lt;" for descending.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader

    Private Sub lstEvents_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstEvents.ColumnClick
        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = Me.lstEvents.Columns(e.Column)

        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        ' Clicking Time once sorts ascending (">"), again descending ("<"), and a third time
        ' ascending. Clicking a different column clears the old Tag and starts at ascending.
        If m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Tag.StartsWith(">") Then
                    sort_order = SortOrder.Descending
                Else
                    sort_order = SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumn.Tag = ""
        End If

        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        If sort_order = SortOrder.Ascending Then
            m_SortingColumn.Tag = ">"
        Else
            m_SortingColumn.Tag = "<"
        End If


        ' Create a comparer.
        Me.lstEvents.ListViewItemSorter = New ListViewComparer(e.Column, sort_order)

        ' Sort.
        Me.lstEvents.Sort()
    End Sub

    Private Sub lstResults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResults.Click

    End Sub

    Private Sub SearchBox_Searchcancel() Handles SearchBox.Searchcancel
        Me.lstResults.Visible = False
        Me.lstEvents.Visible = True
    End Sub
    ''' <summary>
    ''' Rebuilds the results from scratch on each change. It does a case-insensitive substring match
    ''' of the trimmed search text against the Contact column, copying the time, icons, contact and
    ''' event of each hit.
    ''' </summary>
    Private Sub SearchBox_SearchChanged() Handles SearchBox.SearchChanged
        Me.lstResults.BeginUpdate()
        Dim lMatches As Long = 0
        Me.lstResults.Items.Clear()
        For iTmp As Integer = 0 To Me.lstEvents.Items.Count - 1
            Dim strContact As String = Me.lstEvents.Items(iTmp).SubItems(1).Text
            ' " bob " is trimmed to "bob" and matches "Bob Smith". An empty trimmed search makes
            ' IndexOf return 0, so every row matches.
            If strContact.IndexOf(Me.SearchBox.SearchText.Trim, System.StringComparison.InvariantCultureIgnoreCase) > -1 Then
                Dim objLine As New ListViewItem
                With objLine
                    .Text = Me.lstEvents.Items(iTmp).Text
                    .ImageIndex = Me.lstEvents.Items(iTmp).ImageIndex
                    .StateImageIndex = Me.lstEvents.Items(iTmp).StateImageIndex
                    .SubItems.Add(Me.lstEvents.Items(iTmp).SubItems(1).Text)
                    .SubItems.Add(Me.lstEvents.Items(iTmp).SubItems(2).Text)
                End With
                lMatches += 1
                Me.lstResults.Items.Add(objLine)
            End If
        Next
        ' With no matches, a blank spacer row is added and then a row whose first subitem shows
        ' the message in the Contact column.
        If lMatches = 0 Then
            Dim objLine As New ListViewItem
            With objLine
                .Text = Nothing
                .ImageIndex = -1
                .StateImageIndex = -1
            End With
            Me.lstResults.Items.Add(objLine)

            Dim objLine2 As New ListViewItem
            With objLine2
                .Text = Nothing
                .ImageIndex = -1
                .StateImageIndex = -1
                .SubItems.Add(Language.EventLog("NoResults", "No events found."))
            End With
            Me.lstResults.Items.Add(objLine2)
        End If
        ' Columns are resized after filling so Time fits the new rows. BeginUpdate and EndUpdate
        ' hold off redrawing during the rebuild.
        Me.RefreshSearchColumns()
        Me.lstResults.Visible = True
        Me.lstEvents.Visible = False
        Me.lstResults.EndUpdate()
    End Sub
    Private Sub lstEvents_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstEvents.MouseClick
        ' The menu shows only when the selected row has an email Tag. The separator and IM item
        ' are hidden for the current user's own address. With no selection, SelectedItems(0)
        ' throws, the error is caught, and no menu appears.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                Dim strEmail As String = CType(Me.lstEvents.SelectedItems(0).Tag, String)
                If Not String.IsNullOrEmpty(strEmail) Then
                    Me.ToolStripSeparator1.Visible = Not strEmail = CurrentUser.Email
                    Me.OpenInstantMessageWindowToolStripMenuItem.Visible = Not strEmail = CurrentUser.Email
                    Me.mnuLog.Show(Me.lstEvents, e.Location)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub ClearEventLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearEventLogToolStripMenuItem.Click
        Try
            ' Only lstEvents is cleared; lstResults keeps its rows until the next search rebuilds
            ' it.
            Me.lstEvents.Items.Clear()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lstEvents_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstEvents.SelectedIndexChanged

    End Sub

    Private Sub OpenInstantMessageWindowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenInstantMessageWindowToolStripMenuItem.Click
        Try
            ' Opens an IM window through WLMAPI for the selected row's Tag address. With no
            ' selection the indexing throws, the error is caught, and nothing opens.
            If Not Me.lstEvents.SelectedItems(0) Is Nothing Then
                Dim strEmail As String = CType(Me.lstEvents.SelectedItems(0).Tag, String)
                WLMAPI.OpenIMWindow(strEmail)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
