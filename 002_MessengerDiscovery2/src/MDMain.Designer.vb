<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDMain))
        Me.TrayMenu = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TrayMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ContactsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeneralSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AccountSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_EventLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.MessengerDiscoveryTodayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HomeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MessengerDiscoveryHomeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MessenegrDiscoveryTodayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MessengerDisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FacebookMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SignInOutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lstStatusIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.TrayMenuStrip.SuspendLayout()
        Me.FacebookMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TrayMenu
        '
        Me.TrayMenu.ContextMenuStrip = Me.TrayMenuStrip
        Me.TrayMenu.Text = "MessengerDiscovery 2"
        '
        'TrayMenuStrip
        '
        Me.TrayMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContactsToolStripMenuItem1, Me.ToolStripMenuItem1, Me.SettingsToolStripMenuItem2, Me.Menu_EventLog, Me.MessengerDiscoveryTodayToolStripMenuItem, Me.HomeToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.TrayMenuStrip.Name = "TrayMenuStrip"
        Me.ContactsToolStripMenuItem1.Text = "Contacts"
        Me.ToolStripMenuItem1.Text = "Webcam recorder"
        Me.ToolStripMenuItem1.Image = My.Resources.webcam_recorder
        Me.SettingsToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GeneralSettingsToolStripMenuItem, Me.AccountSettingsToolStripMenuItem})
        Me.SettingsToolStripMenuItem2.Text = "Settings"
        Me.GeneralSettingsToolStripMenuItem.Text = "General settings"
        Me.AccountSettingsToolStripMenuItem.Text = "Account settings"
        Me.Menu_EventLog.Text = "Event log"
        Me.MessengerDiscoveryTodayToolStripMenuItem.Text = "MessengerDiscovery Today"
        Me.HomeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MessengerDiscoveryHomeToolStripMenuItem, Me.MessenegrDiscoveryTodayToolStripMenuItem, Me.MessengerDisToolStripMenuItem})
        Me.HomeToolStripMenuItem.Text = "MessengerDiscovery Home"
        Me.MessengerDiscoveryHomeToolStripMenuItem.Text = "Homepage"
        Me.MessenegrDiscoveryTodayToolStripMenuItem.Text = "Today"
        Me.MessengerDisToolStripMenuItem.Text = "Forums"
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'FacebookMenuStrip
        '
        Me.FacebookMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SignInOutToolStripMenuItem})
        Me.FacebookMenuStrip.Name = "FacebookMenuStrip"
        Me.SignInOutToolStripMenuItem.Text = "Sign in"
        '
        'lstStatusIcons
        '
        Me.lstStatusIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.lstStatusIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.lstStatusIcons.Images.Add(CType(resources.GetObject("lstStatusIcons.available"), System.Drawing.Image))
        Me.lstStatusIcons.Images.Add(CType(resources.GetObject("lstStatusIcons.offline"), System.Drawing.Image))
        Me.lstStatusIcons.Images.Add(CType(resources.GetObject("lstStatusIcons.away"), System.Drawing.Image))
        '
        'MDMain
        '
        Me.ClientSize = New System.Drawing.Size(120, 30)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = My.Resources.MainIcon
        Me.Name = "MDMain"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.Text = "MessengerDiscovery 2.Net"
        Me.TrayMenuStrip.ResumeLayout(False)
        Me.FacebookMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents TrayMenu As System.Windows.Forms.NotifyIcon
    Friend WithEvents TrayMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContactsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeneralSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccountSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_EventLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MessengerDiscoveryTodayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HomeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MessengerDiscoveryHomeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MessenegrDiscoveryTodayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MessengerDisToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FacebookMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SignInOutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lstStatusIcons As System.Windows.Forms.ImageList
End Class
