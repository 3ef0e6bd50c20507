Imports System.IO.Compression
Imports System.Diagnostics.FileVersionInfo
Imports System.Runtime.InteropServices
Imports MessageFactory

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even when disposing the designer
        ' components throws.
        Try
            ' When disposing is False the call comes from the finalizer, where other managed
            ' objects may already have been finalized, so the component container is only disposed
            ' on an explicit Dispose. The Nothing check covers a form whose container was never
            ' created.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container also disposes every component that was added to it, so
                ' anything registered there is released together with the form instead of
                ' lingering until garbage collection.
                components.Dispose()
            End If
        Finally
            ' Passing the same flag on lets the base Form tell an explicit Dispose from
            ' finalization; on an explicit Dispose it destroys its window handle and disposes its
            ' child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field here is declared WithEvents, so a method of this class with a Handles
    ''' clause naming the field is hooked up when the field is assigned and unhooked when the field
    ''' is replaced or set to Nothing. Friend access lets other code in the same assembly reach
    ''' these controls directly.
    ''' </summary>
    Friend WithEvents MainCategory As Controls.TabControlEx
    Friend WithEvents Cat_MD As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A TabControl displays only the TabPage at its SelectedIndex, but the controls on the hidden
    ''' pages still exist and keep their values, so they can be read whichever page is showing.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Cat_WLM As System.Windows.Forms.TabPage
    Friend WithEvents Cat_IM As System.Windows.Forms.TabPage
    Friend WithEvents Cat_Alerts As System.Windows.Forms.TabPage
    Friend WithEvents Cat_Pinned As System.Windows.Forms.TabPage
    Friend WithEvents Cat_Webcam As System.Windows.Forms.TabPage
    Friend WithEvents Cat_protection As System.Windows.Forms.TabPage
    Friend WithEvents Cat_Facebook As System.Windows.Forms.TabPage
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents WLM_GENERAL As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents IMTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl4 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl5 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl6 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage15 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage16 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A ComboBox raises SelectedIndexChanged for selections made from code as well as by the user,
    ''' so a handler attached to it also runs whenever code sets a value.
    ''' </summary>
    Friend WithEvents LanguageSelection As System.Windows.Forms.ComboBox
    Friend WithEvents InterfaceLanguageLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' CheckedChanged on a CheckBox fires both for user clicks and for code that sets Checked, not
    ''' only for user input.
    ''' </summary>
    Friend WithEvents TypingMessage As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A PictureBox does not dispose its previous Image when a new one is assigned, so whoever sets
    ''' the preview image also owns releasing it.
    ''' </summary>
    Friend WithEvents AlertSkinPreview As System.Windows.Forms.PictureBox
    Friend WithEvents AlertSkinPreviewLabel As System.Windows.Forms.Label
    Friend WithEvents CommandPrefixLabel As System.Windows.Forms.Label
    Friend WithEvents CommandPrefix As Controls.TextBoxEx
    Friend WithEvents UseGoogle As System.Windows.Forms.CheckBox
    Friend WithEvents Polygamy As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' SelectedIndex is -1 while nothing is selected, so code that reads this box must handle that
    ''' value as well as the listed items.
    ''' </summary>
    Friend WithEvents SignInOffline As System.Windows.Forms.ComboBox
    Friend WithEvents SignInOfflineLabel As System.Windows.Forms.Label
    Friend WithEvents NoIdle As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ChatName As Controls.TextBoxEx
    Friend WithEvents ChatNameLabel As System.Windows.Forms.Label
    Friend WithEvents RightAlignMessages As System.Windows.Forms.CheckBox
    Friend WithEvents CapitalizeFirstLetter As System.Windows.Forms.CheckBox
    Friend WithEvents MessageTrim As System.Windows.Forms.CheckBox
    Friend WithEvents RAContactMessages As System.Windows.Forms.CheckBox
    Friend WithEvents RemoveReceiveFormat As System.Windows.Forms.CheckBox
    Friend WithEvents RecvBringToFront As System.Windows.Forms.CheckBox
    Friend WithEvents NoBlink As System.Windows.Forms.CheckBox
    Friend WithEvents FlashScroll As System.Windows.Forms.CheckBox
    Friend WithEvents NoRecordMessage As System.Windows.Forms.CheckBox
    Friend WithEvents UnlimitedFileTransfer As System.Windows.Forms.CheckBox
    Friend WithEvents UnlimitedNudges As System.Windows.Forms.CheckBox
    Friend WithEvents NoNudgeShake As System.Windows.Forms.CheckBox
    Friend WithEvents SortContactsByLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' A ContextMenuStrip appears only when it is assigned to a control's ContextMenuStrip property
    ''' or its Show method is called, and it raises Opening before it is displayed.
    ''' </summary>
    Friend WithEvents mnuPinSkin As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PinnedInfo2 As System.Windows.Forms.Label
    Friend WithEvents PinnedInfo1 As System.Windows.Forms.Label
    Friend WithEvents AlertShowContactBy As System.Windows.Forms.ComboBox
    Friend WithEvents AlertShowContactByLabel As System.Windows.Forms.Label
    Friend WithEvents AlertSound As System.Windows.Forms.CheckBox
    Friend WithEvents AlertSoundInfo As System.Windows.Forms.Label
    Friend WithEvents NoAlertAppearOffline As System.Windows.Forms.CheckBox
    Friend WithEvents NoAlertBusy As System.Windows.Forms.CheckBox
    Friend WithEvents NoAlertAway As System.Windows.Forms.CheckBox
    Friend WithEvents AutoUnblock As System.Windows.Forms.CheckBox
    Friend WithEvents MDToday As System.Windows.Forms.CheckBox
    Friend WithEvents DisablePhotoshare As System.Windows.Forms.CheckBox
    Friend WithEvents DisableDoubleClickGroup As System.Windows.Forms.CheckBox
    Friend WithEvents FBContactRefreshLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' A TrackBar keeps Value between its Minimum and Maximum, and assigning a value outside that
    ''' range throws ArgumentOutOfRangeException, so stored values must be clamped before they are
    ''' loaded into it.
    ''' </summary>
    Friend WithEvents FBContactRefresh As System.Windows.Forms.TrackBar
    Friend WithEvents FBSounds As System.Windows.Forms.ComboBox
    Friend WithEvents SoundTheme As System.Windows.Forms.Label
    ''' <summary>
    ''' Column headers such as FBShowAnAlertWhen are only visible while the ListView's View is set
    ''' to Details.
    ''' </summary>
    Friend WithEvents lstFBAlerts As System.Windows.Forms.ListView
    Friend WithEvents FBShowAnAlertWhen As System.Windows.Forms.ColumnHeader
    Friend WithEvents InfoBox6 As Controls.InfoBox
    Friend WithEvents FBPassword As Controls.TextBoxEx
    Friend WithEvents FBPasswordCaption As System.Windows.Forms.Label
    Friend WithEvents FBEmail As Controls.TextBoxEx
    Friend WithEvents FBEmailCaption As System.Windows.Forms.Label
    Friend WithEvents LittleBandwidth As System.Windows.Forms.Label
    Friend WithEvents LotsOfBandwidth As System.Windows.Forms.Label
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
    Friend WithEvents AlertsInfo2 As System.Windows.Forms.Label
    Friend WithEvents AlertsInfo1 As System.Windows.Forms.Label
    Friend WithEvents ShowAlertWhenLabel As System.Windows.Forms.Label
    Friend WithEvents AlertSkinLabel2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox10 As System.Windows.Forms.PictureBox
    Friend WithEvents FacebookShowAlertWhen As System.Windows.Forms.Label
    Friend WithEvents FacebookAccountInfo2 As System.Windows.Forms.Label
    Friend WithEvents FacebookAccountInfo1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox11 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Clicking a Button whose DialogResult is set closes a form shown with ShowDialog and returns
    ''' that result, and it does this without needing a Click handler.
    ''' </summary>
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents CLCaption As Controls.TextBoxEx
    Friend WithEvents CLCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents FacebookEmoticons As System.Windows.Forms.CheckBox
    Friend WithEvents FacebookSyncLabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox12 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' lstFacebookSync and lstFBAlerts are separate ListView controls, so each one keeps its own
    ''' items and selection.
    ''' </summary>
    Friend WithEvents lstFacebookSync As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ShowMDBar As System.Windows.Forms.CheckBox
    Friend WithEvents MDTrayMenu As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A separate combo box from AlertShowContactBy; each keeps its own selection.
    ''' </summary>
    Friend WithEvents ShowContactBy As System.Windows.Forms.ComboBox
    Friend WithEvents Win7TrayMenu As System.Windows.Forms.CheckBox
    Friend WithEvents AlertStyle As System.Windows.Forms.ComboBox
    Friend WithEvents lblAlertStyle As System.Windows.Forms.Label
    ''' <summary>
    ''' mnuAlertSkin is a second context menu, independent of mnuPinSkin, and clicking one of its
    ''' items such as mnuDeleteAlertSkin raises that item's Click event.
    ''' </summary>
    Friend WithEvents mnuAlertSkin As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuDeleteAlertSkin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox13 As System.Windows.Forms.PictureBox
    Friend WithEvents AlertFilterInfoLabel As System.Windows.Forms.Label
    Friend WithEvents AlertFiltersLabel As System.Windows.Forms.Label
    Friend WithEvents ShowAsMobile As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A LinkLabel raises LinkClicked when its link area is clicked, and it opens nothing by
    ''' itself, so any navigation has to come from a handler.
    ''' </summary>
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel

    ''' <summary>
    ''' CharSet.Auto lets the runtime add the W or A suffix to the entry point, which on NT-based
    ''' Windows means the Unicode SetWindowTextW. SetLastError keeps the Win32 error code, so
    ''' Marshal.GetLastWin32Error can explain a False result. VBByRefStr passes the string by
    ''' reference in the Visual Basic style, so a change the native side makes to it comes back into
    ''' the caller's variable.
    ''' </summary>
    <DllImport("user32", EntryPoint:="SetWindowText", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SetWindowText( _
       ByVal hWnd As IntPtr, _
       <MarshalAs(UnmanagedType.VBByRefStr)> _
       ByRef lpstring As String) As Boolean
    End Function

    ''' <summary>
    ''' Integer fields start at 0, so Category and AlertPosition both read as 0 until some code
    ''' assigns them.
    ''' </summary>
    Private Category As Integer

    ''' <summary>
    ''' MDLabel2 is this program's own type; Title holds Nothing until an instance is assigned, so
    ''' any member access through it before then throws NullReferenceException.
    ''' </summary>
    Private Title As MDLabel2

    Private AlertPosition As Integer

    ''' <summary>
    ''' Starts as False; being Private, it is visible in every part of the partial class frmSettings
    ''' but nowhere outside it.
    ''' </summary>
    Private blRestart As Boolean

    ''' <summary>
    ''' Starts as Nothing until an image is assigned; Image implements IDisposable because it wraps
    ''' a GDI+ resource.
    ''' </summary>
    Private PNGBackgroundImage As Image

End Class
