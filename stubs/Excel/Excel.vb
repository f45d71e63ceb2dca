' Stand-in for Excel and its VBA editor (Microsoft.Office.Interop.Excel, Microsoft.Vbe.Interop and
' Microsoft.Office.Core), which this machine lacks: no Excel, no COM. It holds only the members that
' WorkbookSearchEngine calls, and reads real .xlsx / .xlsm files through EPPlus 4.5.3.3 (sheets,
' values, formulas, pivot tables, the VBA project); external links and query tables come from the
' workbook's own XML parts.
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports OfficeOpenXml

Namespace Global.Microsoft.Office.Core
    Public Enum MsoAutomationSecurity
        msoAutomationSecurityLow = 1
        msoAutomationSecurityForceDisable = 3
    End Enum
End Namespace

Namespace Global.Microsoft.Office.Interop.Excel
    Public Enum XlCellType
        xlCellTypeFormulas = -4123
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
        xlByColumns = 2
    End Enum

    Public Enum XlSearchDirection
        xlPrevious = 2
    End Enum

    Public Enum XlLinkType
        xlLinkTypeExcelLinks = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks
        ''' <summary>
        ''' These flags are only stored in this stub. With no events, alerts or window here, setting
        ''' them changes nothing, unlike Excel, where they govern whether macros fire, whether
        ''' prompts appear and whether the application is visible.
        ''' </summary>
        Public Property EnableEvents As Boolean = True
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public Property AutomationSecurity As Microsoft.Office.Core.MsoAutomationSecurity = Microsoft.Office.Core.MsoAutomationSecurity.msoAutomationSecurityLow

        Public Sub Quit()
            For Each oWorkbook As Workbook In Workbooks
                oWorkbook.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Implements IEnumerable
        Friend ReadOnly OpenBooks As New List(Of Workbook)

        ''' <summary>
        ''' An encrypted workbook fails with Excel's own message, as when a wrong password is given.
        ''' </summary>
        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Password As Object = Nothing) As Workbook
            ' Password, UpdateLinks and ReadOnly are ignored in this stub. A file that this check
            ' marks as encrypted always fails, even with the right password, which Excel would
            ' accept. Only packages that EPPlus can read will open, so a format that Excel opens
            ' but EPPlus cannot read fails with the IOException below.
            Dim aHeader As Byte() = File.ReadAllBytes(Filename)
            If aHeader.Length > 8 AndAlso BitConverter.ToUInt64(aHeader, 0) = &HE11AB1A1E011CFD0UL AndAlso
               Text.Encoding.Unicode.GetString(aHeader).Contains("EncryptionInfo") Then
                Throw New UnauthorizedAccessException("The password you supplied is not correct. Verify that the CAPS LOCK key is off and be sure to use the correct capitalization.")
            End If
            Dim oPackage As ExcelPackage
            Try
                oPackage = New ExcelPackage(New FileInfo(Filename))
                oPackage.Workbook.Worksheets.Count.ToString()
            Catch ex As Exception
                Throw New IOException("Excel cannot open the file '" & Path.GetFileName(Filename) & "' because the file format or file extension is not valid.", ex)
            End Try
            Dim oWorkbook As New Workbook(Me, oPackage, Path.GetFullPath(Filename))
            OpenBooks.Add(oWorkbook)
            Return oWorkbook
        End Function

        ''' <summary>A copy is enumerated, so each workbook can be closed inside the loop.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return OpenBooks.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Sheets
        Inherits List(Of Worksheet)
    End Class

    Public Class Workbook
        Private ReadOnly _owner As Workbooks
        Private ReadOnly _package As ExcelPackage
        Private ReadOnly _parts As New Dictionary(Of String, XDocument)
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Worksheets As New Sheets

        Friend Sub New(ByVal owner As Workbooks, ByVal package As ExcelPackage, ByVal sFullName As String)
            _owner = owner
            _package = package
            FullName = sFullName
            Using oZip As ZipArchive = ZipFile.OpenRead(sFullName)
                For Each oEntry As ZipArchiveEntry In oZip.Entries
                    If oEntry.FullName.EndsWith(".xml") OrElse oEntry.FullName.EndsWith(".rels") Then
                        Using oStream As Stream = oEntry.Open()
                            _parts("/" & oEntry.FullName) = XDocument.Load(oStream)
                        End Using
                    End If
                Next
            End Using
            For Each oSheet As ExcelWorksheet In package.Workbook.Worksheets
                Worksheets.Add(New Worksheet(Me, oSheet))
            Next
        End Sub

        Public ReadOnly Property VBProject As Microsoft.Vbe.Interop.VBProject
            Get
                ' This stub always gives a project, whereas Excel refuses this property unless
                ' programmatic access to the VBA project is trusted.
                Return New Microsoft.Vbe.Interop.VBProject(_package.Workbook.VbaProject)
            End Get
        End Property

        ''' <summary>The paths of the external workbook links as a 1-based array, or Nothing.</summary>
        Public Function LinkSources(Optional ByVal Type As Object = Nothing) As Object
            ' Type is ignored in this stub, which lists external workbook links only, whatever
            ' link type Excel would be asked for.
            Dim oPaths As List(Of String) = RelatedParts("/xl/workbook.xml", "externalLink").
                SelectMany(Function(sPart) Related(sPart, "externalLinkPath")).Select(Function(s) If(s.StartsWith("file:///"), s.Substring(8), s)).ToList()
            If oPaths.Count = 0 Then Return Nothing
            Dim aLinks As Array = Array.CreateInstance(GetType(Object), {oPaths.Count}, {1})
            For i As Integer = 0 To oPaths.Count - 1
                aLinks.SetValue(oPaths(i), i + 1)
            Next
            Return aLinks
        End Function

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            ' SaveChanges is ignored in this stub, so nothing is ever written back to the file,
            ' unlike Excel, which saves when it is True.
            _owner.OpenBooks.Remove(Me)
            _package.Dispose()
        End Sub

        ''' <summary>Part names or external targets of a part's relationships whose type ends with sType.</summary>
        Friend Function Related(ByVal sPart As String, ByVal sType As String) As IEnumerable(Of String)
            Dim sRels As String = sPart.Substring(0, sPart.LastIndexOf("/"c) + 1) & "_rels/" & Path.GetFileName(sPart) & ".rels"
            If Not _parts.ContainsKey(sRels) Then Return New String() {}
            Return From oRel In _parts(sRels).Root.Elements()
                   Where oRel.Attribute("Type").Value.EndsWith("/" & sType)
                   Select If(oRel.Attribute("TargetMode")?.Value = "External", oRel.Attribute("Target").Value, PartName(sPart, oRel.Attribute("Target").Value))
        End Function

        ''' <summary>The part that a relationship target names, relative to the part that holds it.</summary>
        Private Shared Function PartName(ByVal sPart As String, ByVal sTarget As String) As String
            Return New Uri(New Uri("http://p" & sPart), sTarget).AbsolutePath
        End Function

        Friend Function RelatedParts(ByVal sPart As String, ByVal sType As String) As IEnumerable(Of String)
            Return Related(sPart, sType).Where(Function(s) _parts.ContainsKey(s))
        End Function

        Friend Function Part(ByVal sName As String) As XDocument
            Return _parts(sName)
        End Function

        Friend Function SheetPart(ByVal sSheetName As String) As String
            Dim xR As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
            Dim sId As String = Part("/xl/workbook.xml").Descendants().First(Function(e) e.Name.LocalName = "sheet" AndAlso e.Attribute("name").Value = sSheetName).Attribute(xR + "id").Value
            Return Part("/xl/_rels/workbook.xml.rels").Root.Elements().
                Where(Function(e) e.Attribute("Id").Value = sId).
                Select(Function(e) PartName("/xl/workbook.xml", e.Attribute("Target").Value)).First()
        End Function

        ''' <summary>The connection string and command text of a connection in xl/connections.xml.</summary>
        Friend Function ConnectionOf(ByVal sId As String) As String()
            Dim oPr As XElement = Part("/xl/connections.xml").Root.Elements().
                First(Function(e) e.Attribute("id").Value = sId).Elements().First(Function(e) e.Name.LocalName = "dbPr")
            Return {If(oPr.Attribute("connection")?.Value, ""), If(oPr.Attribute("command")?.Value, "")}
        End Function
    End Class

    Public Class QueryTables
        Inherits List(Of QueryTable)
    End Class

    Public Class PivotTables
        Inherits List(Of PivotTable)
    End Class

    Public Class Worksheet
        Private ReadOnly _workbook As Workbook
        Private ReadOnly _sheet As ExcelWorksheet

        Friend Sub New(ByVal workbook As Workbook, ByVal sheet As ExcelWorksheet)
            _workbook = workbook
            _sheet = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _sheet.Name
            End Get
        End Property

        Public ReadOnly Property CodeName As String
            Get
                Dim oSheetPr As Xml.XmlElement = CType(_sheet.WorksheetXml.DocumentElement.GetElementsByTagName("sheetPr").Item(0), Xml.XmlElement)
                Return If(oSheetPr Is Nothing, "", oSheetPr.GetAttribute("codeName"))
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(_sheet, 1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns)
            End Get
        End Property

        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                Dim oAddress As New ExcelAddress(CStr(Cell1))
                Return New Range(_sheet, oAddress.Start.Row, oAddress.Start.Column, oAddress.End.Row, oAddress.End.Column)
            End Get
        End Property

        Public ReadOnly Property QueryTables As QueryTables
            Get
                Dim oTables As New QueryTables
                For Each sPart As String In _workbook.RelatedParts(_workbook.SheetPart(Name), "queryTable")
                    Dim oQuery As XElement = _workbook.Part(sPart).Root
                    Dim aConnection As String() = _workbook.ConnectionOf(oQuery.Attribute("connectionId").Value)
                    oTables.Add(New QueryTable With {.Name = oQuery.Attribute("name").Value, .Connection = aConnection(0), .Sql = aConnection(1)})
                Next
                Return oTables
            End Get
        End Property

        ''' <summary>
        ''' SourceData is "Sheet!R1C1:R5C3" for a worksheet source, and the connection string and
        ''' command text as an array for an external one.
        ''' </summary>
        Public ReadOnly Property PivotTables As PivotTables
            Get
                Dim oTables As New PivotTables
                For Each oPivot As Table.PivotTable.ExcelPivotTable In _sheet.PivotTables
                    Dim oSource As XElement = XDocument.Parse(oPivot.CacheDefinition.CacheDefinitionXml.OuterXml).Descendants().First(Function(e) e.Name.LocalName = "cacheSource")
                    Dim oWorksheetSource As XElement = oSource.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "worksheetSource")
                    Dim oSourceData As Object
                    If oWorksheetSource Is Nothing Then
                        oSourceData = _workbook.ConnectionOf(oSource.Attribute("connectionId").Value)
                    Else
                        Dim oAddress As New ExcelAddress(oWorksheetSource.Attribute("ref").Value)
                        oSourceData = String.Format("{0}!R{1}C{2}:R{3}C{4}", If(oWorksheetSource.Attribute("sheet")?.Value, Name),
                                                    oAddress.Start.Row, oAddress.Start.Column, oAddress.End.Row, oAddress.End.Column)
                    End If
                    oTables.Add(New PivotTable With {.Name = oPivot.Name, .SourceData = oSourceData})
                Next
                Return oTables
            End Get
        End Property
    End Class

    Public Class QueryTable
        Public Property Name As String
        Public Property Connection As Object
        Public Property Sql As Object
    End Class

    Public Class PivotTable
        Public Property Name As String
        Public Property SourceData As Object
    End Class

    ''' <summary>A block of cells, or the listed cells that SpecialCells found.</summary>
    Public Class Range
        Implements IEnumerable
        Private ReadOnly _sheet As ExcelWorksheet
        Private ReadOnly _firstRow, _firstColumn, _lastRow, _lastColumn As Integer
        Private ReadOnly _listed As List(Of Range)

        Friend Sub New(ByVal sheet As ExcelWorksheet, ByVal firstRow As Integer, ByVal firstColumn As Integer, ByVal lastRow As Integer, ByVal lastColumn As Integer, Optional ByVal listed As List(Of Range) = Nothing)
            _sheet = sheet
            _firstRow = firstRow
            _firstColumn = firstColumn
            _lastRow = lastRow
            _lastColumn = lastColumn
            _listed = listed
        End Sub

        Default Public ReadOnly Property Item(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Range
            Get
                Return New Range(_sheet, _firstRow + CInt(RowIndex) - 1, _firstColumn + CInt(ColumnIndex) - 1, _firstRow + CInt(RowIndex) - 1, _firstColumn + CInt(ColumnIndex) - 1)
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return _firstRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return _firstColumn
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Dim sAddress As String = ExcelCellBase.GetAddress(_firstRow, _firstColumn, True)
                If _lastRow = _firstRow AndAlso _lastColumn = _firstColumn Then Return sAddress
                Return sAddress & ":" & ExcelCellBase.GetAddress(_lastRow, _lastColumn, True)
            End Get
        End Property

        ''' <summary>One cell's value, or a 1-based two-dimensional array for a block.</summary>
        Public ReadOnly Property Value As Object
            Get
                If _lastRow = _firstRow AndAlso _lastColumn = _firstColumn Then Return _sheet.Cells(_firstRow, _firstColumn).Value
                Dim aValues As Array = Array.CreateInstance(GetType(Object), {_lastRow - _firstRow + 1, _lastColumn - _firstColumn + 1}, {1, 1})
                For iRow As Integer = _firstRow To _lastRow
                    For iColumn As Integer = _firstColumn To _lastColumn
                        aValues.SetValue(_sheet.Cells(iRow, iColumn).Value, iRow - _firstRow + 1, iColumn - _firstColumn + 1)
                    Next
                Next
                Return aValues
            End Get
        End Property

        Public ReadOnly Property HasFormula As Object
            Get
                ' This stub checks only the first cell, whereas Excel gives Null for a block where
                ' some cells hold formulas and others do not.
                Return _sheet.Cells(_firstRow, _firstColumn).Formula.Length > 0
            End Get
        End Property

        Public ReadOnly Property Formula As Object
            Get
                ' This stub looks at the first cell only, whereas Excel gives an array of formulas
                ' for a block.
                Dim sFormula As String = _sheet.Cells(_firstRow, _firstColumn).Formula
                If sFormula.Length = 0 Then Return If(Value, "").ToString()
                Return "=" & sFormula
            End Get
        End Property

        ''' <summary>The cells of this block that hold a value or a formula.</summary>
        Private Function UsedCells() As IEnumerable(Of ExcelRangeBase)
            Return _sheet.Cells.Where(Function(c) c.Start.Row >= _firstRow AndAlso c.Start.Row <= _lastRow AndAlso c.Start.Column >= _firstColumn AndAlso c.Start.Column <= _lastColumn AndAlso
                                                  (c.Value IsNot Nothing OrElse c.Formula.Length > 0))
        End Function

        ''' <summary>Find "*" backwards: the last used row (by rows) or column (by columns), or Nothing.</summary>
        Public Function Find(ByVal What As Object, Optional ByVal SearchOrder As Object = Nothing, Optional ByVal SearchDirection As Object = Nothing) As Range
            ' What and SearchDirection are ignored in this stub, which always returns the last
            ' used cell in the given order, as a backward search for "*" would, whereas Excel
            ' searches for the given text.
            Dim oCells As List(Of ExcelRangeBase) = UsedCells().ToList()
            If oCells.Count = 0 Then Return Nothing
            Dim oLast As ExcelRangeBase
            If CType(SearchOrder, XlSearchOrder) = XlSearchOrder.xlByColumns Then
                oLast = oCells.OrderBy(Function(c) c.Start.Column).ThenBy(Function(c) c.Start.Row).Last()
            Else
                oLast = oCells.OrderBy(Function(c) c.Start.Row).ThenBy(Function(c) c.Start.Column).Last()
            End If
            Return New Range(_sheet, oLast.Start.Row, oLast.Start.Column, oLast.Start.Row, oLast.Start.Column)
        End Function

        Public Function SpecialCells(ByVal Type As XlCellType) As Range
            ' Type is ignored in this stub, which always collects formula cells. When there are
            ' none it throws InvalidOperationException, where Excel raises a COMException with the
            ' same message.
            Dim oFound As List(Of Range) = UsedCells().Where(Function(c) c.Formula.Length > 0).
                Select(Function(c) New Range(_sheet, c.Start.Row, c.Start.Column, c.Start.Row, c.Start.Column)).ToList()
            If oFound.Count = 0 Then Throw New InvalidOperationException("No cells were found.")
            Return New Range(_sheet, oFound(0).Row, oFound(0).Column, oFound.Last().Row, oFound.Last().Column, oFound)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If _listed IsNot Nothing Then Return _listed.GetEnumerator()
            Dim oCells As New List(Of Range)
            For iRow As Integer = _firstRow To _lastRow
                For iColumn As Integer = _firstColumn To _lastColumn
                    oCells.Add(New Range(_sheet, iRow, iColumn, iRow, iColumn))
                Next
            Next
            Return oCells.GetEnumerator()
        End Function
    End Class
End Namespace

Namespace Global.Microsoft.Vbe.Interop
    Public Enum vbext_ProjectProtection
        vbext_pp_none = 0
        vbext_pp_locked = 1
    End Enum

    Public Enum vbext_ComponentType
        vbext_ct_StdModule = 1
        vbext_ct_ClassModule = 2
        vbext_ct_MSForm = 3
        vbext_ct_Document = 100
    End Enum

    Public Enum vbext_ProcKind
        vbext_pk_Proc = 0
    End Enum

    Public Class VBComponents
        Inherits List(Of VBComponent)
    End Class

    Public Class References
        Inherits List(Of Reference)
    End Class

    Public Class VBProject
        Public ReadOnly Property Protection As vbext_ProjectProtection
        Public ReadOnly Property VBComponents As New VBComponents
        Public ReadOnly Property References As New References

        ''' <summary>A workbook without VBA has an empty project. One locked for viewing shows no code.</summary>
        Friend Sub New(ByVal oProject As OfficeOpenXml.VBA.ExcelVbaProject)
            If oProject Is Nothing Then Return
            If Not oProject.Protection.VisibilityState Then Protection = vbext_ProjectProtection.vbext_pp_locked
            For Each oModule As OfficeOpenXml.VBA.ExcelVBAModule In oProject.Modules
                VBComponents.Add(New VBComponent(oModule))
            Next
            For Each oReference As OfficeOpenXml.VBA.ExcelVbaReference In oProject.References
                References.Add(New Reference(oReference))
            Next
        End Sub
    End Class

    Public Class VBComponent
        Public ReadOnly Property Type As vbext_ComponentType
        Public ReadOnly Property Name As String
        Public ReadOnly Property CodeModule As CodeModule

        Friend Sub New(ByVal oModule As OfficeOpenXml.VBA.ExcelVBAModule)
            Name = oModule.Name
            CodeModule = New CodeModule(oModule.Code)
            Select Case oModule.Type
                Case OfficeOpenXml.VBA.eModuleType.Class
                    Type = vbext_ComponentType.vbext_ct_ClassModule
                Case OfficeOpenXml.VBA.eModuleType.Document
                    Type = vbext_ComponentType.vbext_ct_Document
                Case OfficeOpenXml.VBA.eModuleType.Designer
                    Type = vbext_ComponentType.vbext_ct_MSForm
                Case Else
                    Type = vbext_ComponentType.vbext_ct_StdModule
            End Select
        End Sub
    End Class

    Public Class CodeModule
        Private ReadOnly _lines As String()

        Friend Sub New(ByVal sCode As String)
            _lines = Regex.Split(If(sCode, "").TrimEnd(ChrW(13), ChrW(10)), "\r?\n")
        End Sub

        Public ReadOnly Property CountOfLines As Integer
            Get
                Return If(_lines.Length = 1 AndAlso _lines(0).Length = 0, 0, _lines.Length)
            End Get
        End Property

        Public ReadOnly Property Lines(ByVal StartLine As Integer, ByVal Count As Integer) As String
            Get
                Return String.Join(vbCrLf, _lines.Skip(StartLine - 1).Take(Count))
            End Get
        End Property

        ''' <summary>The procedure whose Sub, Function or Property line comes before the line and is not yet ended; "" in the declarations.</summary>
        Public Function ProcOfLine(ByVal Line As Integer, ByRef ProcKind As vbext_ProcKind) As String
            ' This stub always gives vbext_pk_Proc for ProcKind, even inside a Property procedure,
            ' for which Excel gives the Get, Let or Set kind.
            ProcKind = vbext_ProcKind.vbext_pk_Proc
            For iLine As Integer = Line - 1 To 0 Step -1
                If iLine < Line - 1 AndAlso Regex.IsMatch(_lines(iLine), "^\s*End\s+(Sub|Function|Property)\b", RegexOptions.IgnoreCase) Then Return ""
                Dim m As Match = Regex.Match(_lines(iLine), "^\s*(?:(?:Public|Private|Friend|Static)\s+)*(?:Sub|Function|Property\s+(?:Get|Let|Set))\s+(\w+)", RegexOptions.IgnoreCase)
                If m.Success Then Return m.Groups(1).Value
            Next
            Return ""
        End Function
    End Class

    Public Class Reference
        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property FullPath As String
        Public ReadOnly Property IsBroken As Boolean

        ''' <summary>A registered library id reads "*\G{guid}#version#lcid#path#description"; the reference is broken when its file is missing.</summary>
        Friend Sub New(ByVal oReference As OfficeOpenXml.VBA.ExcelVbaReference)
            Name = oReference.Name
            Dim aParts As String() = If(oReference.Libid, "").Split("#"c)
            FullPath = If(aParts.Length > 3, aParts(3), "")
            Description = If(aParts.Length > 4, aParts(4), Name)
            ' A reference counts as broken here only when the file at its path is missing on disk,
            ' whereas Excel judges it by whether the referenced library can be resolved.
            IsBroken = Not File.Exists(FullPath)
        End Sub
    End Class
End Namespace
