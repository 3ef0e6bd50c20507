<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContacts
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
        Me.Email = New System.Windows.Forms.Label
        Me.FriendlyName = New System.Windows.Forms.Label
        Me.PSM = New System.Windows.Forms.Label
        Me.MessengerVersion = New System.Windows.Forms.Label
        Me.MessengerVersionImage = New System.Windows.Forms.PictureBox
        Me.MsgsSent = New System.Windows.Forms.Label
        Me.MsgsSentImage = New System.Windows.Forms.PictureBox
        Me.MsgsReceived = New System.Windows.Forms.Label
        Me.MsgsReceivedImage = New System.Windows.Forms.PictureBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.PersonalMessageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.MessengerVersionImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MsgsSentImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MsgsReceivedImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Email
        '
        Me.Email.BackColor = System.Drawing.Color.Transparent
        Me.Email.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Email.Location = New System.Drawing.Point(134, 46)
        Me.Email.Name = "Email"
        Me.Email.Size = New System.Drawing.Size(191, 17)
        Me.Email.TabIndex = 0
        Me.Email.Text = "Email"
        Me.Email.Visible = False
        '
        'FriendlyName
        '
        Me.FriendlyName.BackColor = System.Drawing.Color.Transparent
        Me.FriendlyName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FriendlyName.Location = New System.Drawing.Point(134, 63)
        Me.FriendlyName.Name = "FriendlyName"
        Me.FriendlyName.Size = New System.Drawing.Size(191, 13)
        Me.FriendlyName.TabIndex = 1
        Me.FriendlyName.Text = "FriendlyName"
        Me.FriendlyName.Visible = False
        '
        'PSM
        '
        Me.PSM.BackColor = System.Drawing.Color.Transparent
        Me.PSM.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PSM.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PSM.Location = New System.Drawing.Point(134, 76)
        Me.PSM.Name = "PSM"
        Me.PSM.Size = New System.Drawing.Size(191, 13)
        Me.PSM.TabIndex = 2
        Me.PSM.Text = "PSM"
        Me.PSM.Visible = False
        '
        'MessengerVersion
        '
        Me.MessengerVersion.AutoSize = True
        Me.MessengerVersion.BackColor = System.Drawing.Color.Transparent
        Me.MessengerVersion.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MessengerVersion.Location = New System.Drawing.Point(154, 110)
        Me.MessengerVersion.Name = "MessengerVersion"
        Me.MessengerVersion.Size = New System.Drawing.Size(106, 13)
        Me.MessengerVersion.TabIndex = 5
        Me.MessengerVersion.Text = "Messenger version:"
        Me.MessengerVersion.Visible = False
        '
        'MessengerVersionImage
        '
        Me.MessengerVersionImage.BackColor = System.Drawing.Color.Transparent
        Me.MessengerVersionImage.Location = New System.Drawing.Point(135, 111)
        Me.MessengerVersionImage.Name = "MessengerVersionImage"
        Me.MessengerVersionImage.Size = New System.Drawing.Size(5, 5)
        Me.MessengerVersionImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.MessengerVersionImage.TabIndex = 6
        Me.MessengerVersionImage.TabStop = False
        Me.MessengerVersionImage.Visible = False
        '
        'MsgsSent
        '
        Me.MsgsSent.AutoSize = True
        Me.MsgsSent.BackColor = System.Drawing.Color.Transparent
        Me.MsgsSent.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MsgsSent.Location = New System.Drawing.Point(154, 132)
        Me.MsgsSent.Name = "MsgsSent"
        Me.MsgsSent.Size = New System.Drawing.Size(85, 13)
        Me.MsgsSent.TabIndex = 7
        Me.MsgsSent.Text = "Messages sent:"
        Me.MsgsSent.Visible = False
        '
        'MsgsSentImage
        '
        Me.MsgsSentImage.BackColor = System.Drawing.Color.Transparent
        Me.MsgsSentImage.Location = New System.Drawing.Point(135, 133)
        Me.MsgsSentImage.Name = "MsgsSentImage"
        Me.MsgsSentImage.Size = New System.Drawing.Size(5, 5)
        Me.MsgsSentImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.MsgsSentImage.TabIndex = 8
        Me.MsgsSentImage.TabStop = False
        Me.MsgsSentImage.Visible = False
        '
        'MsgsReceived
        '
        Me.MsgsReceived.AutoSize = True
        Me.MsgsReceived.BackColor = System.Drawing.Color.Transparent
        Me.MsgsReceived.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MsgsReceived.Location = New System.Drawing.Point(154, 155)
        Me.MsgsReceived.Name = "MsgsReceived"
        Me.MsgsReceived.Size = New System.Drawing.Size(105, 13)
        Me.MsgsReceived.TabIndex = 9
        Me.MsgsReceived.Text = "Messages received:"
        Me.MsgsReceived.Visible = False
        '
        'MsgsReceivedImage
        '
        Me.MsgsReceivedImage.BackColor = System.Drawing.Color.Transparent
        Me.MsgsReceivedImage.Location = New System.Drawing.Point(135, 156)
        Me.MsgsReceivedImage.Name = "MsgsReceivedImage"
        Me.MsgsReceivedImage.Size = New System.Drawing.Size(5, 5)
        Me.MsgsReceivedImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.MsgsReceivedImage.TabIndex = 10
        Me.MsgsReceivedImage.TabStop = False
        Me.MsgsReceivedImage.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.PersonalMessageToolStripMenuItem, Me.ToolStripSeparator1, Me.AllToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ContextMenuStrip1.ShowImageMargin = False
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(144, 98)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(143, 22)
        Me.ToolStripMenuItem1.Text = "Display Picture"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(143, 22)
        Me.ToolStripMenuItem2.Text = "Friendly Name"
        '
        'PersonalMessageToolStripMenuItem
        '
        Me.PersonalMessageToolStripMenuItem.Name = "PersonalMessageToolStripMenuItem"
        Me.PersonalMessageToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.PersonalMessageToolStripMenuItem.Text = "Personal Message"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(140, 6)
        '
        'AllToolStripMenuItem
        '
        Me.AllToolStripMenuItem.Name = "AllToolStripMenuItem"
        Me.AllToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.AllToolStripMenuItem.Text = "All"
        '
        'frmContacts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(423, 326)
        Me.Controls.Add(Me.MessengerVersion)
        Me.Controls.Add(Me.MsgsReceived)
        Me.Controls.Add(Me.MsgsReceivedImage)
        Me.Controls.Add(Me.MsgsSent)
        Me.Controls.Add(Me.MsgsSentImage)
        Me.Controls.Add(Me.PSM)
        Me.Controls.Add(Me.MessengerVersionImage)
        Me.Controls.Add(Me.FriendlyName)
        Me.Controls.Add(Me.Email)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmContacts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Contacts"
        CType(Me.MessengerVersionImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MsgsSentImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MsgsReceivedImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Email As System.Windows.Forms.Label
    Friend WithEvents FriendlyName As System.Windows.Forms.Label
    Friend WithEvents PSM As System.Windows.Forms.Label
    Friend WithEvents MessengerVersion As System.Windows.Forms.Label
    Friend WithEvents MessengerVersionImage As System.Windows.Forms.PictureBox
    Friend WithEvents MsgsSent As System.Windows.Forms.Label
    Friend WithEvents MsgsSentImage As System.Windows.Forms.PictureBox
    Friend WithEvents MsgsReceived As System.Windows.Forms.Label
    Friend WithEvents MsgsReceivedImage As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersonalMessageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
