<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmURLCheckPositive
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing AndAlso BackgroundImage IsNot Nothing Then BackgroundImage.Dispose()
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
        Me.lblCaption = New System.Windows.Forms.Label
        Me.lblUnsafe = New System.Windows.Forms.Label
        Me.lblVisitAnyway = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.lblUnsafe2 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.lblURL = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.BackColor = System.Drawing.Color.Transparent
        Me.lblCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.Color.Black
        Me.lblCaption.Location = New System.Drawing.Point(12, 9)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(222, 15)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "MessengerDiscovery Phishing Protection"
        '
        'lblUnsafe
        '
        Me.lblUnsafe.BackColor = System.Drawing.Color.Transparent
        Me.lblUnsafe.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnsafe.Location = New System.Drawing.Point(75, 41)
        Me.lblUnsafe.Name = "lblUnsafe"
        Me.lblUnsafe.Size = New System.Drawing.Size(280, 30)
        Me.lblUnsafe.TabIndex = 1
        Me.lblUnsafe.Text = "This URL is unsafe to visit"
        '
        'lblVisitAnyway
        '
        Me.lblVisitAnyway.BackColor = System.Drawing.Color.Transparent
        Me.lblVisitAnyway.Font = New System.Drawing.Font("Segoe UI", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVisitAnyway.ForeColor = System.Drawing.Color.Black
        Me.lblVisitAnyway.Location = New System.Drawing.Point(232, 81)
        Me.lblVisitAnyway.Name = "lblVisitAnyway"
        Me.lblVisitAnyway.Size = New System.Drawing.Size(123, 15)
        Me.lblVisitAnyway.TabIndex = 3
        Me.lblVisitAnyway.Text = "Visit anyway"
        Me.lblVisitAnyway.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 154)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(113, 28)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "More information"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblUnsafe2
        '
        Me.lblUnsafe2.BackColor = System.Drawing.Color.Transparent
        Me.lblUnsafe2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnsafe2.ForeColor = System.Drawing.Color.Black
        Me.lblUnsafe2.Location = New System.Drawing.Point(12, 110)
        Me.lblUnsafe2.Name = "lblUnsafe2"
        Me.lblUnsafe2.Size = New System.Drawing.Size(344, 41)
        Me.lblUnsafe2.TabIndex = 5
        Me.lblUnsafe2.Text = "MessengerDiscovery has detected that this URL is unsafe to visit. Click more info" & _
            "rmation to find out more."
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(131, 154)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(76, 28)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lblURL
        '
        Me.lblURL.BackColor = System.Drawing.Color.Transparent
        Me.lblURL.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblURL.ForeColor = System.Drawing.Color.Blue
        Me.lblURL.Location = New System.Drawing.Point(76, 65)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(278, 16)
        Me.lblURL.TabIndex = 7
        Me.lblURL.Text = "Label3"
        '
        'frmURLCheckPositive
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DodgerBlue
        Me.ClientSize = New System.Drawing.Size(366, 192)
        Me.Controls.Add(Me.lblURL)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.lblUnsafe2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblVisitAnyway)
        Me.Controls.Add(Me.lblUnsafe)
        Me.Controls.Add(Me.lblCaption)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmURLCheckPositive"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MessengerDiscovery Phishing Protection"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents lblUnsafe As System.Windows.Forms.Label
    Friend WithEvents lblVisitAnyway As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblUnsafe2 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblURL As System.Windows.Forms.Label
End Class
