' Opens Excel workbooks read-only through Office interop and tests their VBA code and references,
' external links, query tables, pivot sources, sheet names, cell values and formulas against the
' regular expressions in PatternsTable. Each finding or failure becomes a row in ResultsTable.
' ProcessWorkbookFile drives one workbook through the reviews in a fixed order chosen by
' ApplicationState flags. InitializeResultsTable must run before LoadRegExPatterns, which already
' adds rows, and both before any review reads PatternsTable. Every writer takes the next
' LogEntryCount as its Record key and fills the same seven columns, and LogSummaryInfo and
' SaveRegExMatchLog later turn those rows and the shared counters into summary rows and an Access
' table over Jet OLE DB.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Friend Module WorkbookReviewer

    ''' <summary>
    ''' The pattern is anchored at the start and allows leading whitespace. So "   ' note" and, with
    ''' IgnoreCase, "rem note" are comments, while "x = 1 ' note" counts as code because its
    ''' apostrophe is not first. "Remove" is not a comment either, because REM must be followed by a
    ''' whitespace character.
    ''' </summary>
    Friend Const CommentLinePattern As String = "^\s{0,}(?:'|REM\s)" 'commented code; begin with apostrophe, or REM

#Region "Process Workbook"

    ''' <summary>
    ''' Opens one workbook read-only without updating links, runs each enabled review and appends
    ''' its findings to ResultsTable. Open and review failures are logged as rows rather than thrown,
    ''' and pExcel is left open for the caller.
    ''' </summary>
    Public Sub ProcessWorkbookFile(ByVal pWorkbookPath As String, ByRef pExcel As Excel.Application)

        ' ProcOfLine fills this ByRef for each line it is asked about.
        Dim oProcKind As Microsoft.Vbe.Interop.vbext_ProcKind
        Dim bCommentedCode As Boolean
        Dim bClassModule As Boolean
        Dim bRegExMatch As Boolean
        Dim iFoundOnLine As Integer
        Dim oEFTLog As clsLibraryEFT.ErrorLog = Nothing
        Dim oWorkbook As Excel.Workbook = Nothing
        Dim oWorkbookItem As Excel.Workbook = Nothing
        Dim oCodeModule As Microsoft.Vbe.Interop.CodeModule
        Dim oVBComponent As Microsoft.Vbe.Interop.VBComponent
        Dim drPattern As DataRow
        Dim oVBProject As Microsoft.Vbe.Interop.VBProject
        Dim oWorkbooks As Excel.Workbooks = Nothing

        Dim sLineCode As String
        Dim sWorkbookName As String = Nothing
        Dim sTrimmedLine As String
        Dim sVBComponentName As String
        Dim sFoundMatchPattern As String
        Dim sFoundInProcedure As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sFoundMatchDescription As String = Nothing
        Dim sMatchedText As String
        ' lerr carries the ReviewType text for the last column of every row this method adds.
        Dim lerr As String = Nothing

        Try
            oEFTLog = New clsLibraryEFT.ErrorLog
            ' ReviewStage names the review stage in progress, so the outer catch can report
            ' where a workbook failed; it stays empty when failure comes before any review.
            ApplicationState.ReviewStage = ""

            ' With events off, workbook event handlers such as Workbook_Open do not fire while
            ' each file is opened for reading.
            pExcel.EnableEvents = False
            pExcel.Visible = False
            ' With alerts off, Excel raises errors instead of showing dialogs, so a blocked open
            ' ends in the Catch below rather than waiting for a user.
            pExcel.DisplayAlerts = False

            oWorkbooks = pExcel.Workbooks
            Try
                ' UpdateLinks False keeps external links from being refreshed, and ReadOnly leaves
                ' the file unchanged. The empty Password makes a protected workbook fail at once,
                ' and the Catch recognises that case from the message text.
                oWorkbook = oWorkbooks.Open(Filename:=pWorkbookPath, UpdateLinks:=False, [ReadOnly]:=True, Password:="")
            Catch oError As Exception
                ' Only a message containing this phrase, in any letter case, counts as a locked
                ' workbook. Every other open error is counted in OpenFailures, and its message and
                ' stack trace are logged.
                If (Regex.Match(oError.Message, "the\spassword\syou\ssupplied\sis\snot\scorrect", RegexOptions.IgnoreCase)).Success Then
                    ApplicationState.WorkbookLockedFailures += 1
                    lerr = "Workbook Locked"
                    sLastTextLine = "<Failed!> - Workbook Requires Password!"
                Else
                    lerr = "Workbook Open Failed"
                    sLastTextLine = "<Failed!> - " & oError.Message & " - " & oError.StackTrace
                    ApplicationState.OpenFailures += 1
                End If
                ' In .NET regex "\<" and "\>" are escaped angle brackets, so this removes any
                ' literal "<" + lerr + ">" marker from the text. The texts set above contain no
                ' such marker, so they are kept whole.
                sFoundMatchDescription = Regex.Replace(sLastTextLine, "\<" & lerr & "\>", "")
                ' LogEntryCount is the running Record number, and Record is a unique, non-null column,
                ' so it must be incremented before every Rows.Add; reusing a value makes Add
                ' throw. Add arguments follow column order: Record, Workbook, Module, Procedure,
                ' Pattern, Match, ReviewType.
                ApplicationState.LogEntryCount += 1
                ' Module, Procedure and Pattern get the "<Failed!>" text because the Module column
                ' rejects null values.
                ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbookPath, "<Failed!>", "<Failed!>", "<Failed!>", sFoundMatchDescription, lerr)
                ' Return inside the Try still runs the Finally block, which closes the open
                ' workbooks and releases the COM objects.
                Return
            End Try
            ' Each review runs when either its List flag or its Search flag is set, and inside it
            ' the Search flag chooses matching over listing. ReviewStage is set before each call,
            ' so an error that escapes a review is reported under that stage.
            If ApplicationState.ListWorkbookLinks Or ApplicationState.SearchWorkbookLinks Then
                ApplicationState.ReviewStage = "LogWorkbookLinks"
                ReviewWorkbookLinks(oWorkbook)
            End If
            If ApplicationState.ListSheetQueries Or ApplicationState.SearchSheetQueries Then
                ApplicationState.ReviewStage = "LogSheetQueries"
                LogSheetQueries(oWorkbook)
            End If
            If ApplicationState.ListPivotSources Or ApplicationState.SearchPivotSources Then
                ApplicationState.ReviewStage = "LogPivotSources"
                ReviewPivotSources(oWorkbook)
            End If
            If ApplicationState.ListVbaReferences Or ApplicationState.SearchVbaReferences Then
                ApplicationState.ReviewStage = "LogVBAReferences"
                ReviewVBAReferences(oWorkbook)
            End If
            ' LogSheetNames rethrows its errors, so a failure there ends this workbook through the
            ' outer Catch with stage LogSheetNames. The cell, formula and VBA reviews are then
            ' skipped.
            If ApplicationState.SearchSheetNames Then
                ApplicationState.ReviewStage = "LogSheetNames"
                LogSheetNames(oWorkbook)
            End If
            If ApplicationState.SearchCellContents Then
                ' CellsVisited restarts for each cell pass so its stop checks count from zero.
                ApplicationState.CellsVisited = 0
                ApplicationState.ReviewStage = "LogCellValues"
                ' LogCellValues and LogCellFormulas can return early on a stop request, and the
                ' IsStopRequested test below then also skips the VBA review.
                LogCellValues(oWorkbook)
            End If
            If ApplicationState.SearchCellFormulas Then
                ApplicationState.CellsVisited = 0
                ApplicationState.ReviewStage = "LogFormulaContents"
                LogCellFormulas(oWorkbook)
            End If
            ' While IsStopRequested is set, VBA code is not read. The same flag aborts the line
            ' loop below and the cell and formula scans.
            If ApplicationState.IsStopRequested Then
                'skip VBA code review
            ElseIf ApplicationState.SearchVbaCode OrElse ApplicationState.SearchVbaComments Then

                ' Reading VBProject needs programmatic access to the project. If Excel refuses
                ' that access, the read throws and the outer Catch logs one row with stage
                ' ReviewWorkbook.
                ApplicationState.ReviewStage = "ReviewWorkbook"
                'read through all of the VBA code
                oVBProject = oWorkbook.VBProject
                ' The code in a locked project cannot be read, so one "VBA Locked" row is logged
                ' instead.
                If oVBProject.Protection = Microsoft.Vbe.Interop.vbext_ProjectProtection.vbext_pp_locked Then
                    ApplicationState.VbaLockedFailures += 1
                    lerr = "VBA Locked"
                    sLastTextLine = "<Failed!> - VBA Code Requires Password!"
                    sFoundMatchDescription = Regex.Replace(sLastTextLine, "\<" & lerr & "\>", "")
                    ApplicationState.LogEntryCount += 1
                    ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbookPath, "<Failed!>", "<Failed!>", "<Failed!>", sFoundMatchDescription, lerr)
                Else
                    'oVBProject.VBComponents Is a collection; the components of the project
                    '  Stock components include: Document (Workbook), Class, Module, Form(UserForm)
                    sWorkbookName = Nothing
                    ' Components are read in collection order, and each component's lines are read
                    ' top to bottom, which fixes the order of the logged rows.
                    For Each oVBComponent In oVBProject.VBComponents
                        If oVBComponent.Type = Microsoft.Vbe.Interop.vbext_ComponentType.vbext_ct_ClassModule Then
                            bClassModule = True
                        Else
                            bClassModule = False
                        End If
                        ' Class modules are skipped only with SkipClassModules ("Skip Class Modules"
                        ' in the summary); document, standard and form modules are always read.
                        If ApplicationState.SkipClassModules And bClassModule Then
                            'class modules are not reviewed
                        Else
                            ' Only the code module text is read, so the controls and properties of
                            ' a form are not searched.
                            oCodeModule = oVBComponent.CodeModule
                            sVBComponentName = oVBComponent.Name
                            'CodeModules are collections containing the code lines
                            For iFoundOnLine = 1 To oCodeModule.CountOfLines
                                ' The stop flag is checked before every line. GoTo CloseWorkbook
                                ' leaves the line, component and VBA blocks at once, and the
                                ' workbook is still closed without saving.
                                If ApplicationState.IsStopRequested Then
                                    GoTo CloseWorkbook
                                End If
                                ' ProcOfLine returns the name of the procedure that contains the
                                ' line, and that name goes to the row's Procedure column.
                                sFoundInProcedure = oCodeModule.ProcOfLine(iFoundOnLine, oProcKind)

                                ' Lines(start, count) with a count of 1 returns only this line's
                                ' text.
                                sLineCode = oCodeModule.Lines(iFoundOnLine, 1)
                                ' Empty lines skip the comment test and all pattern tests.
                                If sLineCode.Length > 0 Then
                                    bCommentedCode = (Regex.Match(sLineCode, CommentLinePattern, RegexOptions.IgnoreCase)).Success
                                    ' A commented line is tested only with SearchVbaComments, and an
                                    ' uncommented line only with SearchVbaCode.
                                    If Not ApplicationState.SearchVbaComments And bCommentedCode Then
                                        'skip commented code
                                        Continue For
                                    ElseIf Not ApplicationState.SearchVbaCode And Not bCommentedCode Then
                                        'skip un-commented code
                                        Continue For
                                    End If

                                    If ApplicationState.SearchVbaCode OrElse ApplicationState.SearchVbaComments Then
                                        sLastTextLine = Nothing
                                        ' Every pattern is tested, and each one that matches adds
                                        ' its own row, so one line can produce several rows. The
                                        ' sheet, query, pivot, link and reference reviews instead
                                        ' stop at the first matching pattern.
                                        For Each drPattern In ApplicationState.PatternsTable.Rows
                                            sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                                            sRegExDescription = drPattern.Item("RegExDescription").ToString
                                            ' An invalid pattern throws here, and the outer Catch
                                            ' then ends the whole workbook with stage
                                            ' ReviewWorkbook. CollectInvalidPatterns can find such
                                            ' patterns before a run.
                                            bRegExMatch = Regex.IsMatch(sLineCode, sRegExPattern, RegexOptions.IgnoreCase)
                                            If bRegExMatch Then

                                                lerr = "RegEx Match"
                                                sMatchedText = "<RegEx Match>"
                                                sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                                                ' The Pattern column gets "description: pattern",
                                                ' the same form the sheet-name, cell, formula and
                                                ' reference reviews use. Query, pivot and link rows
                                                ' log the bare pattern instead.
                                                sFoundMatchPattern = sRegExDescription & ": " & sRegExPattern
                                                ApplicationState.RegExMatchCount += 1
                                                sFoundMatchDescription = Regex.Replace(sLastTextLine, "\<" & lerr & "\>", "")
                                                ' The trimmed source line goes to the Match column.
                                                ' The component name fills Module and the procedure
                                                ' name fills Procedure.
                                                sTrimmedLine = sLineCode.Trim
                                                ApplicationState.LogEntryCount += 1
                                                ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbookPath, sVBComponentName, sFoundInProcedure, sFoundMatchPattern, sTrimmedLine, lerr)
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If 'able to access VBA code

            End If

' Control reaches this label after the reviews finish or by GoTo on a stop request. SaveChanges
' False discards anything the reviews touched.
CloseWorkbook:
            oWorkbook.Close(SaveChanges:=False)

        Catch oError As Exception
            ' The Module column of this row carries ReviewStage, the review stage that failed.
            ApplicationState.OtherFailures += 1
            lerr = "Failed Processing Workbook"
            ' Both the message and the stack trace go into the Match column, so the row shows
            ' where inside the stage the failure happened.
            sLastTextLine = "<Failed!> - " & oError.Message & " - " & oError.StackTrace
            sFoundMatchDescription = Regex.Replace(sLastTextLine, "\<" & lerr & "\>", "")
            ApplicationState.LogEntryCount += 1
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbookPath, ApplicationState.ReviewStage, "<Failed!>", "<Failed!>", sFoundMatchDescription, lerr)
            ' Return still runs the Finally block, so the workbooks are closed and released after
            ' a failure as well.
            Return

        Finally
            ' Every workbook in pExcel.Workbooks is closed without saving, not only the one opened
            ' here. This step runs after success, after an open failure and after any review
            ' failure.
            For Each oWorkbookItem In oWorkbooks
                oWorkbookItem.Close(SaveChanges:=False)
            Next

            ' Two collect-and-wait passes let the finalizers of COM wrappers run, including
            ' wrappers for sheets, ranges and collections held only as temporaries. Otherwise
            ' those wrappers keep Excel objects referenced after this method returns.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()

            ' oWorkbookItem holds the last workbook seen by the close loop, or Nothing when none
            ' was open. ReleaseComObject ignores Nothing.
            ReleaseComObject(oWorkbook)
            ReleaseComObject(oWorkbookItem)
            ReleaseComObject(oWorkbooks)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when three checks pass: the Office 11.0 Excel InstallRoot key exists under
    ''' HKLM, it has a PATH value, and that folder exists on disk. A missing key, value or folder
    ''' each gives False. In a 32-bit process on 64-bit Windows, HKLM\SOFTWARE reads go to the
    ''' 32-bit registry view.
    ''' </summary>
    Public Function IsOffice2003Installed() As Boolean
        Dim key As RegistryKey
        key = Microsoft.Win32.Registry.LocalMachine
        'x86
        key = key.OpenSubKey("SOFTWARE\Microsoft\Office\11.0\Excel\InstallRoot", False)
        If key Is Nothing Then
            Return False
        Else
            If key.GetValue("PATH") Is Nothing Then
                Return False
            Else
                ' Directory.Exists returns False for a path that is empty, malformed or not a
                ' folder, so any such PATH value also gives False.
                If System.IO.Directory.Exists(CStr(key.GetValue("PATH"))) = False Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the same three checks as IsOffice2003Installed, but to the Office 12.0 Excel
    ''' InstallRoot key.
    ''' </summary>
    Public Function IsOffice2007Installed() As Boolean
        Dim key As RegistryKey
        key = Microsoft.Win32.Registry.LocalMachine
        'x86
        key = key.OpenSubKey("SOFTWARE\Microsoft\Office\12.0\Excel\InstallRoot", False)
        If key Is Nothing Then
            Return False
        Else
            If key.GetValue("PATH") Is Nothing Then
                Return False
            Else
                If System.IO.Directory.Exists(CStr(key.GetValue("PATH"))) = False Then
                    Return False
                Else
                    Return True
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Jet 4.0 is a 32-bit OLE DB provider, so the process must run as x86. The reader is fully
    ''' copied into a disconnected DataTable before the connection closes.
    ''' sDatabase, or else ApplicationState.RegExLibraryPath, supplies the database file path, and pValue
    ''' the value of the statement's "?" when given.
    ''' </summary>
    Public Function ExecuteAccessQuery(ByVal SQLStatement As String, Optional ByVal sDatabase As String = Nothing, Optional ByVal pValue As Object = Nothing) As DataTable

        ' If() returns sDatabase unless it is Nothing. An empty string is not Nothing, so it is
        ' used as given instead of falling back to RegExLibraryPath.
        Dim connString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & If(sDatabase, ApplicationState.RegExLibraryPath) & ";"
        ' Using disposes the connection even when Open, the query or the copy throws, while the
        ' explicit Close calls below run only on success.
        Using dbConnect As New OleDb.OleDbConnection(connString)
            dbConnect.Open()
            Dim dbCmd As New OleDb.OleDbCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.Connection = dbConnect
            dbCmd.CommandText = SQLStatement
            ' OLE DB binds parameters by position, not by name, so this single value fills the
            ' statement's first "?". A statement with more markers than values fails when
            ' executed.
            If pValue IsNot Nothing Then dbCmd.Parameters.AddWithValue("Value", pValue)
            Dim dbDR As OleDb.OleDbDataReader = dbCmd.ExecuteReader
            ' All rows are copied while the reader is still open, because the connection is closed
            ' before the table is returned.
            Dim dtResults As DataTable = ReadDataReaderToTable(dbDR)
            dbDR.Close()
            dbCmd.Dispose()
            dbConnect.Close()

            Return dtResults
        End Using

    End Function

#End Region

    ''' <summary>
    ''' Runs one statement on Workspace.mde, with pValue for its "?" when given, and returns the rows it reads.
    ''' </summary>
    Public Function ExecuteWorkspaceQuery(ByVal sSQL As String, ByVal pValue As Object) As DataTable
        Dim sDbWorkspace As String = ApplicationState.ApplicationFolder & "\" & ApplicationState.WorkspaceFileName
        ' A missing workspace file throws here with its full path before Jet is asked to open it.
        If Not IO.File.Exists(sDbWorkspace) Then
            Throw New Exception("Missing workspace database: '" & sDbWorkspace & "'!")
        End If
        Return ExecuteAccessQuery(sSQL, sDbWorkspace, pValue)
    End Function

#Region "Log Review Type"

    ''' <summary>
    ''' Reloads PatternsTable from the library query, ordered by description, and logs each
    ''' pattern as a "RegEx Library" row.
    ''' </summary>
    Public Sub LoadRegExPatterns()
        'insert regex details for logging
        Dim bEnabled As Boolean
        Dim drPattern As DataRow
        Dim sEnabled As String
        Dim sRegExDescription As String
        Dim sGroupDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        sEnabled = ""

        ' The old table is only emptied here, because ExecuteAccessQuery then supplies a new table
        ' that replaces it. Code that kept the old reference sees it empty.
        If ApplicationState.PatternsTable IsNot Nothing Then ApplicationState.PatternsTable.Clear()
        Dim sSQL As String
        sSQL = ""
        sSQL &= " SELECT *"
        sSQL &= " FROM qryRegExPatternsWithGroup"
        sSQL &= " ORDER BY RegExDescription Asc"
        ' No sDatabase is passed, so the query runs against the library database at
        ' RegExLibraryPath.
        ApplicationState.PatternsTable = ExecuteAccessQuery(sSQL)
        ' Rows are kept whatever their Enabled value. The reviews test every row of PatternsTable,
        ' and Enabled only appears in these log rows as <YES> or <NO>.
        For Each drPattern In ApplicationState.PatternsTable.Rows
            '[GroupName]
            '[GroupDescription]
            '[RegExPattern]
            '[RegExDescription]
            '[Enabled]
            sRegExPattern = CStr(drPattern.Item("RegExPattern"))
            sRegExDescription = CStr(drPattern.Item("RegExDescription"))
            ' CStr and CBool throw on a DBNull field, so RegExPattern, RegExDescription, Enabled
            ' and GroupDescription need a value in every row returned by the query.
            bEnabled = CBool(drPattern.Item("Enabled"))
            sGroupDescription = CStr(drPattern.Item("GroupDescription"))
            lerr = "RegEx Library"
            sMatchedText = "<RegEx Library>"
            sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
            If bEnabled Then
                sEnabled = "<YES>"
            Else
                sEnabled = "<NO>"
            End If
            ApplicationState.LogEntryCount += 1
            ' Library rows reuse the result columns: Workbook holds the library path, Module the
            ' description, Procedure <YES> or <NO>, Pattern the pattern, and Match the group
            ' description.
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, ApplicationState.RegExLibraryPath, sRegExDescription, sEnabled, sRegExPattern, sGroupDescription, lerr)
        Next

    End Sub

    ''' <summary>
    ''' Lists or matches each worksheet query table. With SearchSheetQueries, only the first matching
    ''' pattern logs a row; otherwise every query is listed.
    ''' </summary>
    Private Sub LogSheetQueries(ByRef pWorkbook As Excel.Workbook)

        Dim bMatched As Boolean
        Dim oQueryTable As Excel.QueryTable
        Dim drPattern As DataRow
        Dim sFoundQuery As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        sFoundQuery = ""
        Dim sSourceData As String
        Dim sCleanSourceData As String
        Dim sConnection As String
        Dim oWorksheet As Excel.Worksheet = Nothing

        Try
            ' Walks every query table on every worksheet, so a sheet with no query tables adds
            ' nothing. List mode logs one row per query table.
            For Each oWorksheet In pWorkbook.Worksheets
                For Each oQueryTable In oWorksheet.QueryTables
                    ' The connection and the SQL are joined with a space, so a pattern can match
                    ' text in either part.
                    sConnection = oQueryTable.Connection.ToString
                    sFoundQuery = oQueryTable.Sql.ToString
                    sSourceData = sConnection & " " & sFoundQuery
                    'These regex searches account for formatting tabs and line breaks
                    sCleanSourceData = Regex.Replace(sSourceData, "[\x0A\x0D]", " ")
                    sCleanSourceData = Regex.Replace(sCleanSourceData, "[\x09]", " ")

                    If ApplicationState.SearchSheetQueries Then
                        For Each drPattern In ApplicationState.PatternsTable.Rows
                            sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                            sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                            ' The cleaned text is tested case-insensitively, and only the first
                            ' matching pattern in PatternsTable order is logged.
                            bMatched = Regex.IsMatch(sCleanSourceData, sRegExPattern, RegexOptions.IgnoreCase)
                            If bMatched Then
                                lerr = "Wks Query Match"
                                sMatchedText = "<Wks Query Match>"
                                sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                                ApplicationState.LogEntryCount += 1
                                ' The Module column gets the sheet name, Procedure the query table
                                ' name, and Match the cleaned connection and SQL text.
                                ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, oQueryTable.Name, sRegExPattern, sCleanSourceData, lerr)
                                ApplicationState.RegExMatchCount += 1
                                ' GoTo nxq skips the rest of the patterns. The label closes the
                                ' search branch, so control continues with the next query table.
                                GoTo nxq
                            End If
                        Next
nxq:
                    Else
                        lerr = "Wks Query List"
                        sMatchedText = "<Wks Query List>"
                        sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                        ApplicationState.LogEntryCount += 1
                        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, oQueryTable.Name, "<List All>", sCleanSourceData, lerr)
                    End If
                Next
            Next
            ' Return still runs the Finally block, which releases the last worksheet reference.
            Return
        Catch oError As Exception
            ' Pivot and link access failures are counted here too. One failure stops the remaining
            ' sheets of this workbook.
            ApplicationState.WorksheetQueryFailures += 1
            lerr = "Worksheet Query Access Failed"
            ApplicationState.LogEntryCount += 1
            ' The row names the worksheet that was being read when the error occurred, and puts
            ' the error message in the Match column.
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, "<Failed!>", "<Failed!>", oError.Message, lerr)
            Return
        Finally
            ' Only the last worksheet reference is released here. Query tables are left to the
            ' garbage collection passes in ProcessWorkbookFile.
            ReleaseComObject(oWorksheet)
        End Try
    End Sub


#End Region

#Region "Log VBA References"

    ''' <summary>
    ''' Lists or matches VBA project references. With SearchVbaReferences, only the first matching pattern
    ''' per reference logs a row, and reading errors are not logged.
    ''' </summary>
    Private Sub ReviewVBAReferences(ByRef pWorkbook As Excel.Workbook)
        'iterates IDE Tools->Reference libraries and logs what it finds
        Dim bRefLibIsBroken As Boolean
        Dim bMatched As Boolean
        Dim drPattern As DataRow
        Dim m As Match
        Dim oVBReference As Microsoft.Vbe.Interop.Reference
        Dim oVBProject As Microsoft.Vbe.Interop.VBProject
        Dim sMatchPath As String
        Dim sMatchAlias As String
        Dim sMatchName As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        Dim sWorkbookName As String

        Try
            ' Reading VBProject can throw when Excel refuses programmatic access. That error goes
            ' to the outer Catch, which ends this review but not the workbook.
            oVBProject = pWorkbook.VBProject
            sWorkbookName = pWorkbook.FullName
            lerr = "Ref. List"
            sMatchedText = "<Ref. List>"
            For Each oVBReference In oVBProject.References
                bRefLibIsBroken = False
                sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                ' A broken reference gets "<Broken!>" in place of its description. Its FullPath is
                ' read in its own Try because the read can throw, and a failure leaves the path
                ' empty.
                If oVBReference.IsBroken Then
                    bRefLibIsBroken = True
                    sMatchAlias = "<Broken!>"
                    Try
                        sMatchPath = oVBReference.FullPath & " <Broken!>"
                    Catch oError As Exception
                        sMatchPath = ""
                    End Try
                Else
                    sMatchPath = oVBReference.FullPath
                    sMatchAlias = oVBReference.Description
                End If
                'may have C:\Windows\System32\ for all of those non-local .dlls
                Try
                    ' Only the Name read and the matching are guarded per reference. A reference
                    ' that fails here is logged in list mode, and the loop moves on to the next
                    ' one.
                    sMatchName = oVBReference.Name
                    'strip off all path information. Only interested in the file name itself
                    m = Regex.Match(sMatchName, "^.*\\(?<File>.*)$", RegexOptions.IgnoreCase)
                    If m.Success Then
                        sMatchName = m.Groups("File").Value
                    End If
                    If ApplicationState.SearchVbaReferences Then
                        For Each drPattern In ApplicationState.PatternsTable.Rows
                            sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                            sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                            ' Only the reference name is tested. The path and description are not
                            ' matched.
                            bMatched = Regex.IsMatch(sMatchName, sRegExPattern, RegexOptions.IgnoreCase)
                            If bMatched Then
                                lerr = "Ref. Match"
                                sMatchedText = "<Ref. Match>"
                                sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                                ApplicationState.LogEntryCount += 1
                                ' The Module column gets the reference name, Procedure its
                                ' description or "<Broken!>", and Match repeats the name.
                                ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sMatchName, sMatchAlias, sRegExDescription & ": " & sRegExPattern, sMatchName, lerr)
                                ApplicationState.RegExMatchCount += 1
                                GoTo nxt
                            End If
                        Next
nxt:
                    Else
                        ApplicationState.LogEntryCount += 1
                        ' A listed reference has "<List All>" as its pattern and an empty Match
                        ' column.
                        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sMatchName, sMatchAlias, "<List All>", "", lerr)
                    End If
                Catch oError As Exception
                    If ApplicationState.SearchVbaReferences = False Then
                        ApplicationState.LogEntryCount += 1
                        ' The Pattern column of this row carries the path read before the failure,
                        ' which is empty if FullPath could not be read either.
                        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, "<Can't read VBA Reference>", "<NOT Registered!>", sMatchPath, "", lerr)
                    End If
                End Try
            Next
        Catch oError As Exception
            ' Reached when the project or its References collection cannot be read at all. The
            ' error message goes to the Match column, and the next review continues as usual.
            If ApplicationState.SearchVbaReferences = False Then
                ApplicationState.LogEntryCount += 1
                ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, "<Can't read VBA Reference>", "<Reason Unknown!>", "N/A", oError.Message, lerr)
            End If
        End Try

    End Sub

#End Region

#Region "Log RegEx Matches / Delete from Table"

    ''' <summary>
    ''' Returns one "description/pattern" line, each ending in CrLf, for every pattern the regex
    ''' engine rejects. It returns an empty string when all patterns compile. The sample text only
    ''' forces each pattern to compile, and whether it matches is ignored.
    ''' </summary>
    Public Function CollectInvalidPatterns() As String
        Dim bMatched As Boolean
        Dim drPattern As DataRow
        Dim sThisErrorMsg As String = ""
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        For Each drPattern In ApplicationState.PatternsTable.Rows
            ' CStr sits outside the Try, so a null pattern throws out of this function instead of
            ' being listed. The description uses ToString, so a null description gives an empty
            ' name.
            sRegExPattern = CStr(drPattern.Item("RegExPattern"))
            sRegExDescription = drPattern.Item("RegExDescription").ToString
            Try
                ' Regex.IsMatch throws ArgumentException for invalid syntax, and that exception is
                ' what marks a pattern as invalid here.
                bMatched = Regex.IsMatch("DummyString", sRegExPattern, RegexOptions.IgnoreCase)
            Catch oError As Exception
                sThisErrorMsg = sThisErrorMsg & sRegExDescription & "/" & sRegExPattern & vbCrLf
            End Try
        Next

        Return sThisErrorMsg

    End Function

    ''' <summary>
    ''' Deletes every row of tblRegExMatchLog in RegExLibrary.mde in RegExLibraryFolder, and
    ''' throws when that file is missing.
    ''' </summary>
    Public Sub ClearRegExMatchLog()

        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbConnect As OleDb.OleDbConnection = Nothing

        Try
            Dim sSQL As String
            Dim sDatabaseFileName As String
            Dim sConfidentialDatabase As String
            Dim sConnString As String

            'Get details for the Microsoft Access database:
            '  File path
            '  File name
            Dim sDatabasePath As String = ApplicationState.RegExLibraryFolder
            sDatabaseFileName = ApplicationState.RegExLibraryFileName
            ' The path is built from RegExLibraryFolder and RegExLibraryFileName, not from
            ' RegExLibraryPath.
            sConfidentialDatabase = sDatabasePath & "\" & sDatabaseFileName
            If File.Exists(sConfidentialDatabase) = False Then
                Throw New Exception("Missing control database: '" & sConfidentialDatabase & "'!")
            End If

            sConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sConfidentialDatabase & ";"
            dbConnect = New OleDb.OleDbConnection(sConnString)
            dbConnect.Open()
            dbCmd = New OleDb.OleDbCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.Connection = dbConnect
            Dim sDelete As String = ""
            sDelete &= " DELETE FROM tblRegExMatchLog"
            sSQL = sDelete
            dbCmd.CommandText = sSQL
            ' A DELETE with no WHERE clause removes every logged row. The affected-row count is
            ' not used.
            dbCmd.ExecuteNonQuery()
        Catch oError As Exception
            Throw oError
        Finally

            ' The Finally block closes and disposes whatever was opened, also when the file check
            ' or the delete throws. Both are checked for Nothing because the throw can happen
            ' before either object exists.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            If dbConnect IsNot Nothing Then
                If dbConnect.State <> ConnectionState.Closed Then dbConnect.Close()
                dbConnect.Dispose()
            End If

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Writes every results row to tblRegExMatchLog in RegExLibrary.mde in RegExLibraryFolder,
    ''' and throws when that file is missing.
    ''' </summary>
    Public Sub SaveRegExMatchLog()
        'Log details of every regex match in the log table in the confidential database

        Dim dbCmd As OleDb.OleDbCommand = Nothing
        Dim dbConnect As OleDb.OleDbConnection = Nothing
        Dim drMatches As DataRow
        Dim sWorkbook As String
        Dim sMatch As String
        Dim sMatchLong As String
        Dim sModule As String
        Dim sWorkbookName As String
        Dim sWorkbookPath As String
        Dim sPattern As String
        Dim sProcedure As String
        Dim sDatabaseFileName As String
        Dim sConfidentialDatabase As String
        Dim sConnString As String
        Dim sDatabasePath As String
        Dim sSQL As String
        Dim sReviewType As String

        Try

            'Get details for the Microsoft Access database:
            '  File path
            '  File name
            sDatabasePath = ApplicationState.RegExLibraryFolder
            ' The path is built from RegExLibraryFolder and RegExLibraryFileName, just as in
            ' ClearRegExMatchLog.
            sDatabaseFileName = ApplicationState.RegExLibraryFileName
            sConfidentialDatabase = sDatabasePath & "\" & sDatabaseFileName
            If File.Exists(sConfidentialDatabase) = False Then
                Throw New Exception("Missing control database: '" & sConfidentialDatabase & "'!")
            End If

            sConnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sConfidentialDatabase & ";"
            dbConnect = New OleDb.OleDbConnection(sConnString)
            dbConnect.Open()
            dbCmd = New OleDb.OleDbCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.Connection = dbConnect

            'Add each match found to the log
            For Each drMatches In ApplicationState.ResultsTable.Rows
                ' GetTrimmedValueOrDefault turns DBNull, Nothing and whitespace-only values into
                ' "" before they are trimmed.
                sPattern = Trim(CStr(GetTrimmedValueOrDefault(drMatches.Item("Pattern"), "")))
                ' The Trim after GetTrimmedValueOrDefault is needed because that function returns
                ' a non-blank string untrimmed.
                sMatch = Trim(CStr(GetTrimmedValueOrDefault(drMatches.Item("Match"), "")))
                sModule = Trim(CStr(GetTrimmedValueOrDefault(drMatches.Item("Module"), "")))
                sProcedure = Trim(CStr(GetTrimmedValueOrDefault(drMatches.Item("Procedure"), "")))
                'collapse runs of whitespace; long matches also go to the MatchLong field
                sMatch = Regex.Replace(sMatch, "\s{1,}", " ")
                ' Whitespace runs are collapsed first, so the length is measured on the collapsed
                ' text. Match keeps the first 255 characters and MatchLong the whole text. For
                ' example, 300 characters give 255 in Match and all 300 in MatchLong, while 255 or
                ' fewer leave MatchLong empty.
                If sMatch.Length > 255 Then
                    sMatchLong = sMatch
                    sMatch = sMatch.Substring(0, 255)
                Else
                    sMatchLong = ""
                End If

                ' The Workbook column is split into a directory, sent as [Path], and a file name,
                ' sent as [Workbook], only when the file exists at save time. Otherwise both are
                ' "N/A". Library and summary rows, whose Workbook is RegExLibraryPath, are split
                ' the same way.
                sWorkbookPath = drMatches.Item("Workbook").ToString
                If sWorkbookPath.Length > 0 Then
                    If File.Exists(sWorkbookPath) Then
                        sWorkbookName = Path.GetDirectoryName(sWorkbookPath)
                        sWorkbook = Path.GetFileName(sWorkbookPath)
                    Else
                        sWorkbookName = "N/A"
                        sWorkbook = "N/A"
                    End If
                Else
                    sWorkbookName = "N/A"
                    sWorkbook = "N/A"
                End If
                ' ReviewType goes to the table as is. It holds the lerr text of the row, such as
                ' "Cell Value Match" or "SummaryInfo".
                sReviewType = drMatches.Item("ReviewType").ToString
                sSQL = ""
                sSQL &= " INSERT INTO tblRegExMatchLog"
                sSQL &= " ([Path], [Workbook], [Module], [Procedure], [Pattern], [Match], [MatchLong], [ReviewType])"
                sSQL &= " VALUES(?,?,?,?,?,?,?,?)"
                dbCmd.CommandText = sSQL
                ' One command is reused for every row, so its parameters are cleared before the
                ' eight values of each INSERT are added.
                dbCmd.Parameters.Clear()
                ' Double quotes are removed from every logged value, so any " in a value is not
                ' stored.
                For Each sValue As String In {sWorkbookName, sWorkbook, sModule, sProcedure, sPattern, sMatch, sMatchLong, sReviewType}
                    ' The values are bound by position, so this array must keep the column order
                    ' of the INSERT list above.
                    dbCmd.Parameters.AddWithValue("?", sValue.Replace("""", ""))
                Next
                ' Each row is its own INSERT with no transaction. A failure part way leaves the
                ' earlier rows saved, and the exception is rethrown to the caller.
                dbCmd.ExecuteNonQuery()
            Next

        Catch oError As Exception
            Throw oError

        Finally

            ' Cleanup runs after success or failure, as in ClearRegExMatchLog.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            If dbConnect IsNot Nothing Then
                If dbConnect.State <> ConnectionState.Closed Then dbConnect.Close()
                dbConnect.Dispose()
            End If

        End Try

    End Sub


    'removes the reference to Excel whenever the variable loses scope
    Public Sub ReleaseComObject(ByVal oObject As Object)
        ' Errors are swallowed, so passing an object that is not a COM wrapper does nothing here.
        Try
            If oObject IsNot Nothing Then
                ' FinalReleaseComObject drops the wrapper's reference count to zero at once. Any
                ' other variable that still holds the same wrapper can no longer be used to call
                ' Excel.
                Marshal.FinalReleaseComObject(oObject)
            End If
        Catch
        Finally
            oObject = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Replaces ResultsTable with a new empty table, so earlier rows are dropped. LogEntryCount is
    ''' not reset here, so Record numbers continue from its current value.
    ''' </summary>
    Public Sub InitializeResultsTable()
        Try

            ' This must run before LoadRegExPatterns and any review, because they all add rows to
            ' this table.
            ApplicationState.ResultsTable = New DataTable

            'WRITE LOG COLS
            Dim colLog As DataColumn

            colLog = New DataColumn()
            colLog.ColumnName = "Record"
            colLog.DataType = Type.GetType("System.Int32")
            colLog.Unique = True
            colLog.AllowDBNull = False
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

            colLog = New DataColumn()
            ' Workbook and Module reject null like Record. That is why failure, library and
            ' summary rows pass text or empty strings there, while Procedure, Pattern, Match and
            ' ReviewType accept null.
            colLog.ColumnName = "Workbook"
            colLog.DataType = Type.GetType("System.String")
            colLog.Unique = False
            colLog.AllowDBNull = False
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

            colLog = New DataColumn()
            colLog.ColumnName = "Module"
            colLog.DataType = Type.GetType("System.String")
            colLog.Unique = False
            colLog.AllowDBNull = False
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

            colLog = New DataColumn()
            colLog.ColumnName = "Procedure"
            colLog.DataType = Type.GetType("System.String")
            colLog.Unique = False
            colLog.AllowDBNull = True
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

            colLog = New DataColumn()
            colLog.ColumnName = "Pattern"
            colLog.DataType = Type.GetType("System.String")
            colLog.Unique = False
            colLog.AllowDBNull = True
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

            colLog = New DataColumn()
            colLog.ColumnName = "Match"
            colLog.DataType = Type.GetType("System.String")
            colLog.Unique = False
            colLog.AllowDBNull = True
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

            colLog = New DataColumn()
            colLog.ColumnName = "ReviewType"
            colLog.DataType = Type.GetType("System.String")
            colLog.Unique = False
            colLog.AllowDBNull = True
            colLog.ReadOnly = False
            ApplicationState.ResultsTable.Columns.Add(colLog)

        Catch oError As Exception
            Throw oError
        End Try

    End Sub

    Public Function ReadDataReaderToTable(oReader As IDataReader) As DataTable

        Dim dtResults As DataTable
        Dim i As Integer
        Dim vSchemaTable As DataTable = oReader.GetSchemaTable
        dtResults = New DataTable
        Dim oSQLColumn As DataColumn
        Dim sColumnName As String
        Dim oSchemaRow As DataRow
        Dim vTableRow As DataRow

        For i = 0 To vSchemaTable.Rows.Count - 1
            oSchemaRow = vSchemaTable.Rows(i)
            sColumnName = CStr(oSchemaRow.Item("ColumnName"))
            ' Each schema row describes one result column by its ColumnName and .NET DataType. Two
            ' columns with the same name make Columns.Add throw a DuplicateNameException.
            oSQLColumn = New DataColumn(sColumnName, CType(oSchemaRow.Item("DataType"), System.Type))
            dtResults.Columns.Add(oSQLColumn)
        Next i

        ' Reads the reader to its end without closing it; ExecuteAccessQuery closes it afterwards.
        While oReader.Read()
            vTableRow = dtResults.NewRow
            For i = 0 To oReader.FieldCount - 1
                ' Values are copied by ordinal, so the table columns must be in the reader's field
                ' order, as the schema loop ensures. DBNull values are stored as DBNull, since new
                ' columns allow nulls by default.
                vTableRow(i) = oReader.GetValue(i)
            Next i
            dtResults.Rows.Add(vTableRow)
        End While

        Return dtResults

    End Function

#Region "Worksheet name match"
    ''' <summary>
    ''' Logs one row per worksheet whose tab name matches a pattern, using the first match in
    ''' PatternsTable order. Errors are rethrown, so unlike the other reviews a failure here ends
    ''' the workbook's processing in ProcessWorkbookFile.
    ''' </summary>
    Private Sub LogSheetNames(ByRef pWorkbook As Excel.Workbook)
        Dim bMatched As Boolean
        Dim drPattern As DataRow
        Dim sFoundMatchDescription As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        Dim sWorksheetCodeName As String
        Dim sUserWorksheetName As String
        Dim sWorkBookName As String
        Dim oWorksheet As Excel.Worksheet = Nothing

        Try
            sWorkBookName = pWorkbook.FullName
            lerr = "Sheet Name Match"
            sMatchedText = "<Sheet Name Match>"

            For Each oWorksheet In pWorkbook.Worksheets
                sUserWorksheetName = oWorksheet.Name
                sWorksheetCodeName = oWorksheet.CodeName
                sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                For Each drPattern In ApplicationState.PatternsTable.Rows
                    sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                    sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                    ' Only the tab name shown to users is tested.
                    bMatched = Regex.IsMatch(sUserWorksheetName, sRegExPattern, RegexOptions.IgnoreCase)
                    If bMatched Then
                        sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                        sFoundMatchDescription = sRegExDescription & "/" & sRegExPattern
                        ApplicationState.LogEntryCount += 1
                        ' The Module column gets the tab name, and Procedure and Match hold "N/A"
                        ' because a sheet-name match has no cell or text of its own.
                        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sUserWorksheetName, "N/A", sRegExDescription & ": " & sRegExPattern, "N/A", lerr)
                        ApplicationState.RegExMatchCount += 1
                        ' GoTo nxt skips the remaining patterns. The label is the last statement
                        ' in the sheet loop, so control goes on to the next worksheet.
                        GoTo nxt
                    End If
                Next
nxt:
            Next

        Catch oError As Exception
            Throw oError
        Finally
            ReleaseComObject(oWorksheet)
        End Try
    End Sub
#End Region

#Region "Utility functions"
    'converts a column index to its column letters
    Public Function ToColumnLabel(ByVal lColIndex As Integer) As String
        'take column index and return column letter.
        Dim lQuotient As Integer
        ' Builds the label from the right: the remainder picks the last letter, and the quotient
        ' is converted again by recursion for the letters before it. The index is expected to be 1
        ' or more.
        Dim lRemainder As Integer
        Dim iASCIIOffset As Integer
        Dim sFirstLetter As String
        Dim sSecondLetter As String

        'columns up to 26 take a single letter
        If lColIndex <= 26 Then
            iASCIIOffset = 64
            ' Code 64 comes just before "A", so 1 gives "A" and 26 gives "Z".
            sFirstLetter = CStr(Chr(iASCIIOffset + lColIndex))
            sSecondLetter = ""
        Else
            ' Taking the index modulo 26 works like base 26 with digits 1 to 26, where a remainder
            ' of 0 stands for "Z".
            lRemainder = lColIndex Mod 26
            If lRemainder = 0 Then
                ' An exact multiple of 26 ends in Z, so one is taken off the quotient. For
                ' example, 52 gives 2 - 1 = 1, which is "A", so the label is "AZ". 702 gives 26,
                ' which is "Z", so the label is "ZZ".
                lQuotient = CInt(Fix(lColIndex / 26) - 1)
                sFirstLetter = ToColumnLabel(lQuotient)
                sSecondLetter = "Z"
            Else
                ' For example, 28 gives quotient 1 ("A") and remainder 2 ("B"), so the label is
                ' "AB". 703 recurses on 27, which gives "AA", and remainder 1 adds "A", so the
                ' label is "AAA".
                lQuotient = CInt(Fix(lColIndex / 26))
                sFirstLetter = ToColumnLabel(lQuotient)
                sSecondLetter = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", lRemainder, 1)
            End If
        End If

        ToColumnLabel = sFirstLetter & sSecondLetter

    End Function
#End Region

#Region "log cell values"

    ''' <summary>
    ''' Reads each worksheet's used block, from A1 to its last row and last column, in one bulk
    ''' Value call and tests every non-empty cell against the patterns. Rows are logged at the first
    ''' matching pattern per cell, or only once per worksheet with OneCellMatchPerWorksheet.
    ''' </summary>
    Private Sub LogCellValues(ByRef pWorkbook As Excel.Workbook)
        'Iterates through every cell in the workbook; some of this stuff may not be shown
        Dim bMatched As Boolean
        Dim lReportTenthProgress As Integer
        Dim iCell_Col As Integer
        Dim lMaxCol As Integer
        Dim lMaxRow As Integer
        Dim iCell_Row As Integer
        Dim drPattern As DataRow
        Dim oRange As Excel.Range
        Dim oLastCell As Excel.Range
        Dim rngCells As Excel.Range
        Dim sFoundInCell As String
        Dim sCell_Value As String
        Dim sMatchedValue As String
        Dim sMatchedPattern As String
        Dim sRangeAddress As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        Dim sWorksheetName As String = ""
        rngCells = Nothing
        oLastCell = Nothing
        oRange = Nothing
        Dim sWorkBookName As String
        Dim vCellArray(,) As Object
        Dim oWorksheet As Excel.Worksheet = Nothing

        Try
            sWorkBookName = pWorkbook.FullName
            lerr = "Cell Value Match"
            sMatchedText = "<Cell Value Match>"
            sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)

            ' lReportTenthProgress sets how often the stop flag is checked: every 10 cells in
            ' one-match mode, otherwise every 100.
            If ApplicationState.OneCellMatchPerWorksheet Then
                lReportTenthProgress = 10
            Else
                lReportTenthProgress = 100
            End If

            For Each oWorksheet In pWorkbook.Worksheets
                sWorksheetName = oWorksheet.Name
                ' Searching backwards for any content, row by row, gives the last row holding a
                ' value. A sheet with no content returns Nothing and is skipped.
                oLastCell = oWorksheet.Cells.Find(What:="*", SearchOrder:=Excel.XlSearchOrder.xlByRows, SearchDirection:=Excel.XlSearchDirection.xlPrevious)

                If oLastCell Is Nothing Then
                    'no search results for data; skip this tab
                    Continue For
                End If
                lMaxRow = oLastCell.Row

                ' The same backwards search done column by column gives the last used column. That
                ' column can lie in a different row from the last used row.
                oLastCell = oWorksheet.Cells.Find(What:="*", SearchOrder:=Excel.XlSearchOrder.xlByColumns, SearchDirection:=Excel.XlSearchDirection.xlPrevious)
                If oLastCell Is Nothing Then
                    'no search results for data; skip this tab
                    Continue For
                End If
                lMaxCol = oLastCell.Column

                'skip empty spreadsheets
                If lMaxRow > 0 AndAlso lMaxCol > 0 Then
                    'handle problems with worksheets that have single cells
                    If lMaxRow = 1 AndAlso lMaxCol = 1 Then
                        ' The Value of a one-cell range is a single value, not a 2-D array, so the
                        ' cast below would fail. Widening to A1:B1 keeps the array form, and the
                        ' extra empty cell is skipped by the length test.
                        lMaxCol = 2
                    End If

                    ' For example, last row 5 and last column 3 give "A1:C5". Reading always
                    ' starts at A1, even when the data begins lower or further right.
                    sRangeAddress = "A1:" & ToColumnLabel(lMaxCol) & lMaxRow.ToString
                    rngCells = oWorksheet.Range(sRangeAddress)
                    ' The bulk read on the next line replaces this array. Range.Value returns an
                    ' array indexed from 1, and because the range starts at A1 those indexes equal
                    ' the worksheet row and column numbers.
                    ReDim vCellArray(lMaxRow, lMaxCol)
                    ' One bulk read of all values avoids a separate COM call for every cell.
                    vCellArray = CType(rngCells.Value, Object(,))
                    For iCell_Row = 1 To lMaxRow
                        For iCell_Col = 1 To lMaxCol
                            ' CellsVisited counts cells visited across all sheets. The stop flag is
                            ' only checked every lReportTenthProgress cells: every 10 with
                            ' OneCellMatchPerWorksheet, otherwise every 100.
                            ApplicationState.CellsVisited += 1
                            If ApplicationState.CellsVisited Mod lReportTenthProgress = 0 Then
                                ' A stop request ends the scan here: Exit Sub abandons the
                                ' remaining cells without a log row, while the Finally block still
                                ' releases the COM objects.
                                If ApplicationState.IsStopRequested Then
                                    'exit from the thread
                                    Exit Sub
                                End If
                            End If

                            ' Empty cells come back as Nothing and become "", which skips the
                            ' pattern tests.
                            If vCellArray(iCell_Row, iCell_Col) Is Nothing Then
                                sCell_Value = ""
                            Else
                                ' Non-text values are matched in their ToString form, so numbers
                                ' and dates follow the current culture's formatting.
                                sCell_Value = vCellArray(iCell_Row, iCell_Col).ToString
                            End If
                            If sCell_Value.Length > 0 Then
                                For Each drPattern In ApplicationState.PatternsTable.Rows
                                    sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                                    sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                                    bMatched = Regex.IsMatch(sCell_Value, sRegExPattern, RegexOptions.IgnoreCase)
                                    If bMatched Then
                                        ' The Range object is fetched only on a match, to report
                                        ' the cell's absolute address, such as $C$5.
                                        oRange = CType(oWorksheet.Cells(iCell_Row, iCell_Col), Excel.Range)
                                        sMatchedPattern = sRegExDescription & "/" & sRegExPattern
                                        sMatchedValue = sCell_Value.Trim
                                        sFoundInCell = oRange.Address
                                        ApplicationState.LogEntryCount += 1
                                        ' The Module column gets the sheet name, Procedure the
                                        ' cell address, and Match the trimmed cell text.
                                        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sWorksheetName, sFoundInCell, sRegExDescription & ": " & sRegExPattern, sMatchedValue, lerr)
                                        ApplicationState.RegExMatchCount += 1
                                        ' With OneCellMatchPerWorksheet off, Exit For leaves only the
                                        ' pattern loop and moves to the next cell, so there is at
                                        ' most one row per cell. With it on, GoTo ends the
                                        ' worksheet, so there is at most one row per worksheet.
                                        ' The summary labels this flag "Limit to One Match Per
                                        ' Worksheet".
                                        If ApplicationState.OneCellMatchPerWorksheet = False Then
                                            Exit For
                                        Else
                                            GoTo nxt
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                End If
' The label sits after the End If inside the worksheet loop, so GoTo nxt moves on to the next
' worksheet.
nxt:
            Next
            Return
        Catch oError As Exception
            ' A failure stops the remaining sheets of this workbook but not the later reviews. The
            ' row names the sheet that was being read, and the error is not added to any failure
            ' counter.
            lerr = "Match Cell Values Failed"
            ApplicationState.LogEntryCount += 1
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sWorksheetName, "<Failed!>", "<Failed!>", "<Failed!>", lerr)
            Return
        Finally
            ReleaseComObject(rngCells)
            ReleaseComObject(oLastCell)
            ReleaseComObject(oRange)
            ReleaseComObject(oWorksheet)
        End Try

    End Sub

#End Region

#Region "log pivot sources"

    ''' <summary>
    ''' Lists or matches each pivot table's SourceData. With SearchPivotSources, only the first
    ''' matching pattern per pivot logs a row.
    ''' </summary>
    Private Sub ReviewPivotSources(ByRef pWorkbook As Excel.Workbook)
        Dim bMatched As Boolean
        Dim drPattern As DataRow
        Dim oPivotTable As Excel.PivotTable
        Dim cCommands As ArrayList
        Dim sPivotName As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        cCommands = New ArrayList
        Dim sProvider As String
        Dim sSourceData As String
        Dim sQuerySQL As String
        Dim oWorksheet As Excel.Worksheet = Nothing
        oPivotTable = Nothing

        Try
            ' Walks every pivot table on every worksheet, so a sheet with no pivot tables adds
            ' nothing.
            For Each oWorksheet In pWorkbook.Worksheets
                ' The cast to PivotTables lets For Each walk the sheet's pivot tables.
                For Each oPivotTable In CType(oWorksheet.PivotTables, Excel.PivotTables)
                    sPivotName = oPivotTable.Name

                    ' SourceData comes back either as an array or as a single value. The array
                    ' elements are joined with a space after each one, so {"a", "b"} becomes "a b
                    ' ".
                    If IsArray(oPivotTable.SourceData) Then
                        'no connection string or queries
                        sSourceData = ""
                        ' Each element is assigned to a String, so an element that is not text is
                        ' converted first, and one that cannot be converted throws into the Catch
                        ' below.
                        For Each sProvider In CType(oPivotTable.SourceData, Array)
                            sSourceData = sSourceData & sProvider & " "
                        Next
                        'These regex searches account for formatting tabs and line breaks
                        sQuerySQL = Regex.Replace(sSourceData, "[\x0A\x0D]", " ")
                        sQuerySQL = Regex.Replace(sQuerySQL, "[\x09]", " ")
                        If ApplicationState.SearchPivotSources Then
                            For Each drPattern In ApplicationState.PatternsTable.Rows
                                sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                                sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                                bMatched = Regex.IsMatch(sQuerySQL, sRegExPattern, RegexOptions.IgnoreCase)
                                If bMatched Then
                                    lerr = "Pivot Source Match"
                                    sMatchedText = "<Pivot Source Match>"
                                    sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                                    ApplicationState.LogEntryCount += 1
                                    ' The row logs the bare pattern, and puts the cleaned source
                                    ' text in the Match column and the pivot name in Procedure.
                                    ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, sPivotName, sRegExPattern, sQuerySQL, lerr)
                                    ApplicationState.RegExMatchCount += 1
                                    GoTo nxt
                                End If
                            Next
nxt:
                        Else
                            lerr = "Pivot Source List"
                            sMatchedText = "<Pivot Source List>"
                            sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                            ApplicationState.LogEntryCount += 1
                            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, sPivotName, "<List All>", sQuerySQL, lerr)
                        End If
                    Else
                        'may have a connection string (as well as SQL...)
                        sProvider = oPivotTable.SourceData.ToString
                        'These regex searches account for formatting tabs and line breaks
                        sQuerySQL = Regex.Replace(sProvider, "[\x0A\x0D]", " ")
                        sQuerySQL = Regex.Replace(sQuerySQL, "[\x09]", " ")
                        cCommands.Add(sQuerySQL)
                        If ApplicationState.SearchPivotSources Then
                            For Each drPattern In ApplicationState.PatternsTable.Rows
                                sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                                sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                                bMatched = Regex.IsMatch(sQuerySQL, sRegExPattern, RegexOptions.IgnoreCase)
                                If bMatched Then
                                    lerr = "Pivot Source Match"
                                    sMatchedText = "<Pivot Source Match>"
                                    sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                                    ApplicationState.LogEntryCount += 1
                                    ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, sPivotName, sRegExPattern, sQuerySQL, lerr)
                                    ApplicationState.RegExMatchCount += 1
                                    GoTo nxn
                                End If
                            Next
nxn:
                        Else
                            lerr = "Pivot Source List"
                            sMatchedText = "<Pivot Source List>"
                            sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                            ApplicationState.LogEntryCount += 1
                            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, sPivotName, "<List All>", sQuerySQL, lerr)
                        End If
                    End If
                Next
            Next
            Return
        Catch oError As Exception
            ApplicationState.WorksheetQueryFailures += 1
            lerr = "Pivot Source Access Failed"
            ApplicationState.LogEntryCount += 1
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, oWorksheet.Name, "<Failed!>", "<Failed!>", oError.Message, lerr)
            Return
        Finally
            ' Releases only the last pivot table and worksheet references; the rest are left to
            ' the garbage collection passes in ProcessWorkbookFile.
            ReleaseComObject(oPivotTable)
            ReleaseComObject(oWorksheet)
        End Try

    End Sub

#End Region

#Region "Write SummaryInfo"
    ''' <summary>
    ''' Appends three SummaryInfo rows: the run totals, the option settings, and
    ''' ApplicationState.ErrorDetails. The texts hold the literal marker "&lt;vbCrLf&gt;" between
    ''' entries instead of real line breaks.
    ''' </summary>
    Public Sub LogSummaryInfo()

        Dim aOptions() As String
        Dim sOptions As String = Nothing
        Dim sSkip As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        Dim sSourceData As String = Nothing

        lerr = "SummaryInfo"
        sMatchedText = "<SummaryInfo>"
        sSkip = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
        'Logging workbook search criteria and notable messages for later review

        sSourceData = String.Format("Root Folder/File: {0}<vbCrLf>" & _
            "Workbook(s) Reviewed: {1}<vbCrLf>" & _
            "Elapsed Time (secs): {2}<vbCrLf>" & _
            "Log Entry Count: {3}<vbCrLf>" & _
            "RegEx Matches: {4}<vbCrLf>" & _
            "<vbCrLf>" & _
            "Failure(s):<vbCrLf>" & _
            "VBA Locked Failure: {5}<vbCrLf>" & _
            "Workbook Locked Failure: {6}<vbCrLf>" & _
            "Open Failure: {7}<vbCrLf>" & _
            "Worksheet Query Failure: {8}", ApplicationState.RootFolderOrFile, ApplicationState.WorkbooksReviewed.ToString, ApplicationState.ElapsedSeconds.ToString, ApplicationState.LogEntryCount.ToString, ApplicationState.RegExMatchCount.ToString, ApplicationState.VbaLockedFailures.ToString, ApplicationState.WorkbookLockedFailures.ToString, ApplicationState.OpenFailures.ToString, ApplicationState.WorksheetQueryFailures.ToString)
        ' The count in the text is read before these three rows are added. For example, with 40
        ' rows already logged, the text says 40 and the summary rows get Records 41, 42 and 43.
        ApplicationState.LogEntryCount += 1
        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, ApplicationState.RegExLibraryPath, "SummaryInfo", "", "", sSourceData, lerr)

        'Logging user settings for later review
        ReDim aOptions(16)
        ' ReDim aOptions(16) makes 17 slots, indexes 0 to 16, one for each placeholder {0} to {16}
        ' below.
        If ApplicationState.UseAdHocPattern Then
            aOptions(0) = "User RegEx Pattern"
        Else
            aOptions(0) = "RegEx Library"
        End If
        aOptions(1) = ApplicationState.ListRegExLibrary.ToString
        aOptions(2) = ApplicationState.ListSheetQueries.ToString
        aOptions(3) = ApplicationState.ListWorkbookLinks.ToString
        aOptions(4) = ApplicationState.ListPivotSources.ToString
        aOptions(5) = ApplicationState.ListVbaReferences.ToString
        aOptions(6) = ApplicationState.SearchVbaCode.ToString
        aOptions(7) = ApplicationState.SearchSheetQueries.ToString
        aOptions(8) = ApplicationState.SearchWorkbookLinks.ToString
        aOptions(9) = ApplicationState.SearchPivotSources.ToString
        aOptions(10) = ApplicationState.SearchVbaReferences.ToString
        aOptions(11) = ApplicationState.SearchVbaComments.ToString
        aOptions(12) = ApplicationState.SearchSheetNames.ToString
        aOptions(13) = ApplicationState.SearchCellContents.ToString
        aOptions(14) = ApplicationState.OneCellMatchPerWorksheet.ToString
        aOptions(15) = ApplicationState.SkipClassModules.ToString
        aOptions(16) = ApplicationState.ClearLogBeforeRun.ToString
        ' Flags are written with Boolean.ToString, which gives "True" or "False".
        sOptions = String.Format("RegEx Pattern Source: {0}<vbCrLf>List RegEx Library: {1}<vbCrLf>List Sheet Queries: {2}<vbCrLf>List Workbook Links: {3}<vbCrLf>List Pivot Sourcedata: {4}<vbCrLf>List VBA References: {5}<vbCrLf>Search VBA Code: {6}<vbCrLf>Search Sheet Queries: {7}<vbCrLf>Search Workbook Links: {8}<vbCrLf>Search Pivot Sourcedata: {9}<vbCrLf>Search VBA References: {10}<vbCrLf>Search VBA Comments: {11}<vbCrLf>Search Sheet Names: {12}<vbCrLf>Search Cell Contents: {13}<vbCrLf>Limit to One Match Per Worksheet: {14}<vbCrLf>Skip Class Modules: {15}<vbCrLf>Clear Log Before Run: {16}",
                             aOptions(0), aOptions(1), aOptions(2), aOptions(3), aOptions(4), aOptions(5), aOptions(6), aOptions(7), aOptions(8), aOptions(9), aOptions(10), aOptions(11), aOptions(12), aOptions(13), aOptions(14), aOptions(15), aOptions(16))

        ApplicationState.LogEntryCount += 1
        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, ApplicationState.RegExLibraryPath, "SummaryInfo", "", "", sOptions, lerr)

        'Logging search skip criteria for later review
        ApplicationState.LogEntryCount += 1
        ' ErrorDetails is written as it stands. ResultsTable accepts a null Match value.
        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, ApplicationState.RegExLibraryPath, "SummaryInfo", "", "", ApplicationState.ErrorDetails, lerr)

    End Sub

#End Region

#Region "Formula Matching"

    ''' <summary>
    ''' Tests the formula text of formula cells on every worksheet, not their results. It logs the
    ''' first matching pattern per cell, or only one row per worksheet with
    ''' OneFormulaMatchPerWorksheet.
    ''' </summary>
    Private Sub LogCellFormulas(ByRef pWorkbook As Excel.Workbook)
        'Iterates through every formula cell in the workbook
        Dim bMatched As Boolean
        Dim lReportTenthProgress As Integer
        Dim drPattern As DataRow
        Dim oCell As Excel.Range
        Dim rngFormulas As Excel.Range
        Dim sFoundInCell As String
        Dim sFormula As String
        Dim sMatchedValue As String
        Dim sMatchedPattern As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        Dim sWorksheetName As String = ""
        Dim sWorkBookName As String
        Dim oWorksheet As Excel.Worksheet = Nothing
        rngFormulas = Nothing
        oCell = Nothing

        Try
            sWorkBookName = pWorkbook.FullName
            lerr = "Cell Formula Match"
            sMatchedText = "<Cell Formula Match>"
            sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)

            ' Sets how often the stop flag is checked: every 10 formula cells in one-match mode,
            ' otherwise every 100.
            If ApplicationState.OneFormulaMatchPerWorksheet Then
                lReportTenthProgress = 10
            Else
                lReportTenthProgress = 100
            End If

            For Each oWorksheet In pWorkbook.Worksheets
                sWorksheetName = oWorksheet.Name
                ' The reset keeps the previous sheet's formula range from being scanned again when
                ' SpecialCells fails on this sheet.
                rngFormulas = Nothing
                Try
                    ' SpecialCells throws when a sheet has no formula cells. The empty Catch
                    ' treats that as nothing to scan, and the sheet is skipped.
                    rngFormulas = oWorksheet.Cells.SpecialCells(Excel.XlCellType.xlCellTypeFormulas)
                Catch oSpecialCellsError As Exception
                    'no formulas on this worksheet
                End Try
                If rngFormulas IsNot Nothing Then
                    ' For Each over the range visits every cell of every area when the formula
                    ' cells are not contiguous.
                    For Each oCell In rngFormulas
                        ApplicationState.CellsVisited += 1
                        ' Checks the stop flag every 10 cells with OneFormulaMatchPerWorksheet, otherwise
                        ' every 100.
                        If ApplicationState.CellsVisited Mod lReportTenthProgress = 0 AndAlso ApplicationState.IsStopRequested Then
                            'exit from the thread
                            Exit Sub
                        End If
                        ' HasFormula comes back as an Object through interop, so CBool is needed
                        ' to test it.
                        If CBool(oCell.HasFormula) Then
                            ' Formula returns the text as entered in A1 style, such as
                            ' "=SUM(A1:A3)", so patterns match function names and references
                            ' rather than computed values.
                            sFormula = oCell.Formula.ToString
                            For Each drPattern In ApplicationState.PatternsTable.Rows
                                sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                                sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                                bMatched = Regex.IsMatch(sFormula, sRegExPattern, RegexOptions.IgnoreCase)
                                If bMatched Then
                                    sMatchedPattern = sRegExDescription & "/" & sRegExPattern
                                    sMatchedValue = sFormula.Trim
                                    sFoundInCell = oCell.Address
                                    ApplicationState.LogEntryCount += 1
                                    ' The Module column gets the sheet name, Procedure the cell
                                    ' address, and Match the trimmed formula.
                                    ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sWorksheetName, sFoundInCell, sRegExDescription & ": " & sRegExPattern, sMatchedValue, lerr)
                                    ApplicationState.RegExMatchCount += 1
                                    ' OneFormulaMatchPerWorksheet off leaves only the pattern loop and goes
                                    ' on to the next formula cell. With it on, GoTo nxt ends the
                                    ' worksheet after its first match.
                                    If ApplicationState.OneFormulaMatchPerWorksheet = False Then
                                        Exit For
                                    Else
                                        GoTo nxt
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
' The label ends the worksheet loop body, so GoTo nxt moves on to the next worksheet after the
' first match.
nxt:
            Next
            Return
        Catch oError As Exception
            ' A failure stops the remaining sheets of this workbook but not the VBA review that
            ' follows. The row names the sheet that was being read.
            lerr = "Match Cell Formulas Failed"
            ApplicationState.LogEntryCount += 1
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, sWorksheetName, "<Failed!>", "<Failed!>", "<Failed!>", lerr)
            Return
        Finally
            ReleaseComObject(oCell)
            ReleaseComObject(rngFormulas)
            ReleaseComObject(oWorksheet)
        End Try

    End Sub

#End Region

#Region "Link Matching"

    ''' <summary>
    ''' Only Excel-type links are read. With SearchWorkbookLinks, only the first matching pattern per
    ''' link logs a row; otherwise each link is listed.
    ''' </summary>
    Private Sub ReviewWorkbookLinks(ByRef pWorkbook As Excel.Workbook)
        'Logs link data from menu Data->Edit Links
        Dim bMatched As Boolean
        Dim iCounter As Integer
        Dim drPattern As DataRow
        Dim oLinks As Object
        Dim aLinks As Array
        Dim sLink As String
        Dim sRegExDescription As String
        Dim sRegExPattern As String
        Dim sLastTextLine As String = Nothing
        Dim sMatchedText As String
        Dim lerr As String = Nothing
        Dim oWorksheet As Excel.Worksheet = Nothing

        Try
            ' LinkSources returns an array of link names numbered from 1, or an empty value when
            ' the workbook has none. That empty value converts to Nothing here, and the loop is
            ' skipped.
            oLinks = pWorkbook.LinkSources(Type:=Excel.XlLinkType.xlLinkTypeExcelLinks)
            aLinks = CType(oLinks, Array)
            If aLinks IsNot Nothing Then
                ' The loop starts at 1 because the LinkSources array is numbered from 1.
                For iCounter = 1 To UBound(aLinks, 1)
                    sLink = CStr(aLinks(iCounter))
                    If ApplicationState.SearchWorkbookLinks Then
                        For Each drPattern In ApplicationState.PatternsTable.Rows
                            sRegExPattern = CStr(drPattern.Item("RegExPattern"))
                            sRegExDescription = CStr(drPattern.Item("RegExDescription"))
                            bMatched = Regex.IsMatch(sLink, sRegExPattern, RegexOptions.IgnoreCase)
                            If bMatched Then
                                lerr = "Link Match"
                                sMatchedText = "<Link Match>"
                                sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                                ApplicationState.LogEntryCount += 1
                                ' Links belong to the workbook as a whole, so Module and Procedure
                                ' hold "N/A" and Match holds the link's full name.
                                ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, "N/A", "N/A", sRegExPattern, sLink, lerr)
                                ApplicationState.RegExMatchCount += 1
                                ' GoTo nxt skips the remaining patterns. The label closes the
                                ' search branch, so the loop goes on with the next link.
                                GoTo nxt
                            End If
                        Next
nxt:
                    Else
                        lerr = "Link List"
                        sMatchedText = "<Link List>"
                        sLastTextLine = String.Format("'{0}{1}{2}", "<???>", sMatchedText, Nothing)
                        ApplicationState.LogEntryCount += 1
                        ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, "N/A", "N/A", "<List All>", sLink, lerr)
                    End If
                Next
            End If
            Return
        Catch oError As Exception
            ' Link failures add to WorksheetQueryFailures, the same counter used by query and
            ' pivot failures. The message goes to the Match column.
            ApplicationState.WorksheetQueryFailures += 1
            lerr = "Link Access Failed"
            ApplicationState.LogEntryCount += 1
            ApplicationState.ResultsTable.Rows.Add(ApplicationState.LogEntryCount, pWorkbook.FullName, "N/A", "<Failed!>", "<Failed!>", oError.Message, lerr)
            Return
        Finally
            ReleaseComObject(oWorksheet)
        End Try
    End Sub

#End Region

#Region "Standard Routines and Code Snippets"
    ''' <summary>
    ''' Returns [default] for a blank string, DBNull or Nothing; any other value is returned
    ''' unchanged. A non-blank string is not trimmed, so "  abc " stays "  abc ", and callers trim
    ''' it themselves.
    ''' </summary>
    Public Function GetTrimmedValueOrDefault(ByVal Input As Object, Optional ByVal [default] As Object = "") As Object
        'OBJECTIVE: Returns a default value if the object contains spaces or NULL
        '   If object contains value, then return that value
        '*********************************************************************************

        'DEFINE VARIABLES
        Dim strObject As String

        Try
            'ASSIGN VALUES
            strObject = Input.GetType.ToString

            'IF OBJECT IS STRING
            If Input.GetType.ToString() = "System.String" Then
                'IF STRING CONTAINS ONLY SPACES OR EMPTY THEN USE DEFAULT VALUE
                strObject = CStr(Input).Trim

                ' The trimmed copy is used only for the length test. A string of only spaces has
                ' length 0 after trimming and gets the default.
                If strObject.Length = 0 Then
                    Return [default]
                Else
                    'ELSE RETURN THE ORIGINAL VALUE
                    Return Input
                End If

                'ELSE IF OBJECT IS NULL THEN USE DEFAULT VALUE
            ElseIf IsDBNull(Input) = True Then
                'IF OBJECT HAS NO VALUE THEN USE DEFAULT VALUE
                Return ([default])

            ElseIf Input Is Nothing Then
                Return ([default])

                'ELSE RETURN ORIGINAL VALUE
            Else
                Return Input
            End If

        Catch NullReferenceExcept As NullReferenceException
            ' A Nothing input makes the first GetType call throw NullReferenceException, and this
            ' Catch turns that into the default.
            Return [default]

        Catch unknownErr As Exception
            Throw unknownErr

        End Try

    End Function

#End Region

#Region "Uses the service..."
    ''' <summary>
    ''' Runs only when RegExLibraryExists is set. It reads the runtime executable path from a text
    ''' file in ApplicationFolder and opens the database at RegExLibraryPath in runtime mode.
    ''' </summary>
    Public Sub RunAccessRuntimeFromConfig()

        ' The executable path comes from a tag in a text file named by RuntimeLocationFileName.
        ' Failures are reported in message boxes rather than thrown, and when RegExLibraryExists
        ' is not set only RegExLibraryMissingMessage is shown.
        Dim i32ExitCode As Integer
        Dim objReader As IO.StreamReader
        Dim mMatch As Match
        Dim oStart As Process
        Dim oUtil As New clsLibraryEFT.Utilities
        Dim sAccessRuntimeLauncher As String
        Dim sSys32AppendPath As String
        Dim sAccessExePath As String = Nothing
        i32ExitCode = -1
        Dim sExeArgs As String
        Dim sContents As String
        Dim sExeUtil As String
        Dim sPattern As String
        Dim sAccessLoginPath As String = Nothing
        Dim sSys32AppendExe As String = Nothing
        Dim sSysMsg As String

        If ApplicationState.RegExLibraryExists Then

            sAccessRuntimeLauncher = ApplicationState.RuntimeLocationFileName

            sSys32AppendPath = ApplicationState.ApplicationFolder & "\" & sAccessRuntimeLauncher
            ' An empty file name or a missing file shows a warning and returns without launching
            ' anything.
            If Not sAccessRuntimeLauncher.Length > 0 OrElse Not File.Exists(sSys32AppendPath) Then
                'or file doesn't exist
                sSysMsg = "Access Runtime Support Component Missing!"
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            End If

            ' The whole file is read into memory so the tag can be found anywhere in it.
            objReader = New IO.StreamReader(sSys32AppendPath)
            sContents = objReader.ReadToEnd
            objReader.Close()
            ' The group captures everything after the colon up to the last ">" on the same line,
            ' because ".*" is greedy and "." stops at a line feed. Only the first tagged line is
            ' used.
            sPattern = "<SAGEKEYEXE:(.*)>"
            mMatch = Regex.Match(sContents, sPattern)
            If mMatch.Success Then
                sAccessExePath = mMatch.Groups(1).Value
            End If

            ' When no tag was found, sAccessExePath is still Nothing, and File.Exists(Nothing)
            ' returns False, so the same warning appears with an empty path.
            If Not File.Exists(sAccessExePath) Then
                'or file doesn't exist
                sSysMsg = "Access Runtime Support Component Missing! " & sAccessExePath
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            End If

            sExeUtil = sAccessExePath.Trim
            ' Chr(34) wraps the database path in double quotes, so a path with spaces stays a
            ' single argument.
            sExeArgs = "/runtime " & Chr(34) & ApplicationState.RegExLibraryPath & Chr(34)
            oStart = New Process
            oStart.StartInfo.FileName = sExeUtil
            oStart.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            oStart.StartInfo.Arguments = sExeArgs
            Try
                oStart.Start()
                ' WaitForExit blocks the calling thread until the launched program closes, so this
                ' method returns only after the user leaves the database.
                oStart.WaitForExit()
                If oStart.HasExited Then i32ExitCode = oStart.ExitCode
                ' Only exit code 0 counts as success, and any other code shows the file name and
                ' arguments that were used.
                Select Case i32ExitCode
                    Case 0
                        'good state
                    Case Else
                        sSysMsg = "Problem starting process!" & vbCrLf & _
                            "oProcess.StartInfo.FileName : " & oStart.StartInfo.FileName & vbCrLf & _
                            "oProcess.StartInfo.Arguments : " & oStart.StartInfo.Arguments
                        oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")
                End Select
            Catch oErr As Exception
                sSysMsg = "Problem starting process!" & vbCrLf & _
                    "oProcess.StartInfo.FileName : " & oStart.StartInfo.FileName & vbCrLf & _
                    "oProcess.StartInfo.Arguments : " & oStart.StartInfo.Arguments
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")
            End Try

        Else
            sSysMsg = ApplicationState.RegExLibraryMissingMessage
            oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Information, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, False, "")
        End If

    End Sub

    ''' <summary>
    ''' Runs only when RegExLibraryExists is set. It launches the fixed runtime executable with a
    ''' named profile and the install folder's workgroup file, then waits for it to exit.
    ''' </summary>
    Public Sub LaunchRuntimeWithProfile()

        'hardcoded bits:
        'Access Runtime is installed to C:\Program Files\Common Files\Sagekey Software\StartAccess3_2007.exe
        'run via the default workgroup System.mdw

        Dim i32ExitCode As Integer
        Dim oVBFS_FileSystemInfo As System.IO.FileInfo
        Dim oSageProcess As Process
        Dim oUtil As New clsLibraryEFT.Utilities
        Dim reg As RegistryKey
        Dim sMissingMessage As String
        Dim sExeArgs As String
        Dim sSageKeyInstallPath As String
        Dim sRegExLicenseTarget As String
        Dim sRegExLicenseSource As String
        Dim sExeUtil As String
        Dim sAppProfile As String
        Dim sProfileCMD As String
        Dim sDefaultAccessExePath As String = Nothing
        i32ExitCode = -1
        sAppProfile = Nothing
        sProfileCMD = Nothing
        sMissingMessage = "Access Runtime {0} Missing!" & System.Environment.NewLine & "{1}"
        Dim sWorkbookDirectory As String
        Dim sSysMsg As String

        ' LaunchRuntimeWithProfile uses a fixed executable path and reads the install folder from
        ' a fixed HKLM key. It copies the license file next to the database, then starts the
        ' runtime with a profile and workgroup file from that folder and waits for it to close.
        If ApplicationState.RegExLibraryExists Then

            'location of Access Runtime:
            sDefaultAccessExePath = "C:\Program Files\Common Files\Sagekey Software\StartAccess3_2007.exe"

            'confirm the Access Runtime components exists
            If Not File.Exists(sDefaultAccessExePath) Then
                sSysMsg = String.Format(sMissingMessage, "File", sDefaultAccessExePath)
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            End If

            'Access Runtime application Key
            reg = Registry.LocalMachine
            ' The install folder comes from InstallDir under a fixed HKLM key. A missing key or
            ' value stops the method with a warning naming that key.
            reg = reg.OpenSubKey("Software\Database Design\EFTAccessRuntimeWSE\Run-Time Options", False)
            If reg Is Nothing OrElse reg.GetValue("InstallDir") Is Nothing Then
                'no key value; not an Access Runtime install
                sSysMsg = String.Format(sMissingMessage, "Registry Key", "Software\Database Design\EFTAccessRuntimeWSE\Run-Time Options\InstallDir")
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            Else
                sSageKeyInstallPath = CStr(reg.GetValue("InstallDir"))
                ' The trailing backslash is removed so the joins below add exactly one separator;
                ' an install path ending in "\" loses that last backslash.
                If Right(sSageKeyInstallPath, 1) = "\" Then
                    sSageKeyInstallPath = sSageKeyInstallPath.Substring(0, sSageKeyInstallPath.Length - 1)
                End If
            End If
            ' The license file is expected in the install folder, and a missing file stops the
            ' method with a warning naming it.
            sRegExLicenseSource = sSageKeyInstallPath & "\" & "RegExLibrary.lic"
            If Not System.IO.File.Exists(sRegExLicenseSource) Then
                'or file doesn't exist
                sSysMsg = String.Format(sMissingMessage, "File", sRegExLicenseSource)
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, False, "")
                Exit Sub
            End If

            'copy the license to the directory of the database file
            oVBFS_FileSystemInfo = My.Computer.FileSystem.GetFileInfo(ApplicationState.RegExLibraryPath)
            sWorkbookDirectory = oVBFS_FileSystemInfo.DirectoryName
            sRegExLicenseTarget = sWorkbookDirectory & "\" & "RegExLibrary.lic"
            ' The license is copied into the database's folder only when no file of that name is
            ' there yet, so an existing copy is left untouched.
            If Not System.IO.File.Exists(sRegExLicenseTarget) Then
                System.IO.File.Copy(sRegExLicenseSource, sRegExLicenseTarget)
            End If

            'Create the parameters needed by the program
            'Both /wrkgrp and /U options can accept either UNC or mapped-drive notation for the network location
            sExeArgs = "/runtime /profile '{0}' /wrkgrp '{1}\System.mdw' '{2}'"
            ' The profile name, workgroup file and database path fill the three placeholders, each
            ' still wrapped in single quotes at this point.
            sExeArgs = String.Format(sExeArgs, "EFTAccessRuntimeWSE", sSageKeyInstallPath, ApplicationState.RegExLibraryPath)
            ' The single quotes are replaced by double quotes, so the final arguments are /runtime
            ' /profile "name" /wrkgrp "install folder\System.mdw" "database path", and paths with
            ' spaces stay whole.
            sExeArgs = sExeArgs.Replace("'"c, """"c)

            'Close the key when we are done with it
            reg.Close()

            sExeUtil = sDefaultAccessExePath.Trim
            oSageProcess = New Process
            oSageProcess.StartInfo.FileName = sExeUtil
            oSageProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            oSageProcess.StartInfo.Arguments = sExeArgs
            Try
                oSageProcess.Start()
                ' The call blocks until the runtime closes, and then the exit code is read; as in
                ' RunAccessRuntimeFromConfig, only code 0 passes without a message.
                oSageProcess.WaitForExit()

                If oSageProcess.HasExited Then i32ExitCode = oSageProcess.ExitCode
                Select Case i32ExitCode
                    Case 0
                        'good state
                    Case Else
                        sSysMsg = "Problem starting process!" & vbCrLf & _
                            "oProcess.StartInfo.FileName : " & oSageProcess.StartInfo.FileName & vbCrLf & _
                            "oProcess.StartInfo.Arguments : " & oSageProcess.StartInfo.Arguments
                        oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")
                End Select
            Catch oErr As Exception
                sSysMsg = "Problem starting process!" & vbCrLf & _
                    "oProcess.StartInfo.FileName : " & oSageProcess.StartInfo.FileName & vbCrLf & _
                    "oProcess.StartInfo.Arguments : " & oSageProcess.StartInfo.Arguments
                oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Error, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, False, "")
            End Try
        Else
            sSysMsg = ApplicationState.RegExLibraryMissingMessage
            oUtil.SystemMessage(sSysMsg, clsLibraryEFT.Utilities.MsgTitle.Information, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, False, "")
        End If

    End Sub

#End Region

End Module
