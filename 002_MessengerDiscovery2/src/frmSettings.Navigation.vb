' Routes clicks on the owner-drawn category and sub-tab buttons to ShowSettings. ShowSettings
' selects the matching page of MainCategory and the matching page of the TabControl inside it,
' then moves the buttons' highlight to match. Category holds the current category, and LastTab
' remembers the sub-tab last picked in each category, so returning to a category reopens where the
' user left it.
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    Private WithEvents PinnedContacts As ContactListView
    Private WithEvents AlertFilter As ContactListView

#Region "General Settings"

#Region "Classes"
    ''' <summary>
    ''' Reopens the category at the sub-tab stored for it in LastTab, which stays 0 until
    ''' Tab_Clicked records another.
    ''' </summary>
    Private Sub Category_Clicked(ByVal intIndex As Integer)
        ShowSettings(intIndex, LastTab(intIndex))
    End Sub

    ''' <summary>
    ''' Records the choice under the current category before showing it, so Category_Clicked can
    ''' restore it later.
    ''' </summary>
    Private Sub Tab_Clicked(ByVal intIndex As Integer)
        LastTab(Category) = intIndex
        ShowSettings(Category, intIndex)
    End Sub

    Public Sub ShowSettings(ByVal intCategory As Integer, ByVal intSubCategory As Integer)
        Try
            SuspendLayout()
            Category = intCategory
            MainCategory.SelectedTab = MainCategory.TabPages.Item(intCategory)
            ' The pages show through the 430 x 450 area at (180, 128) only, the rest of the form
            ' being its own painted background and buttons.
            MainCategory.Bounds = New Rectangle(180, 128, 430, 450)

            Dim tab As TabControl = Nothing
            ' Only the first TabControl among the page's direct children serves as its sub-tab
            ' strip.
            For Each ctl As Control In MainCategory.SelectedTab.Controls
                If TypeOf ctl Is TabControl Then
                    tab = CType(ctl, TabControl)
                    Exit For
                End If
            Next
            ' A page without a TabControl stops here and leaves the button highlights as they
            ' were; Finally still resumes layout.
            If IsNothing(tab) Then Exit Sub
            tab.SelectedTab = tab.TabPages.Item(intSubCategory)
            For N As Integer = 0 To UBound(categoryButton)
                categoryButton(N).IsSelected = False
            Next
            categoryButton(intCategory).IsSelected = True
            For N As Integer = 0 To UBound(TabButton)
                TabButton(N).IsSelected = False
            Next
            TabButton(intSubCategory).IsSelected = True
            ' Sub-tab captions are keyed by Category, so they are reloaded after it changes.
            LoadSubCategoryButtonLanguage()
        Catch ex As Exception
            MsgBox("Show settings error " & ex.Message)
        Finally
            ResumeLayout()
        End Try
    End Sub

#End Region

#Region "Functions"
    Public Sub ResizeAfterLanguage()
        CommandPrefix.Left = CommandPrefixLabel.Left + CommandPrefixLabel.Width + TextBoxLabelPadding
        ' Apply sits 36 pixels in from the right edge, and Cancel and OK follow leftwards with
        ' 12-pixel gaps; on a 640-wide form with 75-wide buttons that gives 529, 442 and 355.
        btnApply.Left = Size.Width - btnApply.Width - 36
        btnApply.Top = 586
        btnCancel.Left = btnApply.Left - btnCancel.Width - 12
        btnCancel.Top = btnApply.Top
        btnOk.Left = btnCancel.Left - btnOk.Width - 12
        btnOk.Top = btnCancel.Top
        AlertStyle.Left = lblAlertStyle.Width + 10
    End Sub

#End Region

#End Region
End Class
