Imports OfficeOpenXml
Imports WorkbookSearchEngine

''' <summary>
''' xUnit makes a new instance for each test, so each test builds its workbooks in its own folder.
''' </summary>
Public Class ReviewTests
    Private ReadOnly _folder As String = NewFolder()

    ''' <summary>
    ''' Summary holds two password texts, the number 0.5 and two SUM formulas. Sumatra shares the
    ''' "Sum" start, and Empty has no cells.
    ''' </summary>
    Private Function CellsWorkbook() As String
        Return MakeWorkbook(Path.Combine(_folder, "cells.xlsx"),
            Sub(p)
                Dim oSheet As ExcelWorksheet = p.Workbook.Worksheets.Add("Summary")
                oSheet.Cells("A1").Value = "password = abc"
                oSheet.Cells("B2").Value = "my password=x"
                oSheet.Cells("C3").Value = 0.5
                oSheet.Cells("A4").Formula = "SUM(C3:C3)"
                oSheet.Cells("B4").Formula = "SUM(C3,C3)"
                p.Workbook.Worksheets.Add("Sumatra").Cells("A1").Value = "password=1"
                p.Workbook.Worksheets.Add("Empty")
            End Sub)
    End Function

    ''' <summary>
    ''' Module1 holds a code line and a comment line naming providers, and Class1 holds a code line.
    ''' TestLib's reference points at this test assembly, which exists, and GoneLib's at a file
    ''' expected not to.
    ''' </summary>
    Private Function VbaWorkbook(Optional ByVal sPassword As String = Nothing) As String
        Return MakeWorkbook(Path.Combine(_folder, "code.xlsm"),
            Sub(p)
                p.Workbook.Worksheets.Add("Sheet1")
                p.Workbook.CreateVBAProject()
                p.Workbook.VbaProject.Modules.AddModule("Module1").Code =
                    "Option Explicit" & vbCrLf & "Sub Connect()" & vbCrLf & "    cn.Open ""Provider=SQLOLEDB""" & vbCrLf &
                    "    ' Provider=Jet in a comment" & vbCrLf & "End Sub" & vbCrLf
                p.Workbook.VbaProject.Modules.AddClass("Class1", False).Code = "Function Conn()" & vbCrLf & "    Conn = ""Provider=MSDASQL""" & vbCrLf & "End Function" & vbCrLf
                p.Workbook.VbaProject.References.Add(New VBA.ExcelVbaReference With {.Name = "TestLib",
                    .Libid = "*\G{00000000-0000-0000-0000-000000000001}#1.0#0#" & GetType(ReviewTests).Assembly.Location & "#Test Library"})
                p.Workbook.VbaProject.References.Add(New VBA.ExcelVbaReference With {.Name = "GoneLib",
                    .Libid = "*\G{00000000-0000-0000-0000-000000000002}#1.0#0#C:\Windows\gone.tlb#Gone Library"})
                ' A password, when given, locks the VBA project.
                If sPassword IsNot Nothing Then p.Workbook.VbaProject.Protection.SetPassword(sPassword)
            End Sub)
    End Function

    <Fact>
    Public Sub LinksAreListedThenMatched()
        Dim sBook As String = MakeLinkedQueryWorkbook(Path.Combine(_folder, "linked.xlsx"))
        ResetState("budget")
        ApplicationState.ListWorkbookLinks = True
        ' Listing ignores the pattern: the pattern column reads "<List All>" and sheet and
        ' procedure are N/A.
        Assert.Equal({sBook & "|N/A|N/A|<List All>|C:\Reports\Budget.xlsx|Link List"}, Review(sBook))
        ' Only "budget" matches the link, and the link gives one row.
        ResetState("nothing", "budget")
        ApplicationState.SearchWorkbookLinks = True
        Assert.Equal({sBook & "|N/A|N/A|budget|C:\Reports\Budget.xlsx|Link Match"}, Review(sBook))
        Assert.Equal(1, ApplicationState.RegExMatchCount)
        ' Review returns every row since the last ResetState, so the earlier link row is skipped.
        ' The cells workbook, having no links, must add none.
        Assert.Empty(Review(CellsWorkbook()).Skip(1))
    End Sub

    <Fact>
    Public Sub SheetQueriesAreListedThenMatched()
        Dim sBook As String = MakeLinkedQueryWorkbook(Path.Combine(_folder, "query.xlsx"))
        Const sSource As String = "DSN=Sales; UID=report; SELECT * FROM Orders WHERE Region = 'West'"
        ResetState()
        ApplicationState.ListSheetQueries = True
        ' The whole query text is reported, SQL included.
        Assert.Equal({sBook & "|Data|Orders_Query|<List All>|" & sSource & "|Wks Query List"}, Review(sBook))
        ResetState("region\s*=", "orders")
        ApplicationState.SearchSheetQueries = True
        ' The source also contains "Orders", yet only the first matching pattern gives a row.
        Assert.Equal({sBook & "|Data|Orders_Query|region\s*=|" & sSource & "|Wks Query Match"}, Review(sBook))
    End Sub

    <Fact>
    Public Sub PivotSourcesAreListedThenMatched()
        Dim sBook As String = MakeWorkbook(Path.Combine(_folder, "pivot.xlsx"),
            Sub(p)
                Dim oData As ExcelWorksheet = p.Workbook.Worksheets.Add("Data")
                oData.Cells("A1").LoadFromArrays({New Object() {"Region", "Sales"}, New Object() {"West", 5}, New Object() {"East", 7}})
                p.Workbook.Worksheets.Add("Report").PivotTables.Add(p.Workbook.Worksheets("Report").Cells("A1"), oData.Cells("A1:B3"), "SalesPivot")
            End Sub)
        ResetState()
        ApplicationState.ListPivotSources = True
        ' The pivot source is given with its sheet name, in R1C1 form.
        Assert.Equal({sBook & "|Report|SalesPivot|<List All>|Data!R1C1:R3C2|Pivot Source List"}, Review(sBook))
        ResetState("^Data!")
        ApplicationState.SearchPivotSources = True
        Assert.Equal({sBook & "|Report|SalesPivot|^Data!|Data!R1C1:R3C2|Pivot Source Match"}, Review(sBook))
    End Sub

    <Fact>
    Public Sub VbaReferencesAreListedThenMatched()
        Dim sBook As String = VbaWorkbook()
        ResetState()
        ApplicationState.ListVbaReferences = True
        Dim oRows As List(Of String) = Review(sBook)
        ' References come in project order. The one whose file is missing is described as
        ' "<Broken!>" and has an empty match column.
        Assert.Equal({sBook & "|TestLib|Test Library|<List All>||Ref. List", sBook & "|GoneLib|<Broken!>|<List All>||Ref. List"}, oRows)
        ResetState("^testlib$")
        ApplicationState.SearchVbaReferences = True
        ' Matching is against the reference name and ignores case.
        Assert.Equal({sBook & "|TestLib|Test Library|Test ^testlib$: ^testlib$|TestLib|Ref. Match"}, Review(sBook))
    End Sub

    <Fact>
    Public Sub SheetNamesMatchOncePerSheet()
        Dim sBook As String = CellsWorkbook()
        ResetState("^sum", "a$")
        ApplicationState.SearchSheetNames = True
        ' Sumatra also ends in "a", but each sheet gives one row, for its first matching pattern,
        ' and Empty matches nothing.
        Assert.Equal({sBook & "|Summary|N/A|Test ^sum: ^sum|N/A|Sheet Name Match", sBook & "|Sumatra|N/A|Test ^sum: ^sum|N/A|Sheet Name Match"}, Review(sBook))
    End Sub

    <Fact>
    Public Sub CellValuesMatchPerCellOrOncePerWorksheet()
        Dim sBook As String = CellsWorkbook()
        ResetState("password\s*=", "^0\.5$")
        ApplicationState.SearchCellContents = True
        ' Values are matched as text, so the number 0.5 matches "^0\.5$", and every matching cell
        ' gives a row.
        Assert.Equal({sBook & "|Summary|$A$1|Test password\s*=: password\s*=|password = abc|Cell Value Match",
                      sBook & "|Summary|$B$2|Test password\s*=: password\s*=|my password=x|Cell Value Match",
                      sBook & "|Summary|$C$3|Test ^0\.5$: ^0\.5$|0.5|Cell Value Match",
                      sBook & "|Sumatra|$A$1|Test password\s*=: password\s*=|password=1|Cell Value Match"}, Review(sBook))
        ResetState("password\s*=")
        ApplicationState.SearchCellContents = True
        ApplicationState.OneCellMatchPerWorksheet = True
        ' With one match per worksheet, only the first matching cell of each sheet is kept, and
        ' the match count agrees with the rows.
        Assert.Equal({"Summary|$A$1", "Sumatra|$A$1"}, Review(sBook).Select(Function(r) String.Join("|", r.Split("|"c).Skip(1).Take(2))))
        Assert.Equal(2, ApplicationState.RegExMatchCount)
    End Sub

    <Fact>
    Public Sub FormulasMatchPerCellOrOncePerWorksheet()
        Dim sBook As String = CellsWorkbook()
        ResetState("^=SUM\(")
        ApplicationState.SearchCellFormulas = True
        ' The formula text includes the leading "=".
        Assert.Equal({sBook & "|Summary|$A$4|Test ^=SUM\(: ^=SUM\(|=SUM(C3:C3)|Cell Formula Match",
                      sBook & "|Summary|$B$4|Test ^=SUM\(: ^=SUM\(|=SUM(C3,C3)|Cell Formula Match"}, Review(sBook))
        ResetState("^=SUM\(")
        ApplicationState.SearchCellFormulas = True
        ApplicationState.OneFormulaMatchPerWorksheet = True
        ' Only Summary has formulas, so one match per worksheet leaves one row.
        Assert.Equal(1, Review(sBook).Count)
    End Sub

    <Fact>
    Public Sub VbaCodeAndCommentsAreSearchedAndClassesSkipped()
        Dim sBook As String = VbaWorkbook()
        ResetState("provider=")
        ApplicationState.SearchVbaCode = True
        ' Code search covers class modules too and reports the enclosing procedure, but skips the
        ' comment line.
        Assert.Equal({sBook & "|Module1|Connect|Test provider=: provider=|cn.Open ""Provider=SQLOLEDB""|RegEx Match",
                      sBook & "|Class1|Conn|Test provider=: provider=|Conn = ""Provider=MSDASQL""|RegEx Match"}, Review(sBook))
        ResetState("provider=")
        ApplicationState.SearchVbaComments = True
        ApplicationState.SkipClassModules = True
        ' Comment search finds only the comment, and with classes skipped Class1 gives nothing.
        Assert.Equal({sBook & "|Module1|Connect|Test provider=: provider=|' Provider=Jet in a comment|RegEx Match"}, Review(sBook))
    End Sub

    <Fact>
    Public Sub FailuresAreLoggedAsRows()
        Dim sLocked As String = Path.Combine(_folder, "locked.xlsx")
        Using oPackage As New ExcelPackage()
            oPackage.Workbook.Worksheets.Add("Secret").Cells("A1").Value = "x"
            ' EPPlus SaveAs with a password encrypts the workbook.
            oPackage.SaveAs(New FileInfo(sLocked), "secret")
        End Using
        Dim sBroken As String = Path.Combine(_folder, "broken.xlsx")
        File.WriteAllText(sBroken, "not a workbook")
        ResetState("x")
        ApplicationState.SearchVbaCode = True
        ' Each failure gives a row of "<Failed!>" markers with a review type naming the cause, and
        ' the rows build up across these calls.
        Review(sLocked)
        Review(sBroken)
        Dim oRows As List(Of String) = Review(VbaWorkbook("pw"))
        Assert.Equal(sLocked & "|<Failed!>|<Failed!>|<Failed!>|<Failed!> - Workbook Requires Password!|Workbook Locked", oRows(0))
        Assert.StartsWith(sBroken & "|<Failed!>|<Failed!>|<Failed!>|<Failed!> - Excel cannot open the file 'broken.xlsx'", oRows(1))
        Assert.EndsWith("|<Failed!>|<Failed!>|<Failed!>|<Failed!> - VBA Code Requires Password!|VBA Locked", oRows(2))
        ' Each failure raises its own counter once, and none counts as an other failure.
        Assert.Equal({1, 1, 1, 0}, {ApplicationState.WorkbookLockedFailures, ApplicationState.OpenFailures, ApplicationState.VbaLockedFailures, ApplicationState.OtherFailures})
    End Sub

    <Fact>
    Public Sub TheStopFlagEndsTheScans()
        Dim sBook As String = MakeWorkbook(Path.Combine(_folder, "big.xlsx"),
            Sub(p)
                Dim oSheet As ExcelWorksheet = p.Workbook.Worksheets.Add("Big")
                For iRow As Integer = 1 To 150
                    oSheet.Cells(iRow, 1).Value = "match"
                Next
            End Sub)
        ResetState("match")
        ApplicationState.SearchCellContents = True
        ApplicationState.SearchVbaCode = True
        ' The stop flag is set before the review starts, yet the test expects 100 of the 150 cells
        ' visited and 99 rows. Changing when the flag is checked changes both numbers.
        ApplicationState.IsStopRequested = True
        Assert.Equal(99, Review(sBook).Count)
        Assert.Equal(100, ApplicationState.CellsVisited)
    End Sub
End Class

Public Class LibraryDatabaseTests
    Private ReadOnly _folder As String = CreateDatabases(NewFolder())

    <Fact>
    Public Sub LoadRegExPatternsListsTheLibrary()
        ResetState()
        ApplicationState.RegExLibraryPath = Path.Combine(_folder, "RegExLibrary.mde")
        WorkbookReviewer.LoadRegExPatterns()
        ' The library holds seven patterns, each also listed as a row in the results table.
        Assert.Equal(7, ApplicationState.PatternsTable.Rows.Count)
        Dim oRows As List(Of String) = ApplicationState.ResultsTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Skip(2))).ToList()
        Assert.Equal("ADO object|<NO>|ADODB\.|Database connections and queries|RegEx Library", oRows.First())
        ' This pattern itself contains "|", so the joined row has more separators than columns.
        Assert.Contains("Connection string|<YES>|Provider=|Driver=|DSN=|Database connections and queries|RegEx Library", oRows)
    End Sub

    <Fact>
    Public Sub MatchLogIsSavedThenCleared()
        Dim sLibrary As String = Path.Combine(_folder, "RegExLibrary.mde")
        Dim sWorkbook As String = Path.Combine(_folder, "it's.xlsx")
        File.WriteAllText(sWorkbook, "")
        ResetState()
        ApplicationState.RegExLibraryFolder = _folder
        ' Builds 300 characters with an apostrophe as the 255th, so cutting to 255 characters ends
        ' on it.
        Dim sLong As String = New String("x"c, 254) & "'" & New String("x"c, 45)
        ' The path is split into folder and file name, and apostrophes are kept. In Match the
        ' quotes are dropped and whitespace runs and the line feed collapse to single spaces,
        ' while MatchLong stays empty for a short value.
        ApplicationState.ResultsTable.Rows.Add(1, sWorkbook, "Sheet's", "$A$1", "it's", "a   ""quoted""" & vbLf & " value", "Cell Value Match")
        ' A path that doesn't exist becomes N/A for both folder and workbook, and a blank module
        ' and a missing procedure become empty.
        ApplicationState.ResultsTable.Rows.Add(2, "/no/such.xlsx", "  ", Nothing, "p", sLong, "Cell Value Match")
        WorkbookReviewer.SaveRegExMatchLog()
        ' Match keeps the first 255 characters and MatchLong the whole value.
        Assert.Equal({_folder & "|it's.xlsx|Sheet's|$A$1|it's|a quoted value||Cell Value Match",
                      "N/A|N/A|||p|" & sLong.Substring(0, 255) & "|" & sLong & "|Cell Value Match"},
                     QueryColumn(sLibrary, "SELECT Path || '|' || Workbook || '|' || Module || '|' || [Procedure] || '|' || Pattern || '|' || [Match] || '|' || MatchLong || '|' || ReviewType FROM tblRegExMatchLog"))
        WorkbookReviewer.ClearRegExMatchLog()
        Assert.Empty(QueryColumn(sLibrary, "SELECT * FROM tblRegExMatchLog"))
        ApplicationState.RegExLibraryFolder = "/no/such/folder"
        ' A plain Exception is thrown, its message joining the folder and file name with a
        ' backslash.
        Assert.Equal("Missing control database: '/no/such/folder\RegExLibrary.mde'!",
                     Assert.Throws(Of Exception)(Sub() WorkbookReviewer.ClearRegExMatchLog()).Message)
    End Sub
End Class
