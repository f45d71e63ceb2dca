<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Friend _components As System.ComponentModel.IContainer

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents BindingNavigator1 As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorDeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents MenuStrip2 As System.Windows.Forms.MenuStrip
    Friend WithEvents AutofitColumnsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutofitRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefaultRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ChangeRegExLibraryButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents MatchLinksCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ListLinksCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents MatchReferencesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ListVbaReferencesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents MatchPivotSourcesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ListPivotSourcesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents MatchQueriesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ListQueriesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents OneEntryOnFormulaMatchCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MatchFormulaTextCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ClearLogCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SkipClassesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CurrentLibraryTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CurrentTargetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RunningStatusTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents OneEntryOnCellMatchCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MatchCellTextCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RegExGroupsListBox As System.Windows.Forms.ListBox
    Friend WithEvents FindFileButton As System.Windows.Forms.Button
    Friend WithEvents MatchSheetNamesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MatchCommentsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SelectGroupsLabel As System.Windows.Forms.Label
    Friend WithEvents RegExSourceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents AdHocPatternRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents LibraryPatternRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents MatchVbaCodeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ListRegExLibraryCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SavePatternButton As System.Windows.Forms.Button
    Friend WithEvents RegExPatternsComboBox As System.Windows.Forms.ComboBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents FindRootFolderButton As System.Windows.Forms.Button
    Friend WithEvents StartProcessingButton As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LicenseInfoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TrialAlertLabel As System.Windows.Forms.Label
    Friend WithEvents ReportsRegExLibraryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeletePatternButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OnlineResourcesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefaultColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents WorkbookCountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NoteCountTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CopyToAdHocButton As System.Windows.Forms.Button
    Friend WithEvents DeleteAllAdHocButton As System.Windows.Forms.Button
    Friend WithEvents PatternSourceLabel As System.Windows.Forms.Label

End Class
