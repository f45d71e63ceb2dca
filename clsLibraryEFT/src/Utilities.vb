Option Explicit On

Imports System.IO
Imports System.Management
Imports System.Text.RegularExpressions

''' <summary>
''' Each instance keeps the outcome of its last zip call in Success and LastErrorText. The drive,
''' message box and process methods never change that status.
''' </summary>
Public Class Utilities

#Region "Class-level Variables"

    ''' <summary>
    ''' Unlock code for the Chilkat Zip component
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const UnlockKey As String = "YOUR_CHILKAT_UNLOCK_CODE"

    ''' <summary>
    ''' Password used for encrypted zip archives
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const ZipPassword As String = "YOUR_ZIP_PASSWORD"

    ''' <summary>
    ''' Indicates whether the last operation was successful
    ''' </summary>
    ''' <remarks></remarks>
    Friend _succeeded As Boolean

    ''' <summary>
    ''' Holds the text of the last error
    ''' </summary>
    ''' <remarks></remarks>
    Friend _errorText As String

    ''' <summary>
    ''' Holds the name used in error handling
    ''' </summary>
    ''' <remarks></remarks>
    Friend _className As String

#End Region

#Region "Constructor"

    Public Sub New()
        Dim className As Match = Nothing

        'Determine the assembly name so that it can be used in error handling
        Dim cn As String = Reflection.Assembly.GetExecutingAssembly.FullName
        Dim n As String = "^(?<ClassName>.*?),"

        className = Regex.Match(cn, n)

        If className.Success Then
            _className = className.Groups("ClassName").Value
        Else
            ' The full name is used unchanged only when it contains no comma.
            _className = cn
        End If
    End Sub

#End Region


#Region "Error Handling Routines"

    ''' <summary>
    ''' Returns the text of the last error message that occured
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property LastErrorText() As String
        Get
            Return _errorText
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the last operation was successful
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Success() As Boolean
        Get
            ' Before any zip call has been made, this is False and LastErrorText is Nothing, not
            ' an empty string.
            Return _succeeded
        End Get
    End Property

    ''' <summary>
    ''' Clears the properties that carry error status and help text
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearErrorStatus()
        Me._errorText = ""
        Me._succeeded = True
    End Sub

    ''' <summary>
    ''' Updates the internal error properties based upon the outcome of the called function.
    ''' </summary>
    ''' <param name="psProcedureName">Name of the function that triggered an error.</param>
    ''' <remarks></remarks>
    Private Sub SetErrorStatus(ByVal psProcedureName As String)
        Dim sTemp As String

        sTemp = "Problem Calling Class Method!" _
                    & Environment.NewLine _
                    & "Class: {0}" _
                    & Environment.NewLine _
                    & "Method: {1}" _
                    & Environment.NewLine _
                    & Environment.NewLine _
                    & "Notes:"

        ' {0} and {1} fill the header, for example "Class: MyLib" and "Method: CreateZipFile". The
        ' text ends in "Notes:" so callers can append detail lines after it.
        Me._errorText = String.Format(sTemp, _className, psProcedureName)
        Me._succeeded = False
    End Sub

#End Region

#Region "File Handling"

    ''' <summary>
    ''' Compresses the files in a folder into one zip file archive.
    ''' </summary>
    ''' <param name="p_sRootSourceFolder">Full path to of the root directory of the files to be zipped.</param>
    ''' <param name="p_sOutputZipPathAndFile">Full path and file name of what the resultant zip archive will be.</param>
    ''' <returns>True if successful; false if an error occured.</returns>
    ''' <remarks>Uses the new Chilkat .NET component.</remarks>
    Public Function CreateZipFile(ByVal p_sRootSourceFolder As String, _
                                  ByVal p_sOutputZipPathAndFile As String, _
                                  Optional ByVal bEncrypt As Boolean = False) As Boolean

        Dim oZip As Chilkat.Zip = Nothing
        Dim bRetVal As Boolean

        Try

            ' The status is set to failure up front, so every early Return False below leaves
            ' Success False and LastErrorText holding the header plus the appended note. Only the
            ' ClearErrorStatus call at the end marks success.
            SetErrorStatus(Reflection.MethodBase.GetCurrentMethod.Name)

            'Make sure the source folder exists
            bRetVal = My.Computer.FileSystem.DirectoryExists(p_sRootSourceFolder)
            ' A missing source folder fails before any Chilkat object is created or any file is
            ' deleted.
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & p_sRootSourceFolder & " does NOT exist!"
                Return False
            End If

            oZip = New Chilkat.Zip

            'Any string unlocks the component for the 1st 30-days.
            bRetVal = oZip.UnlockComponent(UnlockKey)
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            ' Any existing archive is removed before the new one is started, so a failure in a
            ' later step leaves no archive at that path. A missing file here is not an error.
            File.Delete(p_sOutputZipPathAndFile)

            'Specify a filename for the new zip archive
            bRetVal = oZip.NewZip(p_sOutputZipPathAndFile)
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            'Add password protection to the zip
            'Note: Not all ZIP programs support encrypted ZIP archives. However, most do.  
            'The Windows built-in ZIP tool does not yet support encrypted zip archives
            If bEncrypt = True Then
                'OK. Add/encrypt them... AES 128-bit encryption is stronger than 
                'standard PKZip encryption.          
                'To use 256-bit AES encryption, set EncryptKeyLength = 256
                oZip.Encryption = 1
                oZip.EncryptKeyLength = 128
                ' The same ZipPassword is used by ExtractZipFile, so archives written here with
                ' bEncrypt True can be read back with bEncrypted True.
                oZip.SetPassword(ZipPassword)

            Else
                'Do not compress and encrypt
                oZip.Encryption = 0
            End If

            'Add everything in the current working directory + sub-directories.
            oZip.AppendFromDir = p_sRootSourceFolder
            ' "*" with True adds every file under AppendFromDir, including subfolders.
            bRetVal = oZip.AppendFiles("*", True)
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            'Write the zip to a file
            bRetVal = oZip.WriteZipAndClose()
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            ClearErrorStatus()

            Return True

        Catch ex As Exception
            ' An exception replaces the whole error text with just the exception message, dropping
            ' the Class/Method header.
            Me._errorText = ex.Message
            Me._succeeded = False
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Extracts the files in a ZIP file to a specified folder.
    ''' </summary>
    ''' <param name="p_sZipPathAndFile">Complete path and file name of the ZIP file</param>
    ''' <param name="p_sDestinationFolder">Complete path to where the files are to be extracted to</param>
    ''' <returns>True is successful; false if an error occured.</returns>
    ''' <remarks>Uses the new Chilkat .NET component.</remarks>
    Public Function ExtractZipFile(ByVal p_sZipPathAndFile As String, _
                                   ByVal p_sDestinationFolder As String, _
                                   Optional ByVal bEncrypted As Boolean = False) As Boolean

        Dim oZip As Chilkat.Zip = Nothing
        Dim bRetVal As Boolean 'Temporary for verification

        Try

            SetErrorStatus(Reflection.MethodBase.GetCurrentMethod.Name)

            'Make sure the file exists.
            If Not My.Computer.FileSystem.FileExists(p_sZipPathAndFile) Then
                Me._errorText &= Environment.NewLine & p_sZipPathAndFile & " does NOT exist!"
                Return False
            End If

            oZip = New Chilkat.Zip

            'Any string unlocks the component for the 1st 30-days.
            bRetVal = oZip.UnlockComponent(UnlockKey)
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            ' With bEncrypted False no password is set before opening the archive.
            If bEncrypted Then oZip.SetPassword(ZipPassword)

            bRetVal = oZip.OpenZip(p_sZipPathAndFile)
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            'Extract all entries
            bRetVal = oZip.Extract(p_sDestinationFolder)
            If bRetVal = False Then
                Me._errorText &= Environment.NewLine & oZip.LastErrorText
                Return False
            End If

            ClearErrorStatus()
            Return True

        Catch ex As Exception
            Me._errorText = ex.Message
            Me._succeeded = False
            Return False
        Finally
            ' The archive is closed on every path, failed ones included.
            If oZip IsNot Nothing Then oZip.CloseZip()
        End Try


    End Function

    ''' <summary>
    ''' Determines if the specified path is on a local or network drive.
    ''' </summary>
    ''' <param name="psPathToCheck">The path for which you need to determine
    ''' if the drive is local or network.</param>
    ''' <returns>True if the drive for the specified path is a local fixed drive.</returns>
    ''' <remarks></remarks>
    Public Function DriveIsLocal(ByVal psPathToCheck As String) As Boolean
        Dim blnRetVal As Boolean = False
        Dim oDrive As DriveInfo
        Dim sDriveToCheck As String = Path.GetPathRoot(psPathToCheck)
        Dim oDrives() As DriveInfo = DriveInfo.GetDrives()

        For Each oDrive In oDrives
            ' GetPathRoot turns "C:\data\x.txt" into "C:\", which is the form DriveInfo.Name uses.
            ' A UNC path such as "\\server\share\x" or a relative path such as "data\x" matches no
            ' drive, so the result is False. A Nothing path throws on ToUpper.
            If sDriveToCheck.ToUpper = oDrive.Name.ToUpper Then
                ' Only fixed drives count as local. Removable, network, CD-ROM and RAM drives
                ' return False.
                If oDrive.DriveType = DriveType.Fixed Then
                    'This drive is a local drive.
                    blnRetVal = True
                Else
                    blnRetVal = False
                End If
                Exit For
            End If
        Next

        Return blnRetVal
    End Function

#End Region

#Region "System Message"

    ''' <summary>
    ''' Defines the title bar text of the message box represented by this class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum MsgTitle
        SystemMessage
        OperationStatus
        OperationSuccess
        OperationIncomplete
        OperationFailed
        OperationCancelled
        OperationWarning
        OperationError
        OperationInfo
        ActionVerification
        AdHocTitle
        CantStartSoftware = AdHocTitle
        Warning = OperationWarning
        [Delete] = ActionVerification
        Critical = OperationFailed
        [Error] = OperationError
        Information = OperationInfo
    End Enum

    ''' <summary>
    ''' Displays a custom message to the user and returns an enumeration.
    ''' </summary>
    ''' <param name="sMsgText">String containing the message that is to be displayed. 
    ''' Use the bar symbol "|" to break a line with another.</param>
    ''' <param name="iMsgTitle">Indicates the text to be placed on the message box title 
    ''' expresed as an enumerated constant.</param>
    ''' <param name="iMsgButtons">Indicates which buttons should be displayed on the message 
    ''' box expresed as an enumerated constant.</param>
    ''' <param name="iMsgIcon">Indicates which icon to be displayed on the message box 
    ''' expresed as an enumerated constant.</param>
    ''' <param name="iMsgDefButton">Indicates which button should be marked as the default
    ''' button, expresed as an enumerated constant.</param>
    ''' <param name="blnBeep">Indicates whether a computer's warning beep should be 
    ''' played before the message.</param>
    ''' <param name="sAdHocMsgTitle">If using the adHocTitle enumerated constant for 
    ''' the task title, specify the exact title to be displayed on the message box.</param>
    ''' <remarks>
    ''' The function will display an empty title if an invalid task value is
    ''' passed.</remarks>
    Public Function SystemMessage(ByVal sMsgText As String, _
                                  Optional ByVal iMsgTitle As MsgTitle = MsgTitle.SystemMessage, _
                                  Optional ByVal iMsgButtons As MessageBoxButtons = MessageBoxButtons.OK, _
                                  Optional ByVal iMsgIcon As MessageBoxIcon = MessageBoxIcon.None, _
                                  Optional ByVal iMsgDefButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, _
                                  Optional ByVal blnBeep As Boolean = False, _
                                  Optional ByVal sAdHocMsgTitle As String = "") As DialogResult

        Dim sMsgTitle As String = ""

        Try

            'Replace the line break symbol (|) with a new line.
            Dim sFormattedMessage As String = sMsgText.Replace("|", (Environment.NewLine))

            'Define a title based upon what task is being carried out.
            Select Case iMsgTitle
                Case MsgTitle.SystemMessage
                    sMsgTitle = "System Message"
                Case MsgTitle.OperationStatus
                    sMsgTitle = "Operation Status"
                Case MsgTitle.OperationCancelled
                    sMsgTitle = "Operation Canceled"
                Case MsgTitle.OperationError
                    sMsgTitle = "Operation Caused An Error"
                Case MsgTitle.OperationFailed
                    sMsgTitle = "Operation Failed"
                Case MsgTitle.OperationIncomplete
                    sMsgTitle = "Can't Complete Operation"
                Case MsgTitle.OperationInfo
                    sMsgTitle = "Operation Information"
                Case MsgTitle.OperationSuccess
                    sMsgTitle = "Operation Successful"
                Case MsgTitle.OperationWarning
                    sMsgTitle = "Operation Warning"
                Case MsgTitle.ActionVerification
                    sMsgTitle = "Action Verification"
                Case MsgTitle.AdHocTitle
                    ' sAdHocMsgTitle is only used for AdHocTitle. An integer outside the enum
                    ' matches no case and leaves the title empty.
                    sMsgTitle = sAdHocMsgTitle
            End Select

            'Set the icon image for warnings and errors; otherwise use
            'the one given in the call
            Dim msgBoxIcon As MessageBoxIcon
            ' Warning and Error titles always force their own icon, ignoring iMsgIcon. Every other
            ' title uses the caller's icon.
            Select Case iMsgTitle
                Case MsgTitle.OperationWarning
                    msgBoxIcon = MessageBoxIcon.Warning
                Case MsgTitle.OperationError
                    msgBoxIcon = MessageBoxIcon.Error
                Case Else
                    msgBoxIcon = iMsgIcon
            End Select

            If blnBeep Then Beep()

            ' The button the user pressed comes back as a DialogResult, for example Yes or No with
            ' YesNo buttons.
            Return MessageBox.Show(sFormattedMessage, sMsgTitle, iMsgButtons, msgBoxIcon, iMsgDefButton)

        Catch ex As Exception
            Throw ex 'Unable to display message box
        End Try

    End Function

#End Region

#Region "Application Owned Processes"

    ''' <summary>
    ''' Kills any active processes with an image name present in the StringList given 
    ''' which are owned by the given owner.
    ''' </summary>
    ''' <param name="pstrImageNameList">String array of image names.</param>
    ''' <param name="pstrOwner">String containing process owner</param>
    ''' <remarks></remarks>
    Public Sub KillOwnerProcesses(ByVal pstrImageNameList() As String, _
                                  ByVal pstrOwner As String)
        Try
            Dim ACKList As ArrayList
            ACKList = GetPIDs(pstrImageNameList, pstrOwner)

            Dim EachProc As Process
            Dim EachPID As Integer

            ' WMI process IDs are matched against the live process list, so a process that ended
            ' after the query is simply skipped.
            For Each EachProc In Process.GetProcesses()
                EachPID = EachProc.Id
                If ACKList.Contains(EachPID) Then
                    ' An exception from Kill leaves the loop at once and goes to the caller, so
                    ' matching processes later in the list are left running.
                    EachProc.Kill()
                End If
            Next
        Catch Exc As Exception
            Throw Exc
        End Try
    End Sub

    ''' <summary>
    ''' Determines if there are any of the processes given in the namelist which 
    ''' are owned by the given owner and are currently still running.
    ''' </summary>
    ''' <param name="pstrImageNameList">String array of image names.</param>
    ''' <param name="pstrOwner">String containing process owner</param>
    ''' <remarks></remarks>
    Public Function OwnerProcessIsRunning(ByVal pstrImageNameList() As String, _
                                          ByVal pstrOwner As String) As Boolean
        Try
            Dim ACKList As ArrayList
            ACKList = GetPIDs(pstrImageNameList, pstrOwner)
            Dim EachProc As Process
            Dim EachPID As Integer

            For Each EachProc In Process.GetProcesses()
                EachPID = EachProc.Id
                If ACKList.Contains(EachPID) Then
                    ' If no owned process is found, the loop ends and the function returns the
                    ' default, False.
                    Return True
                End If
            Next
        Catch Exc As Exception
            Throw Exc
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the process IDs for any processes in the first argument 
    ''' (string array of image names) which are owned by pstrOwner.
    ''' </summary>
    ''' <param name="pstrImageNameList">String array of image names.</param>
    ''' <param name="pstrOwner">String containing process owner</param>
    ''' <returns>List of process IDs</returns>
    ''' <remarks></remarks>
    Private Function GetPIDs(ByVal pstrImageNameList() As String, _
                             ByVal pstrOwner As String) As ArrayList

        ' "." addresses the local machine's WMI namespace.
        Dim ComputerName As String = "." 'Local Machine
        Dim PIDList As New ArrayList

        Dim varOwner(2) As Object
        Dim ProcessID As Integer
        Dim CIMV2SearchScope As System.Management.ManagementScope
        Dim CIMV2SearchClass As ManagementClass
        Dim CIMV2SearchProcess As ManagementObject
        Dim QPIProceses As ManagementObjectCollection
        Dim strOwnerInfo As String
        Dim strProcessName As String
        Dim strProcessID As String

        Try

            CIMV2SearchScope = New ManagementScope("\\" & ComputerName & "\root\cimv2")
            CIMV2SearchClass = New ManagementClass(CIMV2SearchScope, New _
                                                   ManagementPath("Win32_Process"), _
                                                   New ObjectGetOptions())

            QPIProceses = CIMV2SearchClass.GetInstances()

            For Each CIMV2SearchProcess In QPIProceses

                strProcessName = CIMV2SearchProcess.Properties("Name").Value.ToString().ToLower()
                ' Array.IndexOf is an exact, case-sensitive match against the lowered WMI name,
                ' which includes the extension. List entries must therefore be lower case with the
                ' extension, as in "app.exe", or they never match.
                If Array.IndexOf(pstrImageNameList, strProcessName) >= 0 Then
                    'It's one of our's, now's see if we started it...
                    CIMV2SearchProcess.InvokeMethod("GetOwner", varOwner)

                    ' When the owner cannot be read, this becomes "", which matches only an empty
                    ' pstrOwner.
                    If varOwner(0) Is Nothing Then
                        strOwnerInfo = ""
                    Else
                        strOwnerInfo = varOwner(0).ToString
                    End If
                    ' The comparison ignores case. A Nothing pstrOwner throws here.
                    If strOwnerInfo.ToLower = pstrOwner.ToLower Then
                        'It's One of Ours! Save PID Value.
                        strProcessID = CIMV2SearchProcess.Properties("Processid").Value.ToString()
                        ProcessID = CInt(strProcessID)
                        PIDList.Add(ProcessID)
                    End If

                End If

            Next

            Return PIDList

        Catch Exc As Exception
            Throw Exc
        End Try

    End Function

#End Region

#Region "Unhandled Exception Hooking"

    ''' <summary>
    ''' Last chance error handler for that event driven error trappers of console
    ''' utilities and functions carried out in the absence of a user interface.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Public Sub LastChanceErrorHandlerConsole(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim errLog As New ErrorLog
        ' ExceptionObject is typed Object, so it is cast to read the message.
        Dim ex As Exception = CType(args.ExceptionObject, Exception)
        Dim msg As String = ex.Message

        errLog.Write(("" _
                        & "Last Chance Error Handler Triggered!" _
                        & Environment.NewLine & msg), True) 'Write to the Windows event viewer
    End Sub

    ''' <summary>
    ''' Last chance error handler for applications that run using a user interface.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Public Sub LastChanceErrorHandlerForm(ByVal sender As Object, ByVal args As System.Threading.ThreadExceptionEventArgs)
        Dim errLog As New ErrorLog
        Dim msg As String = args.Exception.Message

        msg = "The last operation caused the error described below!" & Environment.NewLine & msg

        ' The event log entry is written before the dialog is shown, so the error is recorded even
        ' while the dialog is still waiting for the user.
        errLog.Write(msg, True) 'Write to the Windows event viewer
        MessageBox.Show(msg, "Last Chance Error Handler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

#End Region

End Class
