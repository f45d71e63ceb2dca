' Runs a regular-expression search over Excel workbooks. Option controls write their flags into
' ApplicationState, and the pattern boxes are filled from a pattern library query and a saved
' ad-hoc pattern table. StartProcessing resets counters, checks patterns, collects workbook paths
' and creates one Excel instance. It then hands the paths to BackgroundWorker1, whose DoWork calls
' WorkbookReviewer.ProcessWorkbookFile for each path and reports progress. RunWorkerCompleted
' restores Excel's macro setting, quits Excel, logs and saves the results and writes the summary.
' ToggleGUI locks the options while a run is active. _workbookPaths, _excelApplication and
' _currentWorkbook are shared with the worker thread, so StartProcessing must fill them before
' RunWorkerAsync.
Partial Public Class frmMain

#Region "Public Variables"

    ''' <summary>
    ''' Placeholders are filled in RunWorkerCompleted in this order: 0 workbooks, 1 elapsed seconds,
    ''' 2 log entries, 3 matches, 4 VBA locked, 5 open, 6 worksheet query, 7 workbook locked, 8
    ''' other failures, 9 the closing note (error text, stop notice or empty).
    ''' </summary>
    Friend Const SummaryFormat As String = "Workbooks Processed: {0}" & vbNewLine & _
                                           "Elapsed Time (secs): {1}" & vbNewLine & _
                                           "Log Entry Count: {2}" & vbNewLine & _
                                           "RegEx Matches: {3}" & vbNewLine & vbNewLine & _
                                           "Failures:" & vbNewLine & _
                                           "VBA Locked Failures: {4}" & vbNewLine & _
                                           "Open Failures: {5}" & vbNewLine & _
                                           "Worksheet Query Failures: {6}" & vbNewLine & _
                                           "Workbook Locked Failures: {7}" & vbNewLine & _
                                           "Other Failures: {8}" & vbNewLine & vbNewLine & _
                                           "{9}"

    ''' <summary>
    ''' This and _logEntryCount are copies of the ApplicationState counters, taken when a run
    ''' completes and shown in the count boxes.
    ''' </summary>
    Friend _workbooksProcessed As Integer = 0
    Friend _logEntryCount As Integer = 0
    Friend _adHocPatternTable As DataTable
    ''' <summary>
    ''' _adHocPatterns and _libraryPatterns hold plain pattern text. They are rebuilt by
    ''' PopulateRegExBoxes and used for Contains checks that tell which source the combo box text
    ''' belongs to.
    ''' </summary>
    Friend _adHocPatterns As New ArrayList
    Friend _libraryPatterns As New ArrayList
    Friend _workbookTable As DataTable
    ''' <summary>
    ''' Set when a run starts; RunWorkerCompleted subtracts it from Now to get ElapsedSeconds.
    ''' </summary>
    Friend _startTime As Date
    ''' <summary>
    ''' One Excel instance per run. StartProcessing creates it, the worker passes it to every
    ''' ProcessWorkbookFile call, and RunWorkerCompleted quits it, releases it and sets it back to
    ''' Nothing.
    ''' </summary>
    Friend _excelApplication As Microsoft.Office.Interop.Excel.Application = Nothing
    ''' <summary>
    ''' Written by the worker thread before each progress report and read by ProgressChanged on the
    ''' UI thread to show the path being reviewed.
    ''' </summary>
    Friend _currentWorkbook As String
    Friend _workbookPaths As Collections.ObjectModel.Collection(Of String) = Nothing
    ''' <summary>
    ''' Excel's AutomationSecurity value from before the run forced macros off, written back in
    ''' RunWorkerCompleted before Excel quits.
    ''' </summary>
    Friend _macroSecurity As Microsoft.Office.Core.MsoAutomationSecurity

#End Region

#Region "Form Events"

    ''' <summary>
    ''' These handlers are attached here rather than through Handles clauses, so the subs they point
    ''' to carry no Handles of their own and only run once this constructor has attached them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosing, AddressOf frmMain_FormClosing
        AddHandler Me.Load, AddressOf frmMain_Load
        AddHandler BackgroundWorker1.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted
        AddHandler BackgroundWorker1.ProgressChanged, AddressOf BackgroundWorker1_ProgressChanged
        AddHandler AutofitColumnsToolStripMenuItem1.Click, AddressOf AutofitColumnsToolStripMenuItem1_Click
        AddHandler AutofitRowsToolStripMenuItem.Click, AddressOf AutofitRowsToolStripMenuItem_Click
        AddHandler MatchLinksCheckBox.CheckedChanged, AddressOf MatchLinksCheckBox_CheckedChanged
        AddHandler ListLinksCheckBox.CheckedChanged, AddressOf ListLinksCheckBox_CheckedChanged
        AddHandler MatchReferencesCheckBox.CheckedChanged, AddressOf MatchReferencesCheckBox_CheckedChanged
        AddHandler ListVbaReferencesCheckBox.CheckedChanged, AddressOf ListVbaReferencesCheckBox_CheckedChanged
        AddHandler MatchPivotSourcesCheckBox.CheckedChanged, AddressOf MatchPivotSourcesCheckBox_CheckedChanged
        AddHandler ListPivotSourcesCheckBox.CheckedChanged, AddressOf ListPivotSourcesCheckBox_CheckedChanged
        AddHandler MatchQueriesCheckBox.CheckedChanged, AddressOf MatchQueriesCheckBox_CheckedChanged
        AddHandler ListQueriesCheckBox.CheckedChanged, AddressOf ListQueriesCheckBox_CheckedChanged
        AddHandler OneEntryOnFormulaMatchCheckBox.CheckedChanged, AddressOf OneEntryOnFormulaMatchCheckBox_CheckedChanged
        AddHandler MatchFormulaTextCheckBox.CheckedChanged, AddressOf MatchFormulaTextCheckBox_CheckedChanged
        AddHandler FindFileButton.Click, AddressOf FindFileButton_Click
        AddHandler RegExPatternsComboBox.TextChanged, AddressOf RegExPatternsComboBox_TextChanged
        AddHandler CancelButton.Click, AddressOf CancelButton_Click
        AddHandler FindRootFolderButton.Click, AddressOf FindRootFolderButton_Click
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.F1 Then
            OpenRoboHelpFile()
        End If

    End Sub

#End Region

#Region "Options Events"

    ''' <summary>
    ''' The run starts only when the library file was found by SetRegExLibrary. Before
    ''' StartProcessing, the grid layout is reset in both directions, the options are locked and the
    ''' wait cursor is shown. StartProcessing undoes the lock and cursor itself if validation fails.
    ''' </summary>
    Private Sub StartProcessingButton_Click(sender As Object, e As EventArgs) Handles StartProcessingButton.Click
        Dim o As New clsLibraryEFT.Utilities
        Try
            If ApplicationState.RegExLibraryExists Then
                Call ResetGridLayout("")
                Call ToggleGUI(True)
                Me.Cursor = Cursors.WaitCursor
                Call StartProcessing()
            Else
                Dim sMsg As String = ApplicationState.RegExLibraryMissingMessage
                o.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, _
                 MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, _
                 False, "")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub ChangeRegExLibraryButton_Click(sender As Object, e As EventArgs) Handles ChangeRegExLibraryButton.Click
        Call ChangeRegExLibrary()
    End Sub

    ''' <summary>
    ''' Removes every saved ad-hoc pattern from the workspace database after a Yes/No prompt, then
    ''' reloads both pattern boxes. The Finally block disposes the command and connection on every
    ''' path, including a No answer, where neither was created.
    ''' </summary>
    Private Sub DeleteAllAdHocPatterns()

        Dim oDbConnection As OleDb.OleDbConnection = Nothing
        Dim oDbCommand As OleDb.OleDbCommand = Nothing

        Try
            Dim o As New clsLibraryEFT.Utilities
            Dim sDbWorkspace As String = ApplicationState.ApplicationFolder & "\" & ApplicationState.WorkspaceFileName
            ' A missing workspace file throws before any prompt is shown.
            If Not IO.File.Exists(sDbWorkspace) Then
                Throw New Exception("Missing AdHoc Pattern database: '" & sDbWorkspace & "'!")
            End If

            Dim sMsg As String
            ' The count comes from the list loaded by the last PopulateRegExBoxes, e.g. three
            ' saved patterns give "3 Patterns will be deleted; continue?".
            sMsg = _adHocPatterns.Count & " Patterns will be deleted; continue?"
            Dim response As DialogResult
            response = o.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Delete, _
             MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, _
             False, "")
            If response = DialogResult.Yes Then

                Dim sDbConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                        "Data Source=" & sDbWorkspace & ";"
                oDbConnection = New OleDb.OleDbConnection(sDbConn)
                oDbConnection.Open()
                oDbCommand = New OleDb.OleDbCommand
                oDbCommand.CommandType = CommandType.Text
                oDbCommand.Connection = oDbConnection

                Dim sSQL As String
                sSQL = ""
                ' The statement has no WHERE clause, so every row of the ad-hoc table goes.
                sSQL += " DELETE FROM tblAdHocPatterns"
                oDbCommand.CommandText = sSQL
                oDbCommand.ExecuteNonQuery()
                oDbConnection.Close()

                ' True also rebuilds the group list, not just the pattern box.
                Call PopulateRegExBoxes(True)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If oDbCommand IsNot Nothing Then
                oDbCommand.Dispose()
            End If
            If oDbConnection IsNot Nothing Then
                ' The connection is still open here only when a step after Open threw before the
                ' explicit Close ran.
                If oDbConnection.State = ConnectionState.Closed Then
                Else
                    oDbConnection.Close()
                End If
                oDbConnection.Dispose()
            End If
        End Try

    End Sub

    Private Sub DeleteAllAdHocButton_Click(sender As Object, e As EventArgs) Handles DeleteAllAdHocButton.Click
        Call DeleteAllAdHocPatterns()
    End Sub

    Private Sub DeletePatternButton_Click(sender As Object, e As EventArgs) Handles DeletePatternButton.Click
        Call DeletePattern()
    End Sub

    Private Sub CopyToAdHocButton_Click(sender As Object, e As EventArgs) Handles CopyToAdHocButton.Click
        Call CopyToAdHoc()
    End Sub

#End Region

#Region "Match Settings Events"

    Private Sub MatchCellTextCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchCellTextCheckBox.CheckedChanged
        ApplicationState.SearchCellContents = MatchCellTextCheckBox.Checked
        ' Setting Checked to the value it already holds raises no CheckedChanged. Unchecking here
        ' therefore triggers the one-entry handler once, which only clears its own flag, and the
        ' two handlers do not call each other in a loop.
        If MatchCellTextCheckBox.Checked = False Then
            OneEntryOnCellMatchCheckBox.Checked = False
            ApplicationState.OneCellMatchPerWorksheet = False
        End If
    End Sub

    Private Sub OneEntryOnCellMatchCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles OneEntryOnCellMatchCheckBox.CheckedChanged
        ApplicationState.OneCellMatchPerWorksheet = OneEntryOnCellMatchCheckBox.Checked
        ' The one-entry option needs cell text matching, so turning it on forces cell matching on.
        ' The reverse rule lives in MatchCellTextCheckBox_CheckedChanged.
        If ApplicationState.OneCellMatchPerWorksheet = True Then
            MatchCellTextCheckBox.Checked = True
            ApplicationState.SearchCellContents = True
        End If
    End Sub

    Private Sub MatchCommentsCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchCommentsCheckBox.CheckedChanged
        ApplicationState.SearchVbaComments = MatchCommentsCheckBox.Checked
    End Sub

    Private Sub MatchSheetNamesCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchSheetNamesCheckBox.CheckedChanged
        ApplicationState.SearchSheetNames = MatchSheetNamesCheckBox.Checked
    End Sub

    Private Sub MatchVbaCodeCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchVbaCodeCheckBox.CheckedChanged
        ApplicationState.SearchVbaCode = MatchVbaCodeCheckBox.Checked
    End Sub

    Private Sub ListRegExLibraryCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ListRegExLibraryCheckBox.CheckedChanged
        ApplicationState.ListRegExLibrary = ListRegExLibraryCheckBox.Checked
    End Sub

    Private Sub SavePatternButton_Click(sender As Object, e As EventArgs) Handles SavePatternButton.Click
        Call SavePattern()
    End Sub

#End Region

#Region "CheckedEnded - Class Modules"

    Private Sub SkipClassesCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles SkipClassesCheckBox.CheckedChanged
        ApplicationState.SkipClassModules = SkipClassesCheckBox.Checked
    End Sub

    Private Sub ClearLogCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ClearLogCheckBox.CheckedChanged
        ApplicationState.ClearLogBeforeRun = ClearLogCheckBox.Checked
    End Sub

    Private Sub QuitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitToolStripMenuItem.Click
        Me.Close()
    End Sub

#End Region

#Region "Reports"

    Private Sub ReportsRegExLibraryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportsRegExLibraryToolStripMenuItem.Click
        ' Opens the library reports through WorkbookReviewer rather than inside this form.
        Call WorkbookReviewer.RunAccessRuntimeFromConfig()
    End Sub

    Private Sub DefaultColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultColumnsToolStripMenuItem.Click
        ' "C" resets only column widths; "R" resets only row heights (see ResetGridLayout).
        Call ResetGridLayout("C")
    End Sub

    Private Sub DefaultRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultRowsToolStripMenuItem.Click
        Call ResetGridLayout("R")
    End Sub

#End Region

#Region "Help Events"

    ''' <summary>
    ''' Returns quietly if the current user already runs winhlp32.exe, so a second viewer is not
    ''' opened. It also stops with a message if Winhelp.exe or WorkbookSearchEngine.hlp is missing.
    ''' Otherwise it starts the .hlp file by its path, so the shell opens it with the viewer
    ''' registered for that type. Each early exit jumps to the cleanup label at the end of the Try
    ''' block.
    ''' </summary>
    Public Sub OpenRoboHelpFile()

        Dim oUtils As New clsLibraryEFT.Utilities
        Dim sFileName As String = ""
        Dim sArguments As String = ""
        Dim oProcess As Process = Nothing
        Try
            ' OwnerProcessIsRunning takes an array of process names; here it holds the single
            ' lowercased name.
            Dim aProcessNames(0) As String : aProcessNames(0) = "winhlp32.exe".ToLower
            If oUtils.OwnerProcessIsRunning(aProcessNames, Environment.UserName) Then GoTo cleanup
            Const sHlpApp As String = "Winhelp.exe"
            ' GetDirectoryName of the system directory gives its parent, e.g. C:\Windows\System32
            ' becomes C:\Windows, where Winhelp.exe is looked for.
            Dim sHelpApp As String = System.IO.Path.GetDirectoryName(Environment.SystemDirectory) & "\" & sHlpApp
            If Not IO.File.Exists(sHelpApp) Then
                Dim sMsg As String = "Help File Support Component Missing! " & sHelpApp
                oUtils.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, _
                 MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, _
                 False, "")
                GoTo cleanup
            End If
            Dim sThisHelpFile As String = ApplicationState.ApplicationFolder & "\WorkbookSearchEngine.hlp"
            If Not IO.File.Exists(sThisHelpFile) Then
                Dim sMsg As String = "Help File Support Component Missing! " & sThisHelpFile
                oUtils.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Critical, _
                 MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, _
                 False, "")
                GoTo cleanup
            End If

            sFileName = sThisHelpFile
            sArguments = ""

            oProcess = New Process
            oProcess.StartInfo.FileName = sFileName
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

            oProcess.StartInfo.Arguments = sArguments
            ' FileName is the help document, not a program; no arguments are passed.
            oProcess.Start()

cleanup:

        Catch ex As Exception
            Dim sMsg As String
            sMsg = "Problem starting process!" & vbNewLine & _
                   "oProcess.StartInfo.FileName : " & oProcess.StartInfo.FileName & vbNewLine & _
                   "oProcess.StartInfo.Arguments : " & oProcess.StartInfo.Arguments
            oUtils.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Error, _
                 MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, _
                 False, "")
        End Try

    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        OpenRoboHelpFile()
    End Sub

    Private Sub OnlineResourcesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OnlineResourcesToolStripMenuItem.Click
        ' Opens the resources page with the shell's default handler for web addresses.
        System.Diagnostics.Process.Start("http://www.workbook-tools.example/RegExResources.aspx")
    End Sub

#End Region

#Region "Background Worker Events"

    ''' <summary>
    ''' Runs on a pool thread and reviews every collected path with the shared Excel instance. It
    ''' reports progress before and after each workbook, and checks for cancellation only after a
    ''' workbook finishes, so a stop request lets the current workbook complete. An empty path list
    ''' skips the loop and reports 100 straight away.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        '   This event will run on different thread
        '   Don't do any work in this procedure that affects the UI (e.g. form controls, classes with events)
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        Dim workerProgress As Integer = 0
        ' Kept as Long so the progress sums below use floating-point division, not integer
        ' division.
        Dim iWorkbookCount As Long = _workbookPaths.Count
        Dim bCancelled As Boolean = False

        For Each sWorkbookFile As String In _workbookPaths

            ' Set before each ReportProgress because the ProgressChanged handler reads this field
            ' rather than the event's user state.
            _currentWorkbook = sWorkbookFile

            ' Assigning the Double to an Integer rounds it, e.g. 3 reviewed of 8 gives 37.5, which
            ' rounds to 38.
            workerProgress = (ApplicationState.WorkbooksReviewed / iWorkbookCount * 100)
            ' WorkbooksReviewed is shared state that this loop never resets, so the ratio can pass 1.
            ' The clamp keeps the reported percentage within the ProgressBar's 0 to 100 range.
            If workerProgress > 100 Then
                workerProgress = 100
            End If
            ' The first report shows the new path before a ProcessWorkbookFile call that may take
            ' long.
            worker.ReportProgress(workerProgress)

            Call WorkbookReviewer.ProcessWorkbookFile(sWorkbookFile, _excelApplication)
            ' Counted only after ProcessWorkbookFile returns. If it throws, the loop ends,
            ' BackgroundWorker passes the exception to RunWorkerCompleted as e.Error, and its
            ' message becomes the summary note.
            ApplicationState.WorkbooksReviewed += 1

            workerProgress = (ApplicationState.WorkbooksReviewed / iWorkbookCount * 100)
            If workerProgress > 100 Then
                workerProgress = 100
            End If
            worker.ReportProgress(workerProgress)

            ' CancellationPending is set by CancelAsync in CancelButton_Click.
            If worker.CancellationPending Then
                bCancelled = True
                Exit For
            End If

        Next

        ' A cancelled run leaves the bar at the last percentage reached; a full run always ends at
        ' 100.
        If bCancelled = False Then
            workerProgress = 100
            worker.ReportProgress(workerProgress)
        End If

    End Sub

#End Region

#Region "Form Members"

    Private Sub frmMain_Load(sender As Object, e As EventArgs)
        ' The library defaults to RegExLibrary.mde in the program's folder.
        Call SetRegExLibrary(ApplicationState.ApplicationFolder & "\" & ApplicationState.RegExLibraryFileName)
        ' A form opened behind the licence check has no licence details to show.
        If ApplicationState.LicenseChecker IsNot Nothing AndAlso ApplicationState.LicenseChecker.ActiveLicense IsNot Nothing Then
            LicenseInfoTextBox.Text = "User: " & ApplicationState.LicenseChecker.GetUsername & vbNewLine & _
                                      "Serial Number: " & ApplicationState.LicenseChecker.GetSerialNumber
            TrialAlertLabel.Visible = ApplicationState.LicenseChecker.IsTrial
        End If
    End Sub

    ''' <summary>
    ''' A running search is asked to stop first; the form closes once the user closes it again.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs)
        ' Setting e.Cancel keeps the form open. The worker then stops after its current workbook,
        ' and RunWorkerCompleted quits Excel and restores the options before the user closes
        ' again.
        If BackgroundWorker1.IsBusy Then
            Call CancelButton_Click(sender, e)
            e.Cancel = True
        End If
    End Sub

    Private Sub MatchLinksCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.SearchWorkbookLinks = MatchLinksCheckBox.Checked
    End Sub

    Private Sub ListLinksCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.ListWorkbookLinks = ListLinksCheckBox.Checked
    End Sub

    Private Sub MatchReferencesCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.SearchVbaReferences = MatchReferencesCheckBox.Checked
    End Sub

    Private Sub ListVbaReferencesCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.ListVbaReferences = ListVbaReferencesCheckBox.Checked
    End Sub

    Private Sub MatchPivotSourcesCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.SearchPivotSources = MatchPivotSourcesCheckBox.Checked
    End Sub

    Private Sub ListPivotSourcesCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.ListPivotSources = ListPivotSourcesCheckBox.Checked
    End Sub

    Private Sub MatchQueriesCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.SearchSheetQueries = MatchQueriesCheckBox.Checked
    End Sub

    Private Sub ListQueriesCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.ListSheetQueries = ListQueriesCheckBox.Checked
    End Sub

    Private Sub MatchFormulaTextCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.SearchCellFormulas = MatchFormulaTextCheckBox.Checked
        ' Unchecking formula matching also clears the one-entry option that depends on it.
        If MatchFormulaTextCheckBox.Checked = False Then
            OneEntryOnFormulaMatchCheckBox.Checked = False
            ApplicationState.OneFormulaMatchPerWorksheet = False
        End If
    End Sub

    Private Sub OneEntryOnFormulaMatchCheckBox_CheckedChanged(sender As Object, e As EventArgs)
        ApplicationState.OneFormulaMatchPerWorksheet = OneEntryOnFormulaMatchCheckBox.Checked
        ' Checking the one-entry option turns formula matching on as well.
        If ApplicationState.OneFormulaMatchPerWorksheet = True Then
            MatchFormulaTextCheckBox.Checked = True
            ApplicationState.SearchCellFormulas = True
        End If
    End Sub

    Private Sub FindRootFolderButton_Click(sender As Object, e As EventArgs)
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            ApplicationState.RootFolderOrFile = FolderBrowserDialog1.SelectedPath
            CurrentTargetTextBox.Text = ApplicationState.RootFolderOrFile
        End If
    End Sub

    Private Sub FindFileButton_Click(sender As Object, e As EventArgs)
        ' The filter lists the same three extensions that folder scans keep.
        OpenFileDialog1.Filter = "Excel Workbooks|*.xls;*.xlsx;*.xlsm"
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            ApplicationState.RootFolderOrFile = OpenFileDialog1.FileName
            CurrentTargetTextBox.Text = ApplicationState.RootFolderOrFile
        End If
    End Sub

    ''' <summary>
    ''' The label tells where the chosen pattern comes from.
    ''' </summary>
    Private Sub RegExPatternsComboBox_TextChanged(sender As Object, e As EventArgs)
        ' Ad-hoc patterns are checked first, so a pattern in both lists, e.g. one copied by
        ' CopyToAdHoc, is labelled as saved ad-hoc.
        If _adHocPatterns.Contains(RegExPatternsComboBox.Text) Then
            PatternSourceLabel.Text = "Pattern (saved ad-hoc):"
        ElseIf _libraryPatterns.Contains(RegExPatternsComboBox.Text) Then
            PatternSourceLabel.Text = "Pattern (RegEx Library):"
        Else
            PatternSourceLabel.Text = "Pattern:"
        End If
    End Sub

    ''' <summary>
    ''' The scans read the stop flag; the worker ends after the current workbook.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As EventArgs)
        ' StartProcessing clears IsStopRequested at the next run. RunWorkerCompleted also reads it
        ' to write the stopped-early note.
        ApplicationState.IsStopRequested = True
        BackgroundWorker1.CancelAsync()
    End Sub

    Private Sub AutofitColumnsToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        DataGridView1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub

    Private Sub AutofitRowsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        DataGridView1.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
    End Sub

    ''' <summary>
    ''' "C" restores the default column widths, "R" the default row heights, and "" both.
    ''' </summary>
    Private Sub ResetGridLayout(ByVal sLayout As String)
        ' An empty layout string differs from both "R" and "C", so both loops run.
        If sLayout <> "R" Then
            For Each oColumn As DataGridViewColumn In DataGridView1.Columns
                ' Columns go back to a fixed width of 100 pixels; rows take the template row
                ' height.
                oColumn.Width = 100
            Next
        End If
        If sLayout <> "C" Then
            For Each oRow As DataGridViewRow In DataGridView1.Rows
                oRow.Height = DataGridView1.RowTemplate.Height
            Next
        End If
    End Sub

    ''' <summary>
    ''' While a search runs, only Cancel is available.
    ''' </summary>
    Private Sub ToggleGUI(ByVal bRunning As Boolean)
        ' Only the direct children of TabPage1 are switched. The progress bar and status box are
        ' enabled again afterwards so they stay active during a run.
        For Each oControl As Control In TabPage1.Controls
            oControl.Enabled = Not bRunning
        Next
        MenuStrip1.Enabled = Not bRunning
        ProgressBar1.Enabled = True
        RunningStatusTextBox.Enabled = True
        CancelButton.Enabled = bRunning
        ' The wait cursor set by StartProcessingButton_Click is cleared only when unlocking.
        If Not bRunning Then Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Prepares a run (counters, results table, patterns, workbooks, Excel) and starts the worker.
    ''' </summary>
    Private Sub StartProcessing()
        Dim o As New clsLibraryEFT.Utilities
        Dim sMsg As String = ""

        ' Every counter is reset before each run, so the summary reflects this run only.
        ' WorkbooksReviewed must start at zero for DoWork's percentage sum.
        ApplicationState.IsStopRequested = False
        ApplicationState.LogEntryCount = 0
        ApplicationState.RegExMatchCount = 0
        ApplicationState.WorkbooksReviewed = 0
        ApplicationState.ElapsedSeconds = 0
        ApplicationState.VbaLockedFailures = 0
        ApplicationState.WorkbookLockedFailures = 0
        ApplicationState.OpenFailures = 0
        ApplicationState.WorksheetQueryFailures = 0
        ApplicationState.OtherFailures = 0
        ApplicationState.CellsVisited = 0
        ApplicationState.ErrorDetails = ""
        ' Read from the radio button now because RunPatterns, called below, branches on it.
        ApplicationState.UseAdHocPattern = AdHocPatternRadioButton.Checked
        ProgressBar1.Value = 0
        _startTime = Now
        ' The results table is initialised and bound to the grid before the worker starts.
        ' RunWorkerCompleted binds it again when the run ends.
        Call WorkbookReviewer.InitializeResultsTable()
        BindingSource1.DataSource = ApplicationState.ResultsTable

        ' The library patterns are loaded only when the list-library option is on.
        If ApplicationState.ListRegExLibrary Then
            Call WorkbookReviewer.LoadRegExPatterns()
        End If
        ' Checks run in order: an empty pattern set gives "No RegEx pattern selected!"; otherwise
        ' any invalid patterns are listed, one message for all.
        ApplicationState.PatternsTable = RunPatterns()
        If ApplicationState.PatternsTable.Rows.Count = 0 Then
            sMsg = "No RegEx pattern selected!"
        Else
            sMsg = WorkbookReviewer.CollectInvalidPatterns()
            If sMsg.Length > 0 Then sMsg = "Invalid RegEx pattern(s):" & vbNewLine & sMsg
        End If

        ' A fresh collection is made every run, even when validation has already failed.
        _workbookPaths = New Collections.ObjectModel.Collection(Of String)
        If sMsg.Length = 0 Then
            If IO.Directory.Exists(ApplicationState.RootFolderOrFile) Then
                ' "*.xl*" also returns files such as .xlsb or .xlam, and subfolders are searched.
                ' The extension check below keeps only .xls, .xlsx and .xlsm, so book.xlsb is
                ' dropped.
                For Each sFile As String In IO.Directory.GetFiles(ApplicationState.RootFolderOrFile, "*.xl*", IO.SearchOption.AllDirectories)
                    If {".xls", ".xlsx", ".xlsm"}.Contains(IO.Path.GetExtension(sFile).ToLower) Then _workbookPaths.Add(sFile)
                Next
            ElseIf IO.File.Exists(ApplicationState.RootFolderOrFile) Then
                ' A single chosen file is added as given; its type was limited by the file dialog
                ' filter.
                _workbookPaths.Add(ApplicationState.RootFolderOrFile)
            Else
                sMsg = "Choose a Root Folder or File to search!"
            End If
        End If
        ' Any message ends the start here, before the log is cleared or Excel is created, so
        ' RunWorkerCompleted has nothing to release.
        If sMsg.Length > 0 Then
            Call ToggleGUI(False)
            o.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, _
             MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, False, "")
            Exit Sub
        End If

        If ApplicationState.ClearLogBeforeRun Then
            Call WorkbookReviewer.ClearRegExMatchLog()
        End If

        ' Excel processes that this run starts are saved, so a later start can end any left behind.
        ApplicationState.AutomationController = New clsLibraryEFT.AutomationControl
        With ApplicationState.AutomationController
            .ControlDBPathAndFile = ApplicationState.ApplicationFolder & "\" & ApplicationState.ControlDatabaseFileName
            .ControlDBTable = ApplicationState.ProcessIdTableName
            .ProcessName = ApplicationState.ExcelProcessName
            ' The Excel process list is taken before and after creating the Application, so only
            ' the process that creation started shows up in the second list.
            Dim oProcessesBefore As ArrayList = .GetRunningProcessList(ApplicationState.ExcelProcessName)
            _excelApplication = New Microsoft.Office.Interop.Excel.Application
            .ComparePIDsAndSaveInDB(oProcessesBefore, .GetRunningProcessList(ApplicationState.ExcelProcessName))
        End With
        ' Macros stay off while workbooks are opened; the setting is restored at the end.
        _macroSecurity = _excelApplication.AutomationSecurity
        _excelApplication.AutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityForceDisable

        ' This count stays on screen until the first progress report replaces it with a workbook
        ' path.
        RunningStatusTextBox.Text = _workbookPaths.Count & " workbook(s) to review"
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The run's patterns: the ad-hoc pattern, or the enabled library patterns of the selected groups.
    ''' </summary>
    Private Function RunPatterns() As DataTable
        ' Returns a table with RegExPattern and RegExDescription columns in both branches, so the
        ' callers can read either source the same way.
        Dim dtPatterns As DataTable
        If ApplicationState.UseAdHocPattern Then
            dtPatterns = New DataTable
            dtPatterns.Columns.Add("RegExPattern")
            dtPatterns.Columns.Add("RegExDescription")
            ' Empty combo text leaves the table with no rows, which StartProcessing reports as no
            ' pattern selected.
            If RegExPatternsComboBox.Text.Length > 0 Then dtPatterns.Rows.Add(RegExPatternsComboBox.Text, "Ad-Hoc Pattern")
            Return dtPatterns
        End If
        dtPatterns = WorkbookReviewer.ExecuteAccessQuery("SELECT * FROM qryRegExPatternsWithGroup ORDER BY RegExDescription Asc")
        ' Selecting the all-groups entry lets a pattern from any group pass the group test.
        Dim bAllGroups As Boolean = RegExGroupsListBox.SelectedItems.Contains(ApplicationState.AllGroupsLabel)
        ' Select() returns a separate array of rows, so marking rows deleted does not disturb the
        ' loop. AcceptChanges then removes them. A disabled pattern is dropped, and so is an
        ' enabled one whose group is not selected. With no group selected at all, every row goes.
        For Each drPattern As DataRow In dtPatterns.Select()
            If Not CBool(drPattern.Item("Enabled")) OrElse Not (bAllGroups OrElse RegExGroupsListBox.SelectedItems.Contains(drPattern.Item("GroupName").ToString)) Then
                drPattern.Delete()
            End If
        Next
        dtPatterns.AcceptChanges()
        Return dtPatterns
    End Function

    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        ProgressBar1.Value = e.ProgressPercentage
        ' The path comes from the shared field, so the status box shows whichever workbook the
        ' worker last set.
        RunningStatusTextBox.Text = _currentWorkbook
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The macro setting is written back while Excel is still open, then Excel quits and the
        ' COM object is released.
        _excelApplication.AutomationSecurity = _macroSecurity
        _excelApplication.Quit()
        WorkbookReviewer.ReleaseComObject(_excelApplication)
        _excelApplication = Nothing

        ' CLng rounds the seconds, e.g. 12.6 elapsed becomes 13.
        ApplicationState.ElapsedSeconds = CLng((Now - _startTime).TotalSeconds)
        Dim sNote As String = ""
        ' An error from DoWork takes priority over the stop notice; a run that was both stopped
        ' and failed shows only the error text.
        If e.Error IsNot Nothing Then
            sNote = e.Error.Message
        ElseIf ApplicationState.IsStopRequested Then
            sNote = "Search stopped before all workbooks were reviewed."
        End If
        ApplicationState.ErrorDetails = sNote
        ' The summary is logged before the match log is saved.
        Call WorkbookReviewer.LogSummaryInfo()
        Call WorkbookReviewer.SaveRegExMatchLog()

        _workbooksProcessed = ApplicationState.WorkbooksReviewed
        _logEntryCount = ApplicationState.LogEntryCount
        BindingSource1.DataSource = ApplicationState.ResultsTable
        WorkbookCountTextBox.Text = _workbooksProcessed.ToString
        NoteCountTextBox.Text = _logEntryCount.ToString
        ' Arguments follow the placeholder order of SummaryFormat.
        TextBox1.Text = String.Format(SummaryFormat, _workbooksProcessed, ApplicationState.ElapsedSeconds, _logEntryCount, _
                                      ApplicationState.RegExMatchCount, ApplicationState.VbaLockedFailures, ApplicationState.OpenFailures, _
                                      ApplicationState.WorksheetQueryFailures, ApplicationState.WorkbookLockedFailures, ApplicationState.OtherFailures, sNote)
        RunningStatusTextBox.Text = "Done"
        ' Switches to the results tab and unlocks the options, which also restores the normal
        ' cursor.
        TabControl.SelectedTab = TabPage2
        Call ToggleGUI(False)
    End Sub

    Private Sub ChangeRegExLibrary()
        ' The filter pattern is the library's exact file name, so only files with that name appear
        ' in the dialog.
        OpenFileDialog1.Filter = "RegEx Library|" & ApplicationState.RegExLibraryFileName
        OpenFileDialog1.FileName = ApplicationState.RegExLibraryFileName
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            Call SetRegExLibrary(OpenFileDialog1.FileName)
        End If
    End Sub

    ''' <summary>
    ''' The path and folder are stored even when the file is missing. RegExLibraryExists then blocks
    ''' StartProcessing and keeps PopulateRegExBoxes from querying the library. The group list is
    ''' always rebuilt here.
    ''' </summary>
    Private Sub SetRegExLibrary(ByVal sLibrary As String)
        ApplicationState.RegExLibraryPath = sLibrary
        ApplicationState.RegExLibraryFolder = IO.Path.GetDirectoryName(sLibrary.Replace("\", IO.Path.DirectorySeparatorChar))
        ApplicationState.RegExLibraryExists = IO.File.Exists(sLibrary)
        CurrentLibraryTextBox.Text = sLibrary
        Call PopulateRegExBoxes(True)
    End Sub

    ''' <summary>
    ''' Fills the pattern box with the saved ad-hoc patterns then the library's, and, with
    ''' pbLoadGroups, the group list with the library's groups.
    ''' </summary>
    Private Sub PopulateRegExBoxes(ByVal pbLoadGroups As Boolean)
        ' The typed text is saved first and written back after the items are rebuilt, so reloading
        ' does not lose the current pattern.
        Dim sText As String = RegExPatternsComboBox.Text
        _libraryPatterns.Clear()
        If pbLoadGroups Then RegExGroupsListBox.Items.Clear()
        ' Without the library file only ad-hoc patterns are listed. When groups are reloaded, the
        ' group list is left empty, without even the all-groups entry.
        If ApplicationState.RegExLibraryExists Then
            Dim dtLibrary As DataTable = WorkbookReviewer.ExecuteAccessQuery("SELECT * FROM qryRegExPatternsWithGroup ORDER BY GroupName, RegExDescription")
            If pbLoadGroups Then RegExGroupsListBox.Items.Add(ApplicationState.AllGroupsLabel)
            For Each drPattern As DataRow In dtLibrary.Rows
                ' Rows come sorted by GroupName, and the Contains check adds each group name only
                ' once.
                If pbLoadGroups AndAlso Not RegExGroupsListBox.Items.Contains(drPattern.Item("GroupName").ToString) Then
                    RegExGroupsListBox.Items.Add(drPattern.Item("GroupName").ToString)
                End If
                _libraryPatterns.Add(drPattern.Item("RegExPattern").ToString)
            Next
        End If
        ' Ad-hoc patterns come from the workspace database, whether or not the library exists.
        _adHocPatternTable = WorkbookReviewer.ExecuteWorkspaceQuery("SELECT RegExPattern FROM tblAdHocPatterns ORDER BY RegExPattern", Nothing)
        _adHocPatterns.Clear()
        For Each drPattern As DataRow In _adHocPatternTable.Rows
            _adHocPatterns.Add(drPattern.Item("RegExPattern").ToString)
        Next
        RegExPatternsComboBox.Items.Clear()
        ' Ad-hoc patterns are listed before library ones; a pattern saved in both appears twice.
        RegExPatternsComboBox.Items.AddRange(_adHocPatterns.ToArray())
        RegExPatternsComboBox.Items.AddRange(_libraryPatterns.ToArray())
        RegExPatternsComboBox.Text = sText
    End Sub

    Private Sub SavePattern()
        Dim sPattern As String = RegExPatternsComboBox.Text
        ' Empty text, or a pattern already saved as ad-hoc, is skipped, so the table gets no
        ' blanks or duplicates from here.
        If sPattern.Length = 0 OrElse _adHocPatterns.Contains(sPattern) Then Exit Sub
        WorkbookReviewer.ExecuteWorkspaceQuery("INSERT INTO tblAdHocPatterns (RegExPattern) VALUES(?)", sPattern)
        ' False reloads the pattern lists but leaves the group list and its selection as they are.
        Call PopulateRegExBoxes(False)
    End Sub

    Private Sub DeletePattern()
        Dim sPattern As String = RegExPatternsComboBox.Text
        ' Only saved ad-hoc patterns can be deleted; library patterns are left alone.
        If Not _adHocPatterns.Contains(sPattern) Then Exit Sub
        WorkbookReviewer.ExecuteWorkspaceQuery("DELETE FROM tblAdHocPatterns WHERE RegExPattern = ?", sPattern)
        ' The text is cleared before reloading, so PopulateRegExBoxes restores an empty box rather
        ' than the deleted pattern.
        RegExPatternsComboBox.Text = ""
        Call PopulateRegExBoxes(False)
    End Sub

    ''' <summary>
    ''' Saves the chosen library pattern as an ad-hoc pattern and makes it the pattern source.
    ''' </summary>
    Private Sub CopyToAdHoc()
        ' Acts only on library patterns. SavePattern skips one that is already saved ad-hoc, but
        ' the radio button is switched either way, so the next run uses the box text as its single
        ' pattern.
        If Not _libraryPatterns.Contains(RegExPatternsComboBox.Text) Then Exit Sub
        Call SavePattern()
        AdHocPatternRadioButton.Checked = True
    End Sub

#End Region

End Class
