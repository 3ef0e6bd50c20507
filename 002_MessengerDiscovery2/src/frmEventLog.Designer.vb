<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEventLog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEventLog))
        Me.lstEvents = New System.Windows.Forms.ListView
        Me.hdrTime = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.hdrContact = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.hdrEvent = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.mnuLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenInstantMessageWindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ClearEventLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.lstEventIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lstResults = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.mnuLog.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstEvents
        '
        Me.lstEvents.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstEvents.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hdrTime, Me.hdrContact, Me.hdrEvent})
        Me.lstEvents.FullRowSelect = True
        Me.lstEvents.HideSelection = False
        Me.lstEvents.LabelWrap = False
        Me.lstEvents.LargeImageList = Me.lstEventIcons
        Me.lstEvents.Location = New System.Drawing.Point(336, 19)
        Me.lstEvents.Margin = New System.Windows.Forms.Padding(0)
        Me.lstEvents.MultiSelect = False
        Me.lstEvents.Name = "lstEvents"
        Me.lstEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstEvents.Size = New System.Drawing.Size(193, 313)
        Me.lstEvents.SmallImageList = Me.lstEventIcons
        Me.lstEvents.TabIndex = 0
        Me.lstEvents.UseCompatibleStateImageBehavior = False
        Me.lstEvents.View = System.Windows.Forms.View.Details
        '
        'hdrTime
        '
        Me.hdrTime.Text = "Time"
        Me.hdrTime.Width = 150
        '
        'hdrContact
        '
        Me.hdrContact.Text = "Contact"
        Me.hdrContact.Width = 200
        '
        'hdrEvent
        '
        Me.hdrEvent.Text = "Event"
        Me.hdrEvent.Width = 150
        '
        'mnuLog
        '
        Me.mnuLog.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenInstantMessageWindowToolStripMenuItem, Me.ToolStripSeparator1, Me.ClearEventLogToolStripMenuItem})
        Me.mnuLog.Name = "mnuLog"
        Me.mnuLog.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuLog.ShowImageMargin = False
        Me.mnuLog.Size = New System.Drawing.Size(223, 54)
        '
        'OpenInstantMessageWindowToolStripMenuItem
        '
        Me.OpenInstantMessageWindowToolStripMenuItem.Name = "OpenInstantMessageWindowToolStripMenuItem"
        Me.OpenInstantMessageWindowToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.OpenInstantMessageWindowToolStripMenuItem.Text = "Open Instant Message Window..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(219, 6)
        '
        'ClearEventLogToolStripMenuItem
        '
        Me.ClearEventLogToolStripMenuItem.Name = "ClearEventLogToolStripMenuItem"
        Me.ClearEventLogToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.ClearEventLogToolStripMenuItem.Text = "Clear Event Log"
        '
        'lstEventIcons
        '
        Me.lstEventIcons.ImageStream = CType(resources.GetObject("lstEventIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lstEventIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.lstEventIcons.Images.SetKeyName(0, "buddy-online.ico")
        Me.lstEventIcons.Images.SetKeyName(1, "buddy-offline.ico")
        Me.lstEventIcons.Images.SetKeyName(2, "buddy-busy.ico")
        Me.lstEventIcons.Images.SetKeyName(3, "buddy-away.ico")
        Me.lstEventIcons.Images.SetKeyName(4, "msgexe_icon_8.ico")
        Me.lstEventIcons.Images.SetKeyName(5, "msgres_icon_47.ico")
        Me.lstEventIcons.Images.SetKeyName(6, "msgres_icon_84.ico")
        Me.lstEventIcons.Images.SetKeyName(7, "msgres_icon_91.ico")
        '
        'lstResults
        '
        Me.lstResults.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lstResults.FullRowSelect = True
        Me.lstResults.HideSelection = False
        Me.lstResults.LabelWrap = False
        Me.lstResults.LargeImageList = Me.lstEventIcons
        Me.lstResults.Location = New System.Drawing.Point(21, 19)
        Me.lstResults.Margin = New System.Windows.Forms.Padding(0)
        Me.lstResults.MultiSelect = False
        Me.lstResults.Name = "lstResults"
        Me.lstResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstResults.Size = New System.Drawing.Size(292, 294)
        Me.lstResults.SmallImageList = Me.lstEventIcons
        Me.lstResults.TabIndex = 1
        Me.lstResults.UseCompatibleStateImageBehavior = False
        Me.lstResults.View = System.Windows.Forms.View.Details
        Me.lstResults.Visible = False
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Time"
        Me.ColumnHeader1.Width = 150
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Contact"
        Me.ColumnHeader2.Width = 200
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Event"
        Me.ColumnHeader3.Width = 150
        '
        'frmEventLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 322)
        Me.Controls.Add(Me.lstResults)
        Me.Controls.Add(Me.lstEvents)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(400, 180)
        Me.Name = "frmEventLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Event Log"
        Me.mnuLog.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstEvents As System.Windows.Forms.ListView
    Friend WithEvents lstEventIcons As System.Windows.Forms.ImageList
    Friend WithEvents hdrContact As System.Windows.Forms.ColumnHeader
    Friend WithEvents hdrEvent As System.Windows.Forms.ColumnHeader
    Friend WithEvents hdrTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstResults As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuLog As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ClearEventLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenInstantMessageWindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
