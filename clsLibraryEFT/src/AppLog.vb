' Appends framed text blocks to a plain-text log file and can delete that file. The constructor
' fixes the path once: either the caller's path or App.log beside the executing assembly. Each
' write method then reopens the file in append mode, writes one block framed by dashed or starred
' lines, and closes it, so no handle stays open between calls. Failures are rethrown to the
' caller.
Imports System.Text
Imports System.Windows.Forms

Public Class AppLog
    ''' <summary>
    ''' Set by both constructors and never changed afterwards; the write methods and Delete all act
    ''' on this path.
    ''' </summary>
    Friend AppLogFilePath As String

    ''' <summary>
    ''' For example, an assembly at C:\App\lib.dll gives C:\App\App.log.
    ''' </summary>
    Public Sub New()
        Dim fiAssemblyFile As IO.FileInfo
        Dim strAssemblyLocation As String = System.Reflection.Assembly.GetExecutingAssembly.Location

        fiAssemblyFile = My.Computer.FileSystem.GetFileInfo(strAssemblyLocation)
        Dim strDirectory As String = fiAssemblyFile.DirectoryName

        AppLogFilePath = strDirectory & "\" & "App.log"

    End Sub

    Public Sub New(ByVal pstrPathandFile As String)

        ' Only the directory part is checked, because the first append creates the file. A missing
        ' directory, a bare file name (GetDirectoryName returns an empty string) or Nothing all
        ' fall back to the default App.log.
        If IO.Directory.Exists(IO.Path.GetDirectoryName(pstrPathandFile)) Then
            AppLogFilePath = pstrPathandFile
        Else
            ' open default path and file
            Dim fiAssemblyFile As IO.FileInfo
            Dim strAssemblyLocation As String = System.Reflection.Assembly.GetExecutingAssembly.Location

            fiAssemblyFile = My.Computer.FileSystem.GetFileInfo(strAssemblyLocation)
            Dim strDirectory As String = fiAssemblyFile.DirectoryName

            AppLogFilePath = strDirectory & "\" & "App.log"
        End If

    End Sub

    Public ReadOnly Property LogPathAndFileName() As String
        Get
            Return AppLogFilePath
        End Get
    End Property

    ''' <summary>
    ''' Each line is written with a leading newline, so entries are separated by that break, not by
    ''' a trailing one. With pblnAddTimestamp the text follows the current local time in the current
    ''' culture's format plus " - ".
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
            Using fsAppLog As IO.FileStream = IO.File.Open(AppLogFilePath, IO.FileMode.Append, IO.FileAccess.Write)
                ' Write data to the log file
                Using swAppLog As New IO.StreamWriter(fsAppLog)
                    ' FileMode.Append creates a missing file and writes at its end, so earlier
                    ' entries are kept; disposing the writer flushes the text before the stream
                    ' closes.
                    swAppLog.Write(sb.ToString) ' to log
                End Using ' Close the file/stream
            End Using ' Close the file/stream
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Only the collection's values are written, one per line, not its keys; Get joins several
    ''' values under one key with commas. A Nothing collection still yields the frame and the
    ''' optional timestamp.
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
            Using fsAppLog As IO.FileStream = IO.File.Open(AppLogFilePath, IO.FileMode.Append, IO.FileAccess.Write)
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
            ' Extra values get their own starred block before the exception block; both go to the
            ' file in one append.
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
            Using fsAppLog As IO.FileStream = IO.File.Open(AppLogFilePath, IO.FileMode.Append, IO.FileAccess.Write)
                ' Write data to the log file
                Using swAppLog As New IO.StreamWriter(fsAppLog)
                    swAppLog.Write(sb.ToString)
                End Using ' Close the file.
            End Using

            ' The dialog comes only after a successful write and shows the logged text, prefixed
            ' by a pointer to the log.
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
            ' A missing file is not treated as an error.
            If AppLogFilePath.Length > 0 Then
                Dim fiLogFile As New IO.FileInfo(AppLogFilePath)
                If fiLogFile.Exists Then
                    fiLogFile.Delete()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
