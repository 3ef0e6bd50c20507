<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmURLCheck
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
        Me.lblChecking = New System.Windows.Forms.Label
        Me.lblURL = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblChecking
        '
        Me.lblChecking.BackColor = System.Drawing.Color.Transparent
        Me.lblChecking.ForeColor = System.Drawing.Color.Black
        Me.lblChecking.Location = New System.Drawing.Point(12, 38)
        Me.lblChecking.Name = "lblChecking"
        Me.lblChecking.Size = New System.Drawing.Size(333, 20)
        Me.lblChecking.TabIndex = 0
        Me.lblChecking.Text = "Checking URL for safety..."
        '
        'lblURL
        '
        Me.lblURL.BackColor = System.Drawing.Color.Transparent
        Me.lblURL.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblURL.ForeColor = System.Drawing.Color.Blue
        Me.lblURL.Location = New System.Drawing.Point(12, 58)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(333, 20)
        Me.lblURL.TabIndex = 3
        Me.lblURL.Text = "http://www.bla.com/"
        '
        'frmURLCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(357, 112)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblURL)
        Me.Controls.Add(Me.lblChecking)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmURLCheck"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MessengerDiscovery Phishing Protection"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblChecking As System.Windows.Forms.Label
    Friend WithEvents lblURL As System.Windows.Forms.Label
End Class
