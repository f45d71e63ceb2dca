' Keeps an error log, Err.log beside the executing assembly unless the caller gives a path whose
' directory exists, and appends framed text or exception blocks to it, reopening the file on each
' call. It can also move a file into an archive folder under an optional prefix; a failure there
' is logged to the default Err.log and then rethrown. Apart from the file name and the archive
' method, its logging members behave like those of AppLog.
Imports System.Text
Imports System.Windows.Forms

Public Class ErrorLog
    ''' <summary>
    ''' Fixed by the constructor; Write, LogException and Delete all use this path.
    ''' </summary>
    Friend ErrorLogFilePath As String

    Public Sub New()
        Dim _System_IO_FileInfo_Computer As IO.FileInfo
        Dim oAss As [Reflection].Assembly

        oAss = System.Reflection.Assembly.GetExecutingAssembly
        _System_IO_FileInfo_Computer = My.Computer.FileSystem.GetFileInfo(oAss.Location)
        ' The directory is taken first and the file name appended next, e.g. C:\App\lib.dll
        ' becomes C:\App\Err.log.
        ErrorLogFilePath = _System_IO_FileInfo_Computer.DirectoryName

        ErrorLogFilePath = ErrorLogFilePath & "\" & "Err.log"

    End Sub

    Public Sub New(ByVal pstrPathandFile As String)

        ' Falls back to the default when the directory part is missing, empty (a bare file name)
        ' or Nothing.
        If IO.Directory.Exists(IO.Path.GetDirectoryName(pstrPathandFile)) Then
            ErrorLogFilePath = pstrPathandFile
        Else
            ' open default path and file
            Dim _System_IO_FileInfo_Computer As IO.FileInfo
            Dim oAss As [Reflection].Assembly

            oAss = System.Reflection.Assembly.GetExecutingAssembly
            _System_IO_FileInfo_Computer = My.Computer.FileSystem.GetFileInfo(oAss.Location)
            ErrorLogFilePath = _System_IO_FileInfo_Computer.DirectoryName

            ErrorLogFilePath = ErrorLogFilePath & "\" & "Err.log"
        End If

    End Sub

    Public ReadOnly Property LogPathAndFileName() As String
        Get
            Return ErrorLogFilePath
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when the source file is absent. CreateDirectory also builds any missing parent
    ''' folders, and the moved file keeps its own name behind the prefix.
    ''' </summary>
    Public Sub MoveFileToArchive(ByVal pstrSourcePathAndFile As String, ByVal pstrArchivePath As String, Optional ByVal pstrPrefixText As String = "")
        ' A fresh default instance, so failures land in Err.log beside the assembly even when this
        ' instance was built with another path.
        Dim objLog As ErrorLog = New ErrorLog() ' default log
        Dim strPrefixText As String
        Try
            If IO.File.Exists(pstrSourcePathAndFile) Then
                If Not IO.Directory.Exists(pstrArchivePath) Then
                    IO.Directory.CreateDirectory(pstrArchivePath)
                End If

                Dim _System_IO_FileInfo_SourcePathAndFile As IO.FileInfo
                _System_IO_FileInfo_SourcePathAndFile = New IO.FileInfo(pstrSourcePathAndFile)

                ' Only TIMESTAMP is matched case-insensitively; any other text is used as given.
                ' For example, C:\In\data.txt with archive C:\Arc and prefix batch gives
                ' C:\Arc\batch_data.txt, while an empty prefix gives C:\Arc\data.txt.
                Select Case pstrPrefixText.ToUpper
                    Case ""
                        strPrefixText = ""
                    Case "TIMESTAMP"
                        ' Second resolution, so two moves of the same file name within one second
                        ' get the same destination and the later one replaces the earlier.
                        strPrefixText = Format(Date.Now, "yyyyMMddHHmmss") & "_"
                    Case Else
                        strPrefixText = pstrPrefixText & "_"
                End Select

                Dim strDestPathAndFile As String
                strDestPathAndFile = pstrArchivePath & "\" & strPrefixText & _System_IO_FileInfo_SourcePathAndFile.Name

                ' File.Move raises an error when the destination exists, so an older archive of
                ' that name is removed first and its content is lost.
                If IO.File.Exists(strDestPathAndFile) Then
                    ' destination file already exists - overwrite it
                    IO.File.Delete(strDestPathAndFile)
                End If

                IO.File.Move(pstrSourcePathAndFile, strDestPathAndFile)
            End If

        Catch ex As Exception
            objLog.LogException(ex)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same layout as AppLog.Write: dashed header, optional timestamp with " - ", the text, dashed
    ''' footer, in one open-write-close cycle.
    ''' </summary>
    Public Sub Write(ByVal LogEntry As String, Optional ByVal pblnAddTimestamp As Boolean = True)
        Dim sb As StringBuilder = New StringBuilder
        Try
            sb.Append(Environment.NewLine & "--------------------- Log Entry -----------------------")
            If pblnAddTimestamp Then
                sb.Append(Environment.NewLine & Date.Now.ToString & " - " & LogEntry)
            Else
                sb.Append(Environment.NewLine & LogEntry)
            End If
            sb.Append(Environment.NewLine & "-------------------------------------------------------")

            ' Open the log file for writing
            Using fsAppLog As IO.FileStream = IO.File.Open(ErrorLogFilePath, IO.FileMode.Append, IO.FileAccess.Write)
                ' Write data to the log file
                Using swAppLog As New IO.StreamWriter(fsAppLog)
                    swAppLog.Write(sb.ToString) ' to log
                End Using ' Close the file/stream
            End Using ' Close the file/stream
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Values only, one per line; a Nothing collection still produces an empty framed entry.
    ''' </summary>
    Public Sub Write(ByVal LogEntry As Collections.Specialized.NameValueCollection, Optional ByVal pblnAddTimestamp As Boolean = True)
        Try
            Dim sb As StringBuilder = New StringBuilder(250)
            Dim sKey As String

            sb.Append(Environment.NewLine & "--------------------- Log Entry -----------------------")
            If pblnAddTimestamp Then
                sb.Append(Environment.NewLine & Date.Now.ToString)
            End If
            If LogEntry IsNot Nothing Then
                For Each sKey In LogEntry
                    sb.AppendFormat("{0}{1}", Environment.NewLine, LogEntry.Get(sKey))
                Next
            End If
            sb.Append(Environment.NewLine & "-------------------------------------------------------")

            ' Open the log file for writing
            Using fsAppLog As IO.FileStream = IO.File.Open(ErrorLogFilePath, IO.FileMode.Append, IO.FileAccess.Write)
                ' Write data to the log file
                Using swAppLog As New IO.StreamWriter(fsAppLog)
                    swAppLog.Write(sb.ToString)
                End Using ' Close the file.
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub LogException(ByVal exception As System.Exception, Optional ByVal additionalInfo As Collections.Specialized.NameValueCollection = Nothing, Optional ByVal DisplayMessage As Boolean = False)
        Dim sb As StringBuilder = New StringBuilder
        Dim objUtil As Utilities = New Utilities()
        Try
            If additionalInfo IsNot Nothing Then
                Dim sKey As String
                sb.AppendFormat("{0}{1}{0}", Environment.NewLine, "******************** Exception Info *******************")
                For Each sKey In additionalInfo
                    sb.AppendFormat("{0}{1}", Environment.NewLine, additionalInfo.Get(sKey))
                Next
                sb.AppendFormat("{0}{1}{0}", Environment.NewLine, "*******************************************************")
            End If

            sb.Append(Environment.NewLine & "******************** Exception Info *******************")
            sb.Append(Environment.NewLine & exception.Message.ToString)
            sb.Append(Environment.NewLine & exception.Source)
            sb.Append(Environment.NewLine & exception.StackTrace)
            sb.Append(Environment.NewLine & "*******************************************************")

            ' Open the log file for writing
            Using fsAppLog As IO.FileStream = IO.File.Open(ErrorLogFilePath, IO.FileMode.Append, IO.FileAccess.Write)
                ' Write data to the log file
                Using swAppLog As New IO.StreamWriter(fsAppLog)
                    swAppLog.Write(sb.ToString)
                End Using ' Close the file.
            End Using

            ' The dialog follows the file write, so if the write throws, no dialog appears.
            If DisplayMessage Then
                Dim strMsg As String = "Check Log for details." & Environment.NewLine & sb.ToString
                objUtil.SystemMessage(strMsg, Utilities.MsgTitle.OperationError, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, True, "")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub Delete()
        Try
            ' Unlike AppLog.Delete there is no empty-path check; a missing file is left alone.
            Dim fiLogFile As New IO.FileInfo(ErrorLogFilePath)
            If fiLogFile.Exists Then
                fiLogFile.Delete()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
