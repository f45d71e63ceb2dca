Imports System.IO.Compression
Imports Mono.Data.Sqlite
Imports OfficeOpenXml
Imports WorkbookSearchEngine

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Temporary folders, child processes and databases made from the program's schemas.</summary>
Friend Module TestHelpers
    ''' <summary>
    ''' Each call makes a new folder under the temp path, named with a dash-free GUID so repeated
    ''' calls never collide; nothing here deletes it afterwards.
    ''' </summary>
    Friend Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "wse_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ''' <summary>Starts sleep, or a copy of it under another image name that no other test shares.</summary>
    Friend Function StartSleeper(Optional ByVal sImageName As String = "sleep") As Process
        Dim sImage As String = "/bin/sleep"
        ' The default name runs the system binary directly; any other name copies the binary into
        ' a fresh folder under that file name, so the child runs from its own executable file.
        If sImageName <> "sleep" Then
            sImage = Path.Combine(NewFolder(), sImageName)
            File.Copy("/bin/sleep", sImage)
        End If
        ' UseShellExecute is False so the file is started directly, and the argument 60 keeps the
        ' process alive for sixty seconds unless it is killed first.
        Return Process.Start(New ProcessStartInfo(sImage, "60") With {.UseShellExecute = False})
    End Function

    ''' <summary>Copies the program's built databases (Workspace.mde, RegExLibrary.mde) into the folder.</summary>
    Friend Function CreateDatabases(ByVal sFolder As String) As String
        ' Files come from the test assembly's base directory, and File.Copy without overwrite
        ' throws if the folder already holds either file, so pass an empty folder such as one from
        ' NewFolder.
        For Each sName As String In {"Workspace.mde", "RegExLibrary.mde"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName), Path.Combine(sFolder, sName))
        Next
        Return sFolder
    End Function

    ''' <summary>Every flag of ApplicationState off, every counter zero, a new results table and these patterns.</summary>
    Friend Sub ResetState(ParamArray aPatterns As String())
        ' Only static non-public fields are visited, and constants are skipped because a literal
        ' field cannot be set by reflection. Boolean, Integer and Long fields are reset, and
        ' fields of any other type keep their values.
        For Each oField As Reflection.FieldInfo In GetType(ApplicationState).GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
            If oField.IsLiteral Then Continue For
            If oField.FieldType Is GetType(Boolean) Then oField.SetValue(Nothing, False)
            If oField.FieldType Is GetType(Integer) Then oField.SetValue(Nothing, 0)
            If oField.FieldType Is GetType(Long) Then oField.SetValue(Nothing, 0L)
        Next
        WorkbookReviewer.InitializeResultsTable()
        ' Each pattern becomes one row whose description is "Test " plus the pattern. For example,
        ' "\d+" gets the description "Test \d+".
        ApplicationState.PatternsTable = New DataTable
        ApplicationState.PatternsTable.Columns.Add("RegExPattern")
        ApplicationState.PatternsTable.Columns.Add("RegExDescription")
        For Each sPattern As String In aPatterns
            ApplicationState.PatternsTable.Rows.Add(sPattern, "Test " & sPattern)
        Next
    End Sub

    ''' <summary>Reviews the workbook with a new Excel and returns the results rows as Workbook|Module|Procedure|Pattern|Match|ReviewType.</summary>
    Friend Function Review(ByVal sWorkbook As String) As List(Of String)
        ' A new Excel Application object is created on every call, and this helper does not quit
        ' it.
        WorkbookReviewer.ProcessWorkbookFile(sWorkbook, New Microsoft.Office.Interop.Excel.Application)
        ' The first column of each row is dropped and the rest are joined with "|". A row (1,
        ' "a.xlsm", "Module1", …) therefore becomes "a.xlsm|Module1|…".
        Return ApplicationState.ResultsTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Skip(1))).ToList()
    End Function

    ''' <summary>
    ''' The build action fills the package, and Save writes it to sPath. The path is returned so the
    ''' call can be used inline.
    ''' </summary>
    Friend Function MakeWorkbook(ByVal sPath As String, ByVal build As Action(Of ExcelPackage)) As String
        Using oPackage As New ExcelPackage(New FileInfo(sPath))
            build(oPackage)
            oPackage.Save()
        End Using
        Return sPath
    End Function

    ''' <summary>A workbook whose sheet Data holds a query table on an ODBC connection, and a link to another workbook.</summary>
    Friend Function MakeLinkedQueryWorkbook(ByVal sPath As String) As String
        ' This starts from a valid one-sheet workbook saved by EPPlus, then rebuilds its zip with
        ' extra hand-written parts.
        MakeWorkbook(sPath, Sub(p) p.Workbook.Worksheets.Add("Data").Cells("A1").Value = "Region")
        ' sRel keeps its trailing slash so relationship type names can be appended to it; the r
        ' namespace declaration uses it with the slash trimmed.
        Const sRel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships/"
        ' Keys are zip entry names. The connection string contains a line feed and the command
        ' contains a tab, so code reading these attributes meets control characters inside them.
        Dim oParts As New Dictionary(Of String, String) From {
            {"xl/externalLinks/externalLink1.xml", "<externalLink xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""" & sRel.TrimEnd("/"c) & """><externalBook r:id=""rId1""/></externalLink>"},
            {"xl/externalLinks/_rels/externalLink1.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""" & sRel & "externalLinkPath"" Target=""file:///C:\Reports\Budget.xlsx"" TargetMode=""External""/></Relationships>"},
            {"xl/worksheets/_rels/sheet1.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""" & sRel & "queryTable"" Target=""../queryTables/queryTable1.xml""/></Relationships>"},
            {"xl/queryTables/queryTable1.xml", "<queryTable xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" name=""Orders_Query"" connectionId=""1""/>"},
            {"xl/connections.xml", "<connections xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><connection id=""1"" name=""Orders""><dbPr connection=""DSN=Sales;" & vbLf & "UID=report;"" command=""SELECT *" & vbTab & "FROM Orders WHERE Region = 'West'""/></connection></connections>"}}
        Using oSource As ZipArchive = ZipFile.OpenRead(sPath)
            For Each oEntry As ZipArchiveEntry In oSource.Entries
                Using oReader As New StreamReader(oEntry.Open())
                    ' Entries already in the dictionary are not overwritten, so the hand-written
                    ' parts take precedence over any saved entry of the same name.
                    If Not oParts.ContainsKey(oEntry.FullName) Then oParts(oEntry.FullName) = oReader.ReadToEnd()
                End Using
            Next
        End Using
        ' The saved package must contain this relationships part, or the lookup throws
        ' KeyNotFoundException. The external link relationship is inserted just before the closing
        ' tag.
        oParts("xl/_rels/workbook.xml.rels") = oParts("xl/_rels/workbook.xml.rels").Replace("</Relationships>", "<Relationship Id=""rIdLink"" Type=""" & sRel & "externalLink"" Target=""externalLinks/externalLink1.xml""/></Relationships>")
        ' The archive is rebuilt from scratch in Create mode, writing every saved part together
        ' with the added ones.
        File.Delete(sPath)
        Using oZip As ZipArchive = ZipFile.Open(sPath, ZipArchiveMode.Create)
            For Each oPart As KeyValuePair(Of String, String) In oParts
                Using oWriter As New StreamWriter(oZip.CreateEntry(oPart.Key).Open())
                    oWriter.Write(oPart.Value)
                End Using
            Next
        End Using
        Return sPath
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers every dialog it opens; returns each dialog's title and text.
    ''' A file dialog gets sFileName typed into its file name box and its Open button pressed.
    ''' </summary>
    Friend Function AnswerDialogs(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.OK, Optional ByVal sFileName As String = Nothing) As List(Of String)
        Dim oSeen As New List(Of String)
        ' This snapshot ensures that only forms opened after the call started are recorded and
        ' answered.
        Dim oBefore As Form() = Application.OpenForms.Cast(Of Form).ToArray()
        ' Tick runs on the UI thread only while a message loop is pumping, which a modal dialog
        ' opened by the action provides. Disposing the timer at End Using stops it.
        Using oTimer As New Timer With {.Interval = 100}
            AddHandler oTimer.Tick, Sub()
                                        For Each oForm As Form In Application.OpenForms.Cast(Of Form).Except(oBefore).ToArray()
                                            ' The message text is read through the non-public
                                            ' msgbox_text field; a form without that field is
                                            ' recorded with empty text.
                                            Dim oText As Reflection.FieldInfo = oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                            ' A form that stays open across several ticks is
                                            ' recorded once per tick.
                                            oSeen.Add(oForm.Text & ": " & If(oText?.GetValue(oForm), ""))
                                            Dim oControls As List(Of Control) = AllControls(oForm).ToList()
                                            ' A dialog counts as a file dialog when it has a
                                            ' button whose text is exactly "Open".
                                            Dim oOpen As Button = oControls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Open")
                                            If sFileName IsNot Nothing AndAlso oOpen IsNot Nothing Then
                                                ' The last drop-down-style combo box is taken as the
                                                ' file name box. Last throws if the dialog has none.
                                                oControls.OfType(Of ComboBox).Last(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFileName
                                                oOpen.PerformClick()
                                            Else
                                                ' Setting DialogResult on a modal form closes it
                                                ' with that result.
                                                oForm.DialogResult = answer
                                            End If
                                        Next
                                    End Sub
            oTimer.Start()
            action()
        End Using
        Return oSeen
    End Function

    ''' <summary>
    ''' Walks depth-first and yields each control before its children, so nested controls are
    ''' included.
    ''' </summary>
    Private Iterator Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
        For Each oControl As Control In oParent.Controls
            Yield oControl
            For Each oChild As Control In AllControls(oControl)
                Yield oChild
            Next
        Next
    End Function

    ''' <summary>
    ''' Opens a new connection on each call and returns only the first column of every row, in
    ''' reader order, as the provider's own values.
    ''' </summary>
    Friend Function QueryColumn(ByVal sDatabase As String, ByVal sSql As String) As List(Of Object)
        Dim oValues As New List(Of Object)
        Using oConnection As New SqliteConnection("Data Source=" & sDatabase)
            oConnection.Open()
            Using oReader As SqliteDataReader = New SqliteCommand(sSql, oConnection).ExecuteReader()
                While oReader.Read()
                    oValues.Add(oReader.GetValue(0))
                End While
            End Using
        End Using
        Return oValues
    End Function
End Module
