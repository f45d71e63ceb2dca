Imports System.Threading
Imports OfficeOpenXml
Imports WorkbookSearchEngine

''' <summary>
''' xUnit builds a new instance for each test, so each test gets its own folder with databases from
''' CreateDatabases.
''' </summary>
Public Class StartupTests
    Private ReadOnly _folder As String = CreateDatabases(NewFolder())

    <Fact>
    Public Sub RunApplicationStopsQuietlyAtTheRefusedLicenceCheck()
        ' Clearing the checker lets RunApplication create its own. With the licence refused no
        ' dialog may appear, and afterwards the checker exists with no active licence and an empty
        ' serial.
        ApplicationState.LicenseChecker = Nothing
        Assert.Empty(AnswerDialogs(AddressOf AppStartup.RunApplication))
        Assert.Equal(Path.GetDirectoryName(GetType(frmMain).Assembly.Location), ApplicationState.ApplicationFolder)
        Assert.Null(ApplicationState.LicenseChecker.ActiveLicense)
        Assert.Equal("", ApplicationState.LicenseChecker.GetSerialNumber)
    End Sub

    <Fact>
    Public Sub LastWebResponseIsKeptInTheWorkspace()
        ApplicationState.ApplicationFolder = _folder
        Dim oHelper As New LicensingHelper
        ' A workspace with no saved response reads as an empty string and still counts as success.
        Assert.Equal("", oHelper.ReadLastWebResponse())
        Assert.True(oHelper.Success)
        ' Each write replaces the previous response, so the table keeps a single row, and the
        ' apostrophe must survive being stored.
        oHelper.WriteLastWebResponse("<~disabled~>")
        oHelper.WriteLastWebResponse("O'K")
        Assert.Equal("O'K", oHelper.ReadLastWebResponse())
        Assert.Equal({"O'K"}, QueryColumn(Path.Combine(_folder, "Workspace.mde"), "SELECT WebResponse FROM tblLastWebResponse"))
        ' Without Workspace.mde in the application folder the read fails, and the error text names
        ' the file.
        ApplicationState.ApplicationFolder = NewFolder()
        oHelper.ReadLastWebResponse()
        Assert.False(oHelper.Success)
        Assert.Contains("Workspace.mde", oHelper.LastErrorText)
    End Sub

    <Fact>
    Public Sub UsageReportReachesTheWebsiteWhichDisablesTheLicence()
        ' Port 0 makes the system choose a free port; the listener is stopped right away so the
        ' website can bind to that port.
        Dim oPort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oPort.Start()
        Dim sUrl As String = "http://localhost:" & CType(oPort.LocalEndpoint, Net.IPEndPoint).Port & "/usage/"
        oPort.Stop()
        Dim sRecord As String = Path.Combine(_folder, "reports.log")
        Dim sSite As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UsageWebsite.exe")
        ' The website prints its "Listening on" line only after its listener has started, so
        ' reading that line waits until it can take the report.
        Dim oSite As Process = Process.Start(New ProcessStartInfo("mono", """" & sSite & """ " & sUrl & " """ & sRecord & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            oSite.StandardOutput.ReadLine()
            Global.WorkbookSearchEngine.My.MySettings.Default("cfgUsageWebsiteUrl") = sUrl
            Dim oUsage As New UsageLogging With {.CustomerID = "C1", .ProductID = "P1", .CopyID = "7", .MiscInfo = "Acme / WSE"}
            oUsage.Log_Product_Usage()
            Assert.True(oUsage.Success AndAlso oUsage.WebsiteResponded AndAlso oUsage.LicenseDisabled)
            ' The website appends the posted body as one line: the four fields in order, with the
            ' space and slash of MiscInfo encoded as %20 and %2F. Its answer is always the
            ' disabled marker, hence LicenseDisabled.
            Assert.Equal("CustomerID=C1&ProductID=P1&CopyID=7&MiscInfo=Acme%20%2F%20WSE" & Environment.NewLine, File.ReadAllText(sRecord))
            oSite.Kill()
            oSite.WaitForExit()
            ' With the website gone the report still counts as success, but both response flags
            ' must be cleared rather than kept from the previous call.
            oUsage.Log_Product_Usage()
            Assert.True(oUsage.Success)
            Assert.False(oUsage.WebsiteResponded OrElse oUsage.LicenseDisabled)
        Finally
            If Not oSite.HasExited Then oSite.Kill()
            Global.WorkbookSearchEngine.My.MySettings.Default.Reload()
        End Try
    End Sub

    <Fact>
    Public Sub RegExLibraryReportRunsTheAccessRuntimeNamedInTheLocationFile()
        ApplicationState.ApplicationFolder = _folder
        ApplicationState.RegExLibraryExists = True
        ApplicationState.RegExLibraryPath = Path.Combine(_folder, "RegExLibrary.mde")
        ' With no location file in the application folder, only the missing-runtime warning is
        ' shown.
        Assert.Equal({"Operation Warning: Access Runtime Support Component Missing!"}, AnswerDialogs(AddressOf WorkbookReviewer.RunAccessRuntimeFromConfig))
        ' Copying the location file from the test output folder lets the runtime start with no
        ' dialog at all.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EFTAccessRuntimeLocation.txt"), Path.Combine(_folder, "EFTAccessRuntimeLocation.txt"))
        Assert.Empty(AnswerDialogs(AddressOf WorkbookReviewer.RunAccessRuntimeFromConfig))
        ' A library path that doesn't exist yields a single error dialog beginning with the
        ' process-start problem.
        ApplicationState.RegExLibraryPath = Path.Combine(_folder, "Missing.mde")
        Assert.StartsWith("Operation Caused An Error: Problem starting process!", AnswerDialogs(AddressOf WorkbookReviewer.RunAccessRuntimeFromConfig).Single())
    End Sub
End Class

Public Class FormTests
    Private ReadOnly _folder As String = CreateDatabases(NewFolder())
    Private ReadOnly _books As String = Path.Combine(_folder, "books")

    ''' <summary>
    ''' Each form starts from reset state, with no licence checker and no search target. DoEvents
    ''' lets the shown form handle its pending messages before the test drives it.
    ''' </summary>
    Private Function OpenForm() As frmMain
        ResetState()
        ApplicationState.ApplicationFolder = _folder
        ApplicationState.LicenseChecker = Nothing
        ApplicationState.RootFolderOrFile = Nothing
        Dim oForm As New frmMain()
        oForm.Show()
        Application.DoEvents()
        Return oForm
    End Function

    ''' <summary>
    ''' Builds a text file and two workbooks, one in a subfolder, answers the folder dialog with
    ''' _books, enables cell-text matching and starts the search.
    ''' </summary>
    Private Sub SearchBooks(ByVal oForm As frmMain, Optional ByVal bCancel As Boolean = False)
        Directory.CreateDirectory(Path.Combine(_books, "sub"))
        File.WriteAllText(Path.Combine(_books, "notes.txt"), "password=0")
        MakeWorkbook(Path.Combine(_books, "a.xlsx"), Sub(p) p.Workbook.Worksheets.Add("One").Cells("A1").Value = "password=1 uid=3")
        MakeWorkbook(Path.Combine(_books, "sub", "b.xlsx"), Sub(p) p.Workbook.Worksheets.Add("Two").Cells("B2").Value = "Password = 2")
        oForm.FolderBrowserDialog1.SelectedPath = _books
        AnswerDialogs(Sub() oForm.FindRootFolderButton.PerformClick())
        oForm.MatchCellTextCheckBox.Checked = True
        oForm.StartProcessingButton.PerformClick()
        ' Cancelling straight after Start is expected to stop the search after the workbook in
        ' hand.
        If bCancel Then oForm.CancelButton.PerformClick()
        ' The search is over once Cancel is disabled again. Events are pumped while waiting, for
        ' at most 60 seconds, so the form's handlers can run.
        Dim dtEnd As Date = Now.AddSeconds(60)
        While oForm.CancelButton.Enabled AndAlso Now < dtEnd
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub SearchOfAFolderFindsTheEnabledPatternsOfTheSelectedGroups()
        Dim oForm As frmMain = OpenForm()
        oForm.RegExGroupsListBox.SelectedItem = "Credentials"
        oForm.ClearLogCheckBox.Checked = True
        SearchBooks(oForm)
        ' Gives one cell-text match per workbook, ordered by sheet name. notes.txt adds nothing,
        ' as only two workbooks count as processed.
        Assert.Equal({"One|$A$1|password=1 uid=3", "Two|$B$2|Password = 2"},
                     ApplicationState.ResultsTable.Select("ReviewType = 'Cell Value Match'", "Module").Select(Function(r) r("Module") & "|" & r("Procedure") & "|" & r("Match")))
        Assert.Equal(5, oForm.DataGridView1.Rows.Count)
        Assert.Contains("Workbooks Processed: 2" & vbNewLine, oForm.TextBox1.Text)
        Assert.Contains("RegEx Matches: 2" & vbNewLine, oForm.TextBox1.Text)
        ' The matches are also saved to the match log in RegExLibrary.mde, keyed by workbook file
        ' name.
        Assert.Equal("Password = 2", QueryColumn(Path.Combine(_folder, "RegExLibrary.mde"), "SELECT [Match] FROM tblRegExMatchLog WHERE Workbook = 'b.xlsx'").Single())
        ' A finished search leaves the progress bar full and Start enabled again.
        Assert.Equal(100, oForm.ProgressBar1.Value)
        Assert.True(oForm.StartProcessingButton.Enabled)
        oForm.Close()
    End Sub

    <Fact>
    Public Sub CancelStopsTheAdHocSearchAfterTheCurrentWorkbook()
        Dim oForm As frmMain = OpenForm()
        oForm.AdHocPatternRadioButton.Checked = True
        oForm.RegExPatternsComboBox.Text = "password"
        SearchBooks(oForm, True)
        ' The cancelled search reviews only one workbook, with one match, and reports that it
        ' stopped early.
        Assert.Equal(1, ApplicationState.WorkbooksReviewed)
        Assert.Equal(1, ApplicationState.RegExMatchCount)
        Assert.Contains("Search stopped before all workbooks were reviewed.", oForm.TextBox1.Text)
        oForm.Close()
    End Sub

    <Fact>
    Public Sub StartWarnsOfAMissingTargetAnInvalidPatternAndAMissingLibrary()
        Dim oForm As frmMain = OpenForm()
        oForm.RegExGroupsListBox.SelectedItem = "<All Groups>"
        ' With no root folder or file chosen, Start only warns and stays enabled.
        Assert.Equal({"Operation Warning: Choose a Root Folder or File to search!"}, AnswerDialogs(Sub() oForm.StartProcessingButton.PerformClick()))
        Assert.True(oForm.StartProcessingButton.Enabled)
        oForm.AdHocPatternRadioButton.Checked = True
        oForm.RegExPatternsComboBox.Text = "(unclosed"
        ' An invalid ad-hoc pattern is named in the warning as "Ad-Hoc Pattern/" followed by the
        ' pattern and vbCrLf.
        Assert.Equal({"Operation Warning: Invalid RegEx pattern(s):" & vbNewLine & "Ad-Hoc Pattern/(unclosed" & vbCrLf},
                     AnswerDialogs(Sub() oForm.StartProcessingButton.PerformClick()))
        oForm.Close()
        ' With the library deleted, the form opens with no groups, and Start warns that the
        ' library is missing.
        File.Delete(Path.Combine(_folder, "RegExLibrary.mde"))
        oForm = OpenForm()
        Assert.Empty(oForm.RegExGroupsListBox.Items)
        Assert.Equal({"Operation Warning: Can't complete operation; RegEx Library Does NOT exist!"}, AnswerDialogs(Sub() oForm.StartProcessingButton.PerformClick()))
        oForm.Close()
    End Sub

    <Fact>
    Public Sub ChangeRegExLibraryLoadsTheChosenLibrary()
        Dim sOther As String = Path.Combine(NewFolder(), "RegExLibrary.mde")
        File.Copy(Path.Combine(_folder, "RegExLibrary.mde"), sOther)
        Dim oForm As frmMain = OpenForm()
        ' sFileName answers the open-file dialog, so the copy becomes the library and its groups
        ' are listed after "<All Groups>".
        AnswerDialogs(Sub() oForm.ChangeRegExLibraryButton.PerformClick(), sFileName:=sOther)
        Assert.Equal(sOther, ApplicationState.RegExLibraryPath)
        Assert.Equal(sOther, oForm.CurrentLibraryTextBox.Text)
        Assert.Equal(Path.GetDirectoryName(sOther), ApplicationState.RegExLibraryFolder)
        Assert.Equal({"<All Groups>", "Connections", "Credentials", "File Paths"}, oForm.RegExGroupsListBox.Items.Cast(Of String))
        oForm.Close()
    End Sub

    <Fact>
    Public Sub AdHocPatternsAreSavedCopiedDeletedAndCleared()
        Dim sWorkspace As String = Path.Combine(_folder, "Workspace.mde")
        Dim oForm As frmMain = OpenForm()
        oForm.RegExPatternsComboBox.Text = "secret\d+"
        oForm.SavePatternButton.PerformClick()
        oForm.RegExPatternsComboBox.Text = "ADODB\."
        ' "ADODB\." is a library pattern, so the label names the RegEx Library as its source.
        ' Copying it adds it to the ad-hoc table and switches to ad-hoc mode.
        Assert.Equal("Pattern (RegEx Library):", oForm.PatternSourceLabel.Text)
        oForm.CopyToAdHocButton.PerformClick()
        Assert.True(oForm.AdHocPatternRadioButton.Checked)
        Assert.Equal({"ADODB\.", "secret\d+"}, QueryColumn(sWorkspace, "SELECT RegExPattern FROM tblAdHocPatterns ORDER BY 1"))
        oForm.RegExPatternsComboBox.Text = "secret\d+"
        Assert.Equal("Pattern (saved ad-hoc):", oForm.PatternSourceLabel.Text)
        ' Delete removes only the pattern shown, here the saved ad-hoc one.
        oForm.DeletePatternButton.PerformClick()
        Assert.Equal({"ADODB\."}, QueryColumn(sWorkspace, "SELECT RegExPattern FROM tblAdHocPatterns"))
        ' Deleting all first asks for confirmation, giving the count. No keeps the row, while Yes
        ' empties both the table and the form's _adHocPatterns list.
        Assert.Equal({"Action Verification: 1 Patterns will be deleted; continue?"}, AnswerDialogs(Sub() oForm.DeleteAllAdHocButton.PerformClick(), DialogResult.No))
        Assert.Single(QueryColumn(sWorkspace, "SELECT RegExPattern FROM tblAdHocPatterns"))
        AnswerDialogs(Sub() oForm.DeleteAllAdHocButton.PerformClick(), DialogResult.Yes)
        Assert.Empty(QueryColumn(sWorkspace, "SELECT RegExPattern FROM tblAdHocPatterns"))
        Assert.Empty(oForm._adHocPatterns)
        oForm.Close()
    End Sub

    <Fact>
    Public Sub GridLayoutItemsResizeAndRestore()
        Dim oForm As frmMain = OpenForm()
        oForm.RegExGroupsListBox.SelectedItem = "<All Groups>"
        SearchBooks(oForm)
        oForm.AutofitColumnsToolStripMenuItem1.PerformClick()
        oForm.AutofitRowsToolStripMenuItem.PerformClick()
        ' Autofit must move the Match column off width 100 and row 4 off the template height.
        Assert.NotEqual(100, oForm.DataGridView1.Columns("Match").Width)
        Assert.NotEqual(oForm.DataGridView1.RowTemplate.Height, oForm.DataGridView1.Rows(4).Height)
        ' Resetting columns to width 100 leaves row heights as they are; only the rows reset
        ' restores the template height.
        oForm.DefaultColumnsToolStripMenuItem.PerformClick()
        Assert.True(oForm.DataGridView1.Columns.Cast(Of DataGridViewColumn).All(Function(c) c.Width = 100))
        Assert.NotEqual(oForm.DataGridView1.RowTemplate.Height, oForm.DataGridView1.Rows(4).Height)
        oForm.DefaultRowsToolStripMenuItem.PerformClick()
        Assert.True(oForm.DataGridView1.Rows.Cast(Of DataGridViewRow).All(Function(r) r.Height = oForm.DataGridView1.RowTemplate.Height))
        oForm.Close()
    End Sub

    <Fact>
    Public Sub FormulaOptionPairKeepsItsDependency()
        Dim oForm As frmMain = OpenForm()
        ' Checking the one-match option also checks formula matching and sets both flags;
        ' unchecking formula matching clears all three.
        oForm.OneEntryOnFormulaMatchCheckBox.Checked = True
        Assert.True(oForm.MatchFormulaTextCheckBox.Checked AndAlso ApplicationState.SearchCellFormulas AndAlso ApplicationState.OneFormulaMatchPerWorksheet)
        oForm.MatchFormulaTextCheckBox.Checked = False
        Assert.False(oForm.OneEntryOnFormulaMatchCheckBox.Checked OrElse ApplicationState.SearchCellFormulas OrElse ApplicationState.OneFormulaMatchPerWorksheet)
        oForm.ListLinksCheckBox.Checked = True
        oForm.MatchPivotSourcesCheckBox.Checked = True
        Assert.True(ApplicationState.ListWorkbookLinks AndAlso ApplicationState.SearchPivotSources)
        oForm.Close()
    End Sub
End Class
