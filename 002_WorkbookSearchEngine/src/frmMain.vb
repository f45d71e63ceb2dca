Partial Public Class frmMain

#Region "Public Variables"

    ''' <summary>
    ''' Format string for the run summary. String.Format needs ten arguments in this order:
    ''' workbooks processed, elapsed seconds, log entries, RegEx matches, then the five failure
    ''' counts, and {9} as trailing free text.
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

    Friend _workbooksProcessed As Integer = 0
    Friend _logEntryCount As Integer = 0
    Friend _adHocPatternTable As DataTable
    Friend _adHocPatterns As New ArrayList
    Friend _libraryPatterns As New ArrayList
    Friend _workbookTable As DataTable
    Friend _startTime As Date
    Friend _excelApplication As Microsoft.Office.Interop.Excel.Application = Nothing
    Friend _currentWorkbook As String
    Friend _workbookPaths As Collections.ObjectModel.Collection(Of String) = Nothing
    Friend _macroSecurity As Microsoft.Office.Core.MsoAutomationSecurity

#End Region

#Region "Form Events"

    ''' <summary>
    ''' These handlers are wired here, not through Handles clauses. Adding a Handles clause to any
    ''' of them as well would run that handler twice per event.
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

    Private Sub StartProcessingButton_Click(sender As Object, e As EventArgs) Handles StartProcessingButton.Click
        Dim o As New clsLibraryEFT.Utilities
        Try
            If ApplicationState.IsCancelRequested Then
                Call ResetGridLayout("")
                Call ToggleGUI(True)
                Me.Cursor = Cursors.WaitCursor
                Call StartProcessing()
            Else
                Dim sMsg As String = "Can't complete operation; RegEx Library Does NOT exist!"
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

    Private Sub DeleteAllAdHocPatterns()

        Dim oDbConnection As OleDb.OleDbConnection = Nothing
        Dim oDbCommand As OleDb.OleDbCommand = Nothing

        Try
            Dim o As New clsLibraryEFT.Utilities
            Dim sDbWorkspace As String = ApplicationState.ApplicationFolder & "\Workspace.mde"
            ' The workspace file is checked before the prompt, so the user is not asked to confirm
            ' a delete that cannot run.
            If Not IO.File.Exists(sDbWorkspace) Then
                Throw New Exception("Missing AdHoc Pattern database: '" & sDbWorkspace & "'!")
            End If

            Dim sMsg As String
            ' The count shown comes from the in-memory _adHocPatterns list, not from a query
            ' against tblAdHocPatterns.
            sMsg = _adHocPatterns.Count & " Patterns will be deleted; continue?"
            Dim response As DialogResult
            response = o.SystemMessage(sMsg, clsLibraryEFT.Utilities.MsgTitle.Delete, _
             MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, _
             False, "")
            If response = DialogResult.Yes Then

                ' The Jet 4.0 OLE DB provider is available only to 32-bit processes, so this path
                ' needs the application to run as x86.
                Dim sDbConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                        "Data Source=" & sDbWorkspace & ";"
                oDbConnection = New OleDb.OleDbConnection(sDbConn)
                oDbConnection.Open()
                oDbCommand = New OleDb.OleDbCommand
                oDbCommand.CommandType = CommandType.Text
                oDbCommand.Connection = oDbConnection

                Dim sSQL As String
                sSQL = ""
                ' There is no WHERE clause, so every ad-hoc row is removed, whatever is currently
                ' loaded.
                sSQL += " DELETE FROM tblAdHocPatterns"
                oDbCommand.CommandText = sSQL
                Dim iUpdated As Integer = oDbCommand.ExecuteNonQuery
                oDbConnection.Close()

                ' This reloads the pattern boxes from the database so the UI no longer lists the
                ' deleted rows.
                Call PopulateRegExBoxes(True)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If oDbCommand IsNot Nothing Then
                oDbCommand.Dispose()
            End If
            ' Close is repeated here for the case where ExecuteNonQuery threw after Open, leaving
            ' the connection open.
            If oDbConnection IsNot Nothing Then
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
        ApplicationState.IsConnected = MatchCellTextCheckBox.Checked
        ' Unchecking cell matching also clears the one-entry option, because that option depends
        ' on cell matching.
        If MatchCellTextCheckBox.Checked = False Then
            OneEntryOnCellMatchCheckBox.Checked = False
            ApplicationState.IsSaveRequired = False
        End If
    End Sub

    Private Sub OneEntryOnCellMatchCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles OneEntryOnCellMatchCheckBox.CheckedChanged
        ApplicationState.IsSaveRequired = OneEntryOnCellMatchCheckBox.Checked
        ' Checking the one-entry option turns cell matching on as well, so the two boxes never end
        ' up in the dependent-only state.
        If ApplicationState.IsSaveRequired = True Then
            MatchCellTextCheckBox.Checked = True
            ApplicationState.IsConnected = True
        End If
    End Sub

    Private Sub MatchCommentsCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchCommentsCheckBox.CheckedChanged
        ApplicationState.IsSortAscending = MatchCommentsCheckBox.Checked
    End Sub

    Private Sub MatchSheetNamesCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchSheetNamesCheckBox.CheckedChanged
        ApplicationState.IsSingleUser = MatchSheetNamesCheckBox.Checked
    End Sub

    Private Sub MatchVbaCodeCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles MatchVbaCodeCheckBox.CheckedChanged
        ApplicationState.IsAutoRefresh = MatchVbaCodeCheckBox.Checked
    End Sub

    Private Sub ListRegExLibraryCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ListRegExLibraryCheckBox.CheckedChanged
        ApplicationState.IsWebsiteReachable = ListRegExLibraryCheckBox.Checked
    End Sub

    Private Sub SavePatternButton_Click(sender As Object, e As EventArgs) Handles SavePatternButton.Click
        Call SavePattern()
    End Sub

#End Region

#Region "CheckedEnded - Class Modules"

    Private Sub SkipClassesCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles SkipClassesCheckBox.CheckedChanged
        ApplicationState.IsLogEnabled = SkipClassesCheckBox.Checked
    End Sub

    Private Sub ClearLogCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ClearLogCheckBox.CheckedChanged
        ApplicationState.IsFirstRun = ClearLogCheckBox.Checked
    End Sub

    Private Sub QuitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitToolStripMenuItem.Click
        Me.Close()
    End Sub

#End Region

#Region "Reports"

    Private Sub ReportsRegExLibraryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportsRegExLibraryToolStripMenuItem.Click
        Call WorkbookReviewer.RunAccessRuntimeFromConfig()
    End Sub

    Private Sub DefaultColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultColumnsToolStripMenuItem.Click
        Call ResetGridLayout("C")
    End Sub

    Private Sub DefaultRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultRowsToolStripMenuItem.Click
        Call ResetGridLayout("R")
    End Sub

#End Region

#Region "Help Events"

    Public Sub OpenRoboHelpFile()

        Dim oUtils As New clsLibraryEFT.Utilities
        Dim sFileName As String = ""
        Dim sArguments As String = ""
        Dim oProcess As Process = Nothing
        Try
            ' If the current user already has winhlp32 running, no second help window is started.
            Dim aProcessNames(0) As String : aProcessNames(0) = "winhlp32.exe".ToLower
            If oUtils.OwnerProcessIsRunning(aProcessNames, Environment.UserName) Then GoTo cleanup
            Const sHlpApp As String = "Winhelp.exe"
            ' The parent of the system directory is the Windows folder, which is where Winhelp.exe
            ' is expected.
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

            ' The .hlp file itself is started, not Winhelp.exe. Process.Start uses the shell file
            ' association by default, so Winhelp.exe is only checked for presence, never launched
            ' directly.
            sFileName = sThisHelpFile
            sArguments = ""

            oProcess = New Process
            oProcess.StartInfo.FileName = sFileName
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

            oProcess.StartInfo.Arguments = sArguments
            oProcess.Start()

' Every early exit jumps here, skipping the rest of the Try block without raising an error.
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
        System.Diagnostics.Process.Start("http://www.workbook-tools.example/RegExResources.aspx")
    End Sub

#End Region

#Region "Background Worker Events"

    ''' <summary>
    ''' Progress and cancellation are handled per workbook, not per cell. A workbook that has
    ''' started is always processed to the end before CancellationPending is checked.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        '   This event will run on different thread
        '   Don't do any work in this procedure that affects the UI (e.g. form controls, classes with events)
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        Dim workerProgress As Integer = 0
        ' _workbookPaths must be assigned before the worker starts, because .Count is read before
        ' the loop. With an empty collection the loop body never runs, so there is no division by
        ' zero, and 100 is reported straight away.
        Dim iWorkbookCount As Long = _workbookPaths.Count
        Dim bCancelled As Boolean = False

        For Each sWorkbookFile As String In _workbookPaths

            _currentWorkbook = sWorkbookFile

            ' VB "/" divides as floating point, and assigning to Integer rounds. For example, with
            ' 3 workbooks, 1 done gives 33.33, shown as 33, and 2 done gives 66.67, shown as 67.
            workerProgress = (ApplicationState.RowsProcessed / iWorkbookCount * 100)
            ' RowsProcessed is shared state that this loop never resets, so the ratio can pass 1.
            ' The clamp keeps the reported percentage within the ProgressBar's 0 to 100 range.
            If workerProgress > 100 Then
                workerProgress = 100
            End If
            ' Progress is reported before the workbook is processed, so the bar moves while a slow
            ' workbook opens, and again after it finishes.
            worker.ReportProgress(workerProgress)

            Call WorkbookReviewer.ProcessWorkbookFile(sWorkbookFile, _excelApplication)
            ApplicationState.RowsProcessed += 1

            workerProgress = (ApplicationState.RowsProcessed / iWorkbookCount * 100)
            If workerProgress > 100 Then
                workerProgress = 100
            End If
            worker.ReportProgress(workerProgress)

            If worker.CancellationPending Then
                bCancelled = True
                Exit For
            End If

        Next

        ' On cancel the bar keeps the last partial value instead of jumping to 100.
        If bCancelled = False Then
            workerProgress = 100
            worker.ReportProgress(workerProgress)
        End If

    End Sub

#End Region

End Class
