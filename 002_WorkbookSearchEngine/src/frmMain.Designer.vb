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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsRegExLibraryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineResourcesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CurrentTargetTextBox = New System.Windows.Forms.TextBox()
        Me.FindRootFolderButton = New System.Windows.Forms.Button()
        Me.FindFileButton = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CurrentLibraryTextBox = New System.Windows.Forms.TextBox()
        Me.ChangeRegExLibraryButton = New System.Windows.Forms.Button()
        Me.RegExSourceGroupBox = New System.Windows.Forms.GroupBox()
        Me.LibraryPatternRadioButton = New System.Windows.Forms.RadioButton()
        Me.AdHocPatternRadioButton = New System.Windows.Forms.RadioButton()
        Me.SelectGroupsLabel = New System.Windows.Forms.Label()
        Me.RegExGroupsListBox = New System.Windows.Forms.ListBox()
        Me.PatternSourceLabel = New System.Windows.Forms.Label()
        Me.RegExPatternsComboBox = New System.Windows.Forms.ComboBox()
        Me.SavePatternButton = New System.Windows.Forms.Button()
        Me.DeletePatternButton = New System.Windows.Forms.Button()
        Me.CopyToAdHocButton = New System.Windows.Forms.Button()
        Me.DeleteAllAdHocButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MatchCellTextCheckBox = New System.Windows.Forms.CheckBox()
        Me.OneEntryOnCellMatchCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.MatchFormulaTextCheckBox = New System.Windows.Forms.CheckBox()
        Me.OneEntryOnFormulaMatchCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ListQueriesCheckBox = New System.Windows.Forms.CheckBox()
        Me.MatchQueriesCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ListPivotSourcesCheckBox = New System.Windows.Forms.CheckBox()
        Me.MatchPivotSourcesCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.ListVbaReferencesCheckBox = New System.Windows.Forms.CheckBox()
        Me.MatchReferencesCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.ListLinksCheckBox = New System.Windows.Forms.CheckBox()
        Me.MatchLinksCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.MatchVbaCodeCheckBox = New System.Windows.Forms.CheckBox()
        Me.MatchCommentsCheckBox = New System.Windows.Forms.CheckBox()
        Me.SkipClassesCheckBox = New System.Windows.Forms.CheckBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.MatchSheetNamesCheckBox = New System.Windows.Forms.CheckBox()
        Me.ListRegExLibraryCheckBox = New System.Windows.Forms.CheckBox()
        Me.ClearLogCheckBox = New System.Windows.Forms.CheckBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.RunningStatusTextBox = New System.Windows.Forms.TextBox()
        Me.StartProcessingButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.MenuStrip2 = New System.Windows.Forms.MenuStrip()
        Me.AutofitColumnsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutofitRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BindingNavigator1 = New System.Windows.Forms.BindingNavigator()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.WorkbookCountTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NoteCountTextBox = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LicenseInfoTextBox = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.TrialAlertLabel = New System.Windows.Forms.Label()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me._components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        CType(Me.BindingNavigator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.RegExSourceGroupBox.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.MenuStrip2.SuspendLayout()
        Me.BindingNavigator1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(820, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem, Me.ReportsToolStripMenuItem, Me.HelpToolStripMenuItem, Me.OnlineResourcesToolStripMenuItem})
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        Me.ExitToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuitToolStripMenuItem})
        '
        'QuitToolStripMenuItem
        '
        Me.QuitToolStripMenuItem.Name = "QuitToolStripMenuItem"
        Me.QuitToolStripMenuItem.Text = "&Quit"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Text = "&Reports"
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsRegExLibraryToolStripMenuItem})
        '
        'ReportsRegExLibraryToolStripMenuItem
        '
        Me.ReportsRegExLibraryToolStripMenuItem.Name = "ReportsRegExLibraryToolStripMenuItem"
        Me.ReportsRegExLibraryToolStripMenuItem.Text = "RegEx &Library"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'OnlineResourcesToolStripMenuItem
        '
        Me.OnlineResourcesToolStripMenuItem.Name = "OnlineResourcesToolStripMenuItem"
        Me.OnlineResourcesToolStripMenuItem.Text = "&Online Resources"
        '
        'TabControl
        '
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 24)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.Size = New System.Drawing.Size(820, 616)
        Me.TabControl.TabIndex = 1
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Controls.Add(Me.TabPage3)
        '
        'TabPage1
        '
        Me.TabPage1.UseVisualStyleBackColor = True
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(812, 590)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Search"
        '
        'TabPage2
        '
        Me.TabPage2.UseVisualStyleBackColor = True
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(812, 590)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Results"
        '
        'TabPage3
        '
        Me.TabPage3.UseVisualStyleBackColor = True
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(812, 590)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "License"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Root Folder/File:"
        '
        'CurrentTargetTextBox
        '
        Me.CurrentTargetTextBox.ReadOnly = True
        Me.CurrentTargetTextBox.Location = New System.Drawing.Point(120, 9)
        Me.CurrentTargetTextBox.Name = "CurrentTargetTextBox"
        Me.CurrentTargetTextBox.Size = New System.Drawing.Size(500, 20)
        Me.CurrentTargetTextBox.TabIndex = 1
        '
        'FindRootFolderButton
        '
        Me.FindRootFolderButton.UseVisualStyleBackColor = True
        Me.FindRootFolderButton.Location = New System.Drawing.Point(630, 7)
        Me.FindRootFolderButton.Name = "FindRootFolderButton"
        Me.FindRootFolderButton.Size = New System.Drawing.Size(80, 23)
        Me.FindRootFolderButton.TabIndex = 2
        Me.FindRootFolderButton.Text = "Folder..."
        '
        'FindFileButton
        '
        Me.FindFileButton.UseVisualStyleBackColor = True
        Me.FindFileButton.Location = New System.Drawing.Point(716, 7)
        Me.FindFileButton.Name = "FindFileButton"
        Me.FindFileButton.Size = New System.Drawing.Size(80, 23)
        Me.FindFileButton.TabIndex = 3
        Me.FindFileButton.Text = "File..."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "RegEx Library:"
        '
        'CurrentLibraryTextBox
        '
        Me.CurrentLibraryTextBox.ReadOnly = True
        Me.CurrentLibraryTextBox.Location = New System.Drawing.Point(120, 38)
        Me.CurrentLibraryTextBox.Name = "CurrentLibraryTextBox"
        Me.CurrentLibraryTextBox.Size = New System.Drawing.Size(500, 20)
        Me.CurrentLibraryTextBox.TabIndex = 5
        '
        'ChangeRegExLibraryButton
        '
        Me.ChangeRegExLibraryButton.UseVisualStyleBackColor = True
        Me.ChangeRegExLibraryButton.Location = New System.Drawing.Point(630, 36)
        Me.ChangeRegExLibraryButton.Name = "ChangeRegExLibraryButton"
        Me.ChangeRegExLibraryButton.Size = New System.Drawing.Size(166, 23)
        Me.ChangeRegExLibraryButton.TabIndex = 6
        Me.ChangeRegExLibraryButton.Text = "Change RegEx Library..."
        '
        'RegExSourceGroupBox
        '
        Me.RegExSourceGroupBox.Location = New System.Drawing.Point(8, 66)
        Me.RegExSourceGroupBox.Name = "RegExSourceGroupBox"
        Me.RegExSourceGroupBox.Size = New System.Drawing.Size(250, 48)
        Me.RegExSourceGroupBox.TabIndex = 7
        Me.RegExSourceGroupBox.Text = "RegEx Pattern Source"
        '
        'LibraryPatternRadioButton
        '
        Me.LibraryPatternRadioButton.AutoSize = True
        Me.LibraryPatternRadioButton.Checked = True
        Me.LibraryPatternRadioButton.TabStop = True
        Me.LibraryPatternRadioButton.UseVisualStyleBackColor = True
        Me.LibraryPatternRadioButton.Location = New System.Drawing.Point(10, 20)
        Me.LibraryPatternRadioButton.Name = "LibraryPatternRadioButton"
        Me.LibraryPatternRadioButton.TabIndex = 0
        Me.LibraryPatternRadioButton.Text = "RegEx Library"
        '
        'AdHocPatternRadioButton
        '
        Me.AdHocPatternRadioButton.AutoSize = True
        Me.AdHocPatternRadioButton.UseVisualStyleBackColor = True
        Me.AdHocPatternRadioButton.Location = New System.Drawing.Point(130, 20)
        Me.AdHocPatternRadioButton.Name = "AdHocPatternRadioButton"
        Me.AdHocPatternRadioButton.TabIndex = 1
        Me.AdHocPatternRadioButton.Text = "Ad-Hoc Pattern"
        '
        'SelectGroupsLabel
        '
        Me.SelectGroupsLabel.AutoSize = True
        Me.SelectGroupsLabel.Location = New System.Drawing.Point(8, 122)
        Me.SelectGroupsLabel.Name = "SelectGroupsLabel"
        Me.SelectGroupsLabel.TabIndex = 8
        Me.SelectGroupsLabel.Text = "Select Groups:"
        '
        'RegExGroupsListBox
        '
        Me.RegExGroupsListBox.FormattingEnabled = True
        Me.RegExGroupsListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.RegExGroupsListBox.Location = New System.Drawing.Point(8, 140)
        Me.RegExGroupsListBox.Name = "RegExGroupsListBox"
        Me.RegExGroupsListBox.Size = New System.Drawing.Size(250, 108)
        Me.RegExGroupsListBox.TabIndex = 9
        '
        'PatternSourceLabel
        '
        Me.PatternSourceLabel.AutoSize = True
        Me.PatternSourceLabel.Location = New System.Drawing.Point(270, 72)
        Me.PatternSourceLabel.Name = "PatternSourceLabel"
        Me.PatternSourceLabel.TabIndex = 10
        Me.PatternSourceLabel.Text = "Pattern:"
        '
        'RegExPatternsComboBox
        '
        Me.RegExPatternsComboBox.FormattingEnabled = True
        Me.RegExPatternsComboBox.Location = New System.Drawing.Point(270, 90)
        Me.RegExPatternsComboBox.Name = "RegExPatternsComboBox"
        Me.RegExPatternsComboBox.Size = New System.Drawing.Size(526, 21)
        Me.RegExPatternsComboBox.TabIndex = 11
        '
        'SavePatternButton
        '
        Me.SavePatternButton.UseVisualStyleBackColor = True
        Me.SavePatternButton.Location = New System.Drawing.Point(270, 118)
        Me.SavePatternButton.Name = "SavePatternButton"
        Me.SavePatternButton.Size = New System.Drawing.Size(126, 23)
        Me.SavePatternButton.TabIndex = 12
        Me.SavePatternButton.Text = "Save Pattern"
        '
        'DeletePatternButton
        '
        Me.DeletePatternButton.UseVisualStyleBackColor = True
        Me.DeletePatternButton.Location = New System.Drawing.Point(402, 118)
        Me.DeletePatternButton.Name = "DeletePatternButton"
        Me.DeletePatternButton.Size = New System.Drawing.Size(126, 23)
        Me.DeletePatternButton.TabIndex = 13
        Me.DeletePatternButton.Text = "Delete Pattern"
        '
        'CopyToAdHocButton
        '
        Me.CopyToAdHocButton.UseVisualStyleBackColor = True
        Me.CopyToAdHocButton.Location = New System.Drawing.Point(534, 118)
        Me.CopyToAdHocButton.Name = "CopyToAdHocButton"
        Me.CopyToAdHocButton.Size = New System.Drawing.Size(126, 23)
        Me.CopyToAdHocButton.TabIndex = 14
        Me.CopyToAdHocButton.Text = "Copy To Ad-Hoc"
        '
        'DeleteAllAdHocButton
        '
        Me.DeleteAllAdHocButton.UseVisualStyleBackColor = True
        Me.DeleteAllAdHocButton.Location = New System.Drawing.Point(666, 118)
        Me.DeleteAllAdHocButton.Name = "DeleteAllAdHocButton"
        Me.DeleteAllAdHocButton.Size = New System.Drawing.Size(130, 23)
        Me.DeleteAllAdHocButton.TabIndex = 15
        Me.DeleteAllAdHocButton.Text = "Delete All Ad-Hoc"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(270, 150)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(260, 48)
        Me.Panel1.TabIndex = 16
        '
        'MatchCellTextCheckBox
        '
        Me.MatchCellTextCheckBox.AutoSize = True
        Me.MatchCellTextCheckBox.UseVisualStyleBackColor = True
        Me.MatchCellTextCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.MatchCellTextCheckBox.Name = "MatchCellTextCheckBox"
        Me.MatchCellTextCheckBox.TabIndex = 0
        Me.MatchCellTextCheckBox.Text = "Search Cell Contents"
        '
        'OneEntryOnCellMatchCheckBox
        '
        Me.OneEntryOnCellMatchCheckBox.AutoSize = True
        Me.OneEntryOnCellMatchCheckBox.UseVisualStyleBackColor = True
        Me.OneEntryOnCellMatchCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.OneEntryOnCellMatchCheckBox.Name = "OneEntryOnCellMatchCheckBox"
        Me.OneEntryOnCellMatchCheckBox.TabIndex = 1
        Me.OneEntryOnCellMatchCheckBox.Text = "Limit to One Match Per Worksheet"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(536, 150)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(260, 48)
        Me.Panel2.TabIndex = 17
        '
        'MatchFormulaTextCheckBox
        '
        Me.MatchFormulaTextCheckBox.AutoSize = True
        Me.MatchFormulaTextCheckBox.UseVisualStyleBackColor = True
        Me.MatchFormulaTextCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.MatchFormulaTextCheckBox.Name = "MatchFormulaTextCheckBox"
        Me.MatchFormulaTextCheckBox.TabIndex = 0
        Me.MatchFormulaTextCheckBox.Text = "Search Cell Formulas"
        '
        'OneEntryOnFormulaMatchCheckBox
        '
        Me.OneEntryOnFormulaMatchCheckBox.AutoSize = True
        Me.OneEntryOnFormulaMatchCheckBox.UseVisualStyleBackColor = True
        Me.OneEntryOnFormulaMatchCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.OneEntryOnFormulaMatchCheckBox.Name = "OneEntryOnFormulaMatchCheckBox"
        Me.OneEntryOnFormulaMatchCheckBox.TabIndex = 1
        Me.OneEntryOnFormulaMatchCheckBox.Text = "Limit to One Match Per Worksheet"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Location = New System.Drawing.Point(270, 204)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(260, 48)
        Me.Panel3.TabIndex = 18
        '
        'ListQueriesCheckBox
        '
        Me.ListQueriesCheckBox.AutoSize = True
        Me.ListQueriesCheckBox.UseVisualStyleBackColor = True
        Me.ListQueriesCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.ListQueriesCheckBox.Name = "ListQueriesCheckBox"
        Me.ListQueriesCheckBox.TabIndex = 0
        Me.ListQueriesCheckBox.Text = "List Sheet Queries"
        '
        'MatchQueriesCheckBox
        '
        Me.MatchQueriesCheckBox.AutoSize = True
        Me.MatchQueriesCheckBox.UseVisualStyleBackColor = True
        Me.MatchQueriesCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.MatchQueriesCheckBox.Name = "MatchQueriesCheckBox"
        Me.MatchQueriesCheckBox.TabIndex = 1
        Me.MatchQueriesCheckBox.Text = "Search Sheet Queries"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Location = New System.Drawing.Point(536, 204)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(260, 48)
        Me.Panel4.TabIndex = 19
        '
        'ListPivotSourcesCheckBox
        '
        Me.ListPivotSourcesCheckBox.AutoSize = True
        Me.ListPivotSourcesCheckBox.UseVisualStyleBackColor = True
        Me.ListPivotSourcesCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.ListPivotSourcesCheckBox.Name = "ListPivotSourcesCheckBox"
        Me.ListPivotSourcesCheckBox.TabIndex = 0
        Me.ListPivotSourcesCheckBox.Text = "List Pivot Sourcedata"
        '
        'MatchPivotSourcesCheckBox
        '
        Me.MatchPivotSourcesCheckBox.AutoSize = True
        Me.MatchPivotSourcesCheckBox.UseVisualStyleBackColor = True
        Me.MatchPivotSourcesCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.MatchPivotSourcesCheckBox.Name = "MatchPivotSourcesCheckBox"
        Me.MatchPivotSourcesCheckBox.TabIndex = 1
        Me.MatchPivotSourcesCheckBox.Text = "Search Pivot Sourcedata"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Location = New System.Drawing.Point(270, 258)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(260, 48)
        Me.Panel5.TabIndex = 20
        '
        'ListVbaReferencesCheckBox
        '
        Me.ListVbaReferencesCheckBox.AutoSize = True
        Me.ListVbaReferencesCheckBox.UseVisualStyleBackColor = True
        Me.ListVbaReferencesCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.ListVbaReferencesCheckBox.Name = "ListVbaReferencesCheckBox"
        Me.ListVbaReferencesCheckBox.TabIndex = 0
        Me.ListVbaReferencesCheckBox.Text = "List VBA References"
        '
        'MatchReferencesCheckBox
        '
        Me.MatchReferencesCheckBox.AutoSize = True
        Me.MatchReferencesCheckBox.UseVisualStyleBackColor = True
        Me.MatchReferencesCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.MatchReferencesCheckBox.Name = "MatchReferencesCheckBox"
        Me.MatchReferencesCheckBox.TabIndex = 1
        Me.MatchReferencesCheckBox.Text = "Search VBA References"
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Location = New System.Drawing.Point(536, 258)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(260, 48)
        Me.Panel6.TabIndex = 21
        '
        'ListLinksCheckBox
        '
        Me.ListLinksCheckBox.AutoSize = True
        Me.ListLinksCheckBox.UseVisualStyleBackColor = True
        Me.ListLinksCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.ListLinksCheckBox.Name = "ListLinksCheckBox"
        Me.ListLinksCheckBox.TabIndex = 0
        Me.ListLinksCheckBox.Text = "List Workbook Links"
        '
        'MatchLinksCheckBox
        '
        Me.MatchLinksCheckBox.AutoSize = True
        Me.MatchLinksCheckBox.UseVisualStyleBackColor = True
        Me.MatchLinksCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.MatchLinksCheckBox.Name = "MatchLinksCheckBox"
        Me.MatchLinksCheckBox.TabIndex = 1
        Me.MatchLinksCheckBox.Text = "Search Workbook Links"
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Location = New System.Drawing.Point(270, 312)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(260, 68)
        Me.Panel7.TabIndex = 22
        '
        'MatchVbaCodeCheckBox
        '
        Me.MatchVbaCodeCheckBox.AutoSize = True
        Me.MatchVbaCodeCheckBox.UseVisualStyleBackColor = True
        Me.MatchVbaCodeCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.MatchVbaCodeCheckBox.Name = "MatchVbaCodeCheckBox"
        Me.MatchVbaCodeCheckBox.TabIndex = 0
        Me.MatchVbaCodeCheckBox.Text = "Search VBA Code"
        '
        'MatchCommentsCheckBox
        '
        Me.MatchCommentsCheckBox.AutoSize = True
        Me.MatchCommentsCheckBox.UseVisualStyleBackColor = True
        Me.MatchCommentsCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.MatchCommentsCheckBox.Name = "MatchCommentsCheckBox"
        Me.MatchCommentsCheckBox.TabIndex = 1
        Me.MatchCommentsCheckBox.Text = "Search VBA Comments"
        '
        'SkipClassesCheckBox
        '
        Me.SkipClassesCheckBox.AutoSize = True
        Me.SkipClassesCheckBox.UseVisualStyleBackColor = True
        Me.SkipClassesCheckBox.Location = New System.Drawing.Point(6, 44)
        Me.SkipClassesCheckBox.Name = "SkipClassesCheckBox"
        Me.SkipClassesCheckBox.TabIndex = 2
        Me.SkipClassesCheckBox.Text = "Skip Class Modules"
        '
        'Panel8
        '
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel8.Location = New System.Drawing.Point(536, 312)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(260, 68)
        Me.Panel8.TabIndex = 23
        '
        'MatchSheetNamesCheckBox
        '
        Me.MatchSheetNamesCheckBox.AutoSize = True
        Me.MatchSheetNamesCheckBox.UseVisualStyleBackColor = True
        Me.MatchSheetNamesCheckBox.Location = New System.Drawing.Point(6, 4)
        Me.MatchSheetNamesCheckBox.Name = "MatchSheetNamesCheckBox"
        Me.MatchSheetNamesCheckBox.TabIndex = 0
        Me.MatchSheetNamesCheckBox.Text = "Search Sheet Names"
        '
        'ListRegExLibraryCheckBox
        '
        Me.ListRegExLibraryCheckBox.AutoSize = True
        Me.ListRegExLibraryCheckBox.UseVisualStyleBackColor = True
        Me.ListRegExLibraryCheckBox.Location = New System.Drawing.Point(6, 24)
        Me.ListRegExLibraryCheckBox.Name = "ListRegExLibraryCheckBox"
        Me.ListRegExLibraryCheckBox.TabIndex = 1
        Me.ListRegExLibraryCheckBox.Text = "List RegEx Library"
        '
        'ClearLogCheckBox
        '
        Me.ClearLogCheckBox.AutoSize = True
        Me.ClearLogCheckBox.UseVisualStyleBackColor = True
        Me.ClearLogCheckBox.Location = New System.Drawing.Point(6, 44)
        Me.ClearLogCheckBox.Name = "ClearLogCheckBox"
        Me.ClearLogCheckBox.TabIndex = 2
        Me.ClearLogCheckBox.Text = "Clear Log Before Run"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 400)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(788, 23)
        Me.ProgressBar1.TabIndex = 24
        '
        'RunningStatusTextBox
        '
        Me.RunningStatusTextBox.ReadOnly = True
        Me.RunningStatusTextBox.Location = New System.Drawing.Point(8, 430)
        Me.RunningStatusTextBox.Name = "RunningStatusTextBox"
        Me.RunningStatusTextBox.Size = New System.Drawing.Size(788, 20)
        Me.RunningStatusTextBox.TabIndex = 25
        '
        'StartProcessingButton
        '
        Me.StartProcessingButton.UseVisualStyleBackColor = True
        Me.StartProcessingButton.Location = New System.Drawing.Point(630, 460)
        Me.StartProcessingButton.Name = "StartProcessingButton"
        Me.StartProcessingButton.Size = New System.Drawing.Size(80, 28)
        Me.StartProcessingButton.TabIndex = 26
        Me.StartProcessingButton.Text = "Start"
        '
        'CancelButton
        '
        Me.CancelButton.UseVisualStyleBackColor = True
        Me.CancelButton.Enabled = False
        Me.CancelButton.Location = New System.Drawing.Point(716, 460)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(80, 28)
        Me.CancelButton.TabIndex = 27
        Me.CancelButton.Text = "Cancel"
        '
        'MenuStrip2
        '
        Me.MenuStrip2.Location = New System.Drawing.Point(3, 3)
        Me.MenuStrip2.Name = "MenuStrip2"
        Me.MenuStrip2.Size = New System.Drawing.Size(806, 24)
        Me.MenuStrip2.TabIndex = 0
        Me.MenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AutofitColumnsToolStripMenuItem1, Me.AutofitRowsToolStripMenuItem, Me.DefaultColumnsToolStripMenuItem, Me.DefaultRowsToolStripMenuItem})
        '
        'AutofitColumnsToolStripMenuItem1
        '
        Me.AutofitColumnsToolStripMenuItem1.Name = "AutofitColumnsToolStripMenuItem1"
        Me.AutofitColumnsToolStripMenuItem1.Text = "Autofit &Columns"
        '
        'AutofitRowsToolStripMenuItem
        '
        Me.AutofitRowsToolStripMenuItem.Name = "AutofitRowsToolStripMenuItem"
        Me.AutofitRowsToolStripMenuItem.Text = "Autofit &Rows"
        '
        'DefaultColumnsToolStripMenuItem
        '
        Me.DefaultColumnsToolStripMenuItem.Name = "DefaultColumnsToolStripMenuItem"
        Me.DefaultColumnsToolStripMenuItem.Text = "&Default Columns"
        '
        'DefaultRowsToolStripMenuItem
        '
        Me.DefaultRowsToolStripMenuItem.Name = "DefaultRowsToolStripMenuItem"
        Me.DefaultRowsToolStripMenuItem.Text = "Default R&ows"
        '
        'BindingNavigator1
        '
        Me.BindingNavigator1.AddNewItem = Me.BindingNavigatorAddNewItem
        Me.BindingNavigator1.BindingSource = Me.BindingSource1
        Me.BindingNavigator1.CountItem = Me.BindingNavigatorCountItem
        Me.BindingNavigator1.DeleteItem = Me.BindingNavigatorDeleteItem
        Me.BindingNavigator1.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.BindingNavigator1.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.BindingNavigator1.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.BindingNavigator1.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.BindingNavigator1.PositionItem = Me.BindingNavigatorPositionItem
        Me.BindingNavigator1.Location = New System.Drawing.Point(3, 27)
        Me.BindingNavigator1.Name = "BindingNavigator1"
        Me.BindingNavigator1.Size = New System.Drawing.Size(806, 25)
        Me.BindingNavigator1.TabIndex = 1
        Me.BindingNavigator1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorDeleteItem})
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.Text = "Move first"
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.Text = "Move previous"
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.Text = "Move next"
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.Text = "Move last"
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.Text = "Add new"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.Text = "Delete"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Text = "of {0}"
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Position"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.ToolTipText = "Current position"
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Text = "0"
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AutoGenerateColumns = True
        Me.DataGridView1.DataSource = Me.BindingSource1
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.Location = New System.Drawing.Point(3, 54)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(806, 404)
        Me.DataGridView1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 466)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Workbooks Reviewed:"
        '
        'WorkbookCountTextBox
        '
        Me.WorkbookCountTextBox.ReadOnly = True
        Me.WorkbookCountTextBox.Location = New System.Drawing.Point(130, 463)
        Me.WorkbookCountTextBox.Name = "WorkbookCountTextBox"
        Me.WorkbookCountTextBox.Size = New System.Drawing.Size(80, 20)
        Me.WorkbookCountTextBox.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(230, 466)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Log Entry Count:"
        '
        'NoteCountTextBox
        '
        Me.NoteCountTextBox.ReadOnly = True
        Me.NoteCountTextBox.Location = New System.Drawing.Point(330, 463)
        Me.NoteCountTextBox.Name = "NoteCountTextBox"
        Me.NoteCountTextBox.Size = New System.Drawing.Size(80, 20)
        Me.NoteCountTextBox.TabIndex = 6
        '
        'TextBox1
        '
        Me.TextBox1.Multiline = True
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Location = New System.Drawing.Point(8, 490)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(800, 94)
        Me.TextBox1.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "License Details:"
        '
        'LicenseInfoTextBox
        '
        Me.LicenseInfoTextBox.Multiline = True
        Me.LicenseInfoTextBox.ReadOnly = True
        Me.LicenseInfoTextBox.Location = New System.Drawing.Point(8, 30)
        Me.LicenseInfoTextBox.Name = "LicenseInfoTextBox"
        Me.LicenseInfoTextBox.Size = New System.Drawing.Size(560, 120)
        Me.LicenseInfoTextBox.TabIndex = 1
        '
        'PictureBox2
        '
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Location = New System.Drawing.Point(580, 30)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(210, 120)
        Me.PictureBox2.TabIndex = 2
        '
        'TrialAlertLabel
        '
        Me.TrialAlertLabel.AutoSize = True
        Me.TrialAlertLabel.ForeColor = System.Drawing.Color.Red
        Me.TrialAlertLabel.Visible = False
        Me.TrialAlertLabel.Location = New System.Drawing.Point(8, 160)
        Me.TrialAlertLabel.Name = "TrialAlertLabel"
        Me.TrialAlertLabel.TabIndex = 3
        Me.TrialAlertLabel.Text = "This is a trial copy."
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = ""
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.CurrentTargetTextBox)
        Me.TabPage1.Controls.Add(Me.FindRootFolderButton)
        Me.TabPage1.Controls.Add(Me.FindFileButton)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.CurrentLibraryTextBox)
        Me.TabPage1.Controls.Add(Me.ChangeRegExLibraryButton)
        Me.TabPage1.Controls.Add(Me.RegExSourceGroupBox)
        Me.TabPage1.Controls.Add(Me.SelectGroupsLabel)
        Me.TabPage1.Controls.Add(Me.RegExGroupsListBox)
        Me.TabPage1.Controls.Add(Me.PatternSourceLabel)
        Me.TabPage1.Controls.Add(Me.RegExPatternsComboBox)
        Me.TabPage1.Controls.Add(Me.SavePatternButton)
        Me.TabPage1.Controls.Add(Me.DeletePatternButton)
        Me.TabPage1.Controls.Add(Me.CopyToAdHocButton)
        Me.TabPage1.Controls.Add(Me.DeleteAllAdHocButton)
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.Panel3)
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Controls.Add(Me.Panel5)
        Me.TabPage1.Controls.Add(Me.Panel6)
        Me.TabPage1.Controls.Add(Me.Panel7)
        Me.TabPage1.Controls.Add(Me.Panel8)
        Me.TabPage1.Controls.Add(Me.ProgressBar1)
        Me.TabPage1.Controls.Add(Me.RunningStatusTextBox)
        Me.TabPage1.Controls.Add(Me.StartProcessingButton)
        Me.TabPage1.Controls.Add(Me.CancelButton)
        Me.RegExSourceGroupBox.Controls.Add(Me.LibraryPatternRadioButton)
        Me.RegExSourceGroupBox.Controls.Add(Me.AdHocPatternRadioButton)
        Me.Panel1.Controls.Add(Me.MatchCellTextCheckBox)
        Me.Panel1.Controls.Add(Me.OneEntryOnCellMatchCheckBox)
        Me.Panel2.Controls.Add(Me.MatchFormulaTextCheckBox)
        Me.Panel2.Controls.Add(Me.OneEntryOnFormulaMatchCheckBox)
        Me.Panel3.Controls.Add(Me.ListQueriesCheckBox)
        Me.Panel3.Controls.Add(Me.MatchQueriesCheckBox)
        Me.Panel4.Controls.Add(Me.ListPivotSourcesCheckBox)
        Me.Panel4.Controls.Add(Me.MatchPivotSourcesCheckBox)
        Me.Panel5.Controls.Add(Me.ListVbaReferencesCheckBox)
        Me.Panel5.Controls.Add(Me.MatchReferencesCheckBox)
        Me.Panel6.Controls.Add(Me.ListLinksCheckBox)
        Me.Panel6.Controls.Add(Me.MatchLinksCheckBox)
        Me.Panel7.Controls.Add(Me.MatchVbaCodeCheckBox)
        Me.Panel7.Controls.Add(Me.MatchCommentsCheckBox)
        Me.Panel7.Controls.Add(Me.SkipClassesCheckBox)
        Me.Panel8.Controls.Add(Me.MatchSheetNamesCheckBox)
        Me.Panel8.Controls.Add(Me.ListRegExLibraryCheckBox)
        Me.Panel8.Controls.Add(Me.ClearLogCheckBox)
        Me.TabPage2.Controls.Add(Me.MenuStrip2)
        Me.TabPage2.Controls.Add(Me.BindingNavigator1)
        Me.TabPage2.Controls.Add(Me.DataGridView1)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.WorkbookCountTextBox)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.NoteCountTextBox)
        Me.TabPage2.Controls.Add(Me.TextBox1)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.LicenseInfoTextBox)
        Me.TabPage3.Controls.Add(Me.PictureBox2)
        Me.TabPage3.Controls.Add(Me.TrialAlertLabel)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 640)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Workbook Search Engine"
        CType(Me.BindingNavigator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BindingNavigator1.ResumeLayout(False)
        Me.BindingNavigator1.PerformLayout()
        Me.MenuStrip2.ResumeLayout(False)
        Me.MenuStrip2.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.RegExSourceGroupBox.ResumeLayout(False)
        Me.RegExSourceGroupBox.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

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
