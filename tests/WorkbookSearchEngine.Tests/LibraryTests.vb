Imports System.Collections.Specialized
Imports clsLibraryEFT

''' <summary>
''' Covers ErrorLog and AppLog writing, deletion and default paths, and how MoveFileToArchive names
''' and overwrites files.
''' </summary>
Public Class LogTests
    <Fact>
    Public Sub ErrorLogWritesTextCollectionAndExceptionThenDeletes()
        Dim sFile As String = Path.Combine(NewFolder(), "run.log")
        Dim oLog As New ErrorLog(sFile)
        ' The assertions expect this text on the line right after the Log Entry banner.
        oLog.Write("plain entry", False)
        ' Only the values should reach the log, one per line in order; the keys must not appear as
        ' lines of their own.
        oLog.Write(New NameValueCollection From {{"a", "first value"}, {"b", "second value"}})
        Try
            Throw New InvalidOperationException("boom")
        Catch ex As Exception
            ' The extra collection is logged before the exception, so "extra info" must come
            ' earlier in the file than "boom".
            oLog.LogException(ex, New NameValueCollection From {{"k", "extra info"}})
        End Try
        ' A never-thrown exception has no stack trace; logging it must still record its message.
        oLog.LogException(New Exception("never thrown"))
        Dim sText As String = File.ReadAllText(sFile)
        Assert.Contains("--------------------- Log Entry -----------------------" & Environment.NewLine & "plain entry", sText)
        Assert.Contains("first value" & Environment.NewLine & "second value", sText)
        Assert.DoesNotContain("a" & Environment.NewLine, sText)
        Assert.True(sText.IndexOf("extra info") < sText.IndexOf("boom"))
        Assert.Contains("never thrown", sText)
        oLog.Delete()
        Assert.False(File.Exists(sFile))
        ' A second Delete on the already missing file must return without throwing.
        oLog.Delete()
    End Sub

    <Fact>
    Public Sub AppLogWritesAndDeletes()
        Dim sFile As String = Path.Combine(NewFolder(), "app.log")
        Dim oLog As New AppLog(sFile)
        ' Assert.Matches takes a regex, but this one has no special characters, so it only checks
        ' the " - " separator before the text.
        oLog.Write("stamped")
        oLog.Write(CType(Nothing, NameValueCollection), False)
        Try
            ' The source is set so the log can be checked for it on the line after the message.
            Throw New Exception("bad") With {.Source = "test"}
        Catch ex As Exception
            oLog.LogException(ex)
        End Try
        oLog.LogException(New Exception("never thrown"))
        Dim sText As String = File.ReadAllText(sFile)
        Assert.Matches(" - stamped", sText)
        Assert.Contains("never thrown", sText)
        Assert.Contains("bad" & Environment.NewLine & "test", sText)
        oLog.Delete()
        Assert.False(File.Exists(sFile))
    End Sub

    <Fact>
    Public Sub MissingFolderFallsBackToTheDefaultLogs()
        ' The fallbacks join the library's folder and the file name with a backslash. A folder
        ' that doesn't exist and a bare name with no folder both give Err.log for ErrorLog, and
        ' App.log for AppLog.
        Dim sLibraryFolder As String = Path.GetDirectoryName(GetType(ErrorLog).Assembly.Location)
        Assert.Equal(sLibraryFolder & "\Err.log", New ErrorLog("/no/such/folder/x.log").LogPathAndFileName)
        Assert.Equal(sLibraryFolder & "\Err.log", New ErrorLog("bare.log").LogPathAndFileName)
        Assert.Equal(sLibraryFolder & "\App.log", New AppLog("/no/such/folder/x.log").LogPathAndFileName)
    End Sub

    ''' <summary>
    ''' An empty prefix keeps the name unchanged. Any other prefix is prepended with an underscore
    ''' and keeps its case, e.g. "OLD" and "report.txt" give "OLD_report.txt".
    ''' </summary>
    <Theory>
    <InlineData("", "report.txt")>
    <InlineData("OLD", "OLD_report.txt")>
    <InlineData("old", "old_report.txt")>
    Public Sub MoveFileToArchiveAddsThePrefix(ByVal sPrefix As String, ByVal sExpected As String)
        Dim sFolder As String = NewFolder()
        Dim sSource As String = Path.Combine(sFolder, "report.txt")
        Dim sArchive As String = Path.Combine(sFolder, "archive")
        File.WriteAllText(sSource, "new")
        Directory.CreateDirectory(sArchive)
        ' A file already under the target name must be replaced, so afterwards the archive copy
        ' holds "new", not "old".
        File.WriteAllText(Path.Combine(sArchive, sExpected), "old")
        Call New ErrorLog().MoveFileToArchive(sSource, sArchive, sPrefix)
        Assert.False(File.Exists(sSource))
        Assert.Equal("new", File.ReadAllText(Path.Combine(sArchive, sExpected)))
    End Sub

    <Fact>
    Public Sub MoveFileToArchiveStampsAndCreatesTheFolderAndSkipsAMissingSource()
        Dim sFolder As String = NewFolder()
        Dim sSource As String = Path.Combine(sFolder, "report.txt")
        Dim sArchive As String = Path.Combine(sFolder, "archive")
        File.WriteAllText(sSource, "x")
        ' The archive folder doesn't exist yet, so the call must create it, and "TimeStamp" is
        ' replaced by fourteen digits before the underscore.
        Call New ErrorLog().MoveFileToArchive(sSource, sArchive, "TimeStamp")
        Assert.Matches("^\d{14}_report\.txt$", Path.GetFileName(Directory.GetFiles(sArchive).Single()))
        ' The source was moved by the call above, so this call has nothing to move and must not
        ' create the "other" folder.
        Call New ErrorLog().MoveFileToArchive(sSource, Path.Combine(sFolder, "other"))
        Assert.False(Directory.Exists(Path.Combine(sFolder, "other")))
    End Sub
End Class

Public Class UtilitiesTests
    <Fact>
    Public Sub DriveIsLocalForTheFixedRootOnly()
        Dim oUtilities As New Utilities
        ' The root "/" counts as local, while a relative path written with a backslash does not.
        Assert.True(oUtilities.DriveIsLocal("/"))
        Assert.False(oUtilities.DriveIsLocal("relative\path"))
    End Sub

    <Fact>
    Public Sub ZipJobsCheckTheirInputsThenMeetTheLockedComponent()
        Dim sFolder As String = NewFolder()
        Dim oUtilities As New Utilities
        ' A missing input fails at the check, with an error text ending in the full path and "does
        ' NOT exist!".
        Assert.False(oUtilities.CreateZipFile(Path.Combine(sFolder, "missing"), Path.Combine(sFolder, "a.zip")))
        Assert.EndsWith("missing does NOT exist!", oUtilities.LastErrorText)
        Assert.False(oUtilities.ExtractZipFile(Path.Combine(sFolder, "missing.zip"), sFolder))
        Assert.Contains("Method: ExtractZipFile", oUtilities.LastErrorText)
        Assert.EndsWith("missing.zip does NOT exist!", oUtilities.LastErrorText)

        ' With real inputs both calls get past their checks and stop at the zip component, which
        ' reports that it is not unlocked. Success stays False and the existing a.zip is left in
        ' place.
        File.WriteAllText(Path.Combine(sFolder, "a.zip"), "old archive")
        Assert.False(oUtilities.CreateZipFile(sFolder, Path.Combine(sFolder, "a.zip"), True))
        Assert.False(oUtilities.Success)
        Assert.Contains("not unlocked", oUtilities.LastErrorText)
        Assert.True(File.Exists(Path.Combine(sFolder, "a.zip")))
        Assert.False(oUtilities.ExtractZipFile(Path.Combine(sFolder, "a.zip"), sFolder, True))
        Assert.Contains("not unlocked", oUtilities.LastErrorText)
    End Sub

    <Fact>
    Public Sub OwnerProcessesAreFoundAndKilledByImageNameAndOwner()
        Dim oUtilities As New Utilities
        Dim oMine As Process = StartSleeper("wse_owned.exe")
        Dim oOther As Process = StartSleeper("wse_other.exe")
        Try
            ' The owner comparison ignores case, so the upper-cased user name still matches.
            Assert.True(oUtilities.OwnerProcessIsRunning({"wse_owned.exe"}, Environment.UserName.ToUpper))
            Assert.False(oUtilities.OwnerProcessIsRunning({"wse_owned.exe"}, "nobody-else"))
            ' Image names must match exactly: a different case, or a name without ".exe", finds
            ' nothing.
            Assert.False(oUtilities.OwnerProcessIsRunning({"WSE_OWNED.EXE", "wse_owned"}, Environment.UserName))
            ' Only processes with the given image name and owner are ended; the other sleeper must
            ' keep running.
            oUtilities.KillOwnerProcesses({"wse_owned.exe"}, Environment.UserName)
            Assert.True(oMine.WaitForExit(5000))
            Assert.False(oOther.HasExited)
        Finally
            If Not oMine.HasExited Then oMine.Kill()
            oOther.Kill()
        End Try
    End Sub
End Class

Public Class AutomationControlTests
    ''' <summary>
    ''' Points a control at the Workspace.mde created in the given folder, its tblProcessIDs table
    ''' and the process name "sleep".
    ''' </summary>
    Private Function NewControl(ByVal sFolder As String) As AutomationControl
        Return New AutomationControl With {.ControlDBPathAndFile = Path.Combine(CreateDatabases(sFolder), "Workspace.mde"),
                                           .ControlDBTable = "tblProcessIDs", .ProcessName = "sleep"}
    End Function

    <Fact>
    Public Sub RunningProcessesAreListedAndKilledById()
        Dim oControl As New AutomationControl
        Dim oSleeper As Process = StartSleeper()
        ' Names are compared without case, so "SLEEP" still lists the sleeper, and with no name
        ' given the list also contains it.
        Assert.Contains(oSleeper.Id, oControl.GetRunningProcessList("SLEEP").Cast(Of Integer))
        Assert.Contains(oSleeper.Id, oControl.GetRunningProcessList().Cast(Of Integer))
        ' The ID is ended only when its process has the given name. With "sleep" it must have
        ' exited by the time the call returns.
        oControl.KillProcessID(oSleeper.Id.ToString, "other")
        Assert.False(oSleeper.HasExited)
        oControl.KillProcessID(oSleeper.Id.ToString, "sleep")
        Assert.True(oSleeper.HasExited)
        ' A non-numeric ID is reported through Success rather than thrown.
        oControl.KillProcessID("not a number")
        Assert.False(oControl.Success)
    End Sub

    <Fact>
    Public Sub ProcessIdTableIsFilledComparedAndCleared()
        Dim oControl As AutomationControl = NewControl(NewFolder())
        oControl.ComparePIDsAndSaveInDB(New ArrayList, New ArrayList From {"11", "12"})
        Assert.Equal({11, 12}, oControl.GetProcessIDListDB().Cast(Of Integer))
        ' Comparing the saved {11, 12} with the current {"12", "13"} adds only 13, giving {11, 12,
        ' 13} without a second 12.
        oControl.ComparePIDsAndSaveInDB(oControl.GetProcessIDListDB(), New ArrayList From {"12", "13"})
        Assert.True(oControl.Success)
        Assert.Equal({11, 12, 13}, oControl.GetProcessIDListDB().Cast(Of Integer))
        oControl.ClearProcessIDListDB()
        Assert.Empty(oControl.GetProcessIDListDB())
    End Sub

    <Fact>
    Public Sub KillSavedProcessIDsEndsTheSavedProcessAndEmptiesTheTable()
        Dim oControl As AutomationControl = NewControl(NewFolder())
        Dim oSleeper As Process = StartSleeper()
        oControl.AddProcessIDToDB(oSleeper.Id.ToString)
        ' A saved ID that isn't the sleeper's must not stop the run from succeeding, ending the
        ' sleeper and emptying the table.
        oControl.AddProcessIDToDB("999999")
        oControl.KillSavedProcessIDs()
        Assert.True(oControl.Success, oControl.LastErrorText)
        Assert.True(oSleeper.HasExited)
        Assert.Empty(oControl.GetProcessIDListDB())
    End Sub

    <Fact>
    Public Sub MissingPropertiesAndFilesAreReported()
        Dim oControl As New AutomationControl
        ' ProcessName is checked before the database settings, so with nothing set its message
        ' comes first.
        oControl.KillSavedProcessIDs()
        Assert.False(oControl.Success)
        Assert.StartsWith("Missing property: ProcessName in class: clsLibraryEFT", oControl.LastErrorText)
        oControl.ProcessName = "sleep"
        ' With ProcessName set, the missing database path and table are reported next, and the
        ' list comes back as Nothing.
        Assert.Null(oControl.GetProcessIDListDB())
        Assert.StartsWith("Missing property: ControlDBPathAndFile and/or ControlDBTable", oControl.LastErrorText)
        oControl.ControlDBPathAndFile = "/no/such/Workspace.mde"
        oControl.ControlDBTable = "tblProcessIDs"
        oControl.KillSavedProcessIDs()
        Assert.False(oControl.Success)
        ' A missing database file is reported as fixed text, a line break, then the path.
        Assert.Equal("File does NOT exist!" & Environment.NewLine & "/no/such/Workspace.mde", oControl.LastErrorText)
    End Sub
End Class
