<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Alert
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CloseButton = New System.Windows.Forms.Label()
        Me.MoveButton = New System.Windows.Forms.Label()
        Me.PinButton = New System.Windows.Forms.Label()
        Me.tmrClose = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CloseButton.Location = New System.Drawing.Point(12, 18)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(55, 55)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "Close Button"
        '
        'MoveButton
        '
        Me.MoveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MoveButton.Location = New System.Drawing.Point(12, 73)
        Me.MoveButton.Name = "MoveButton"
        Me.MoveButton.Size = New System.Drawing.Size(55, 55)
        Me.MoveButton.TabIndex = 1
        Me.MoveButton.Text = "Move Button"
        '
        'PinButton
        '
        Me.PinButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PinButton.Location = New System.Drawing.Point(12, 128)
        Me.PinButton.Name = "PinButton"
        Me.PinButton.Size = New System.Drawing.Size(55, 55)
        Me.PinButton.TabIndex = 2
        Me.PinButton.Text = "Pin Button"
        '
        'tmrClose
        '
        Me.tmrClose.Interval = 15000
        '
        'Alert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 264)
        Me.Controls.Add(Me.PinButton)
        Me.Controls.Add(Me.MoveButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Name = "Alert"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MessengerDiscovery Alert"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CloseButton As System.Windows.Forms.Label
    Friend WithEvents MoveButton As System.Windows.Forms.Label
    Friend WithEvents PinButton As System.Windows.Forms.Label
    Friend WithEvents tmrClose As System.Windows.Forms.Timer
End Class
