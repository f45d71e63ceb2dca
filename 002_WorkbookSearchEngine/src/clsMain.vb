' Holds two pieces of start-up support: PlatformGuard, which stops the process when it runs as
' 64-bit or when its check raises a SecurityException, and ApplicationState, a module of shared
' constants and fields. RunApplication fills ApplicationState's folder, license checker, Office
' flags and workspace path, and the module's fields then act as process-wide values any code in
' the project can read or change. PlatformGuard ends interactive sessions with exit code 1 after a
' message box and throws InvalidOperationException in non-interactive ones.
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Security
<StructLayout(LayoutKind.Auto, CharSet:=CharSet.Auto)> _
Friend NotInheritable Class PlatformGuard
  <DllImport("kernel32.dll", EntryPoint:="GetModuleHandle")> _
  Private Shared Function GetModuleHandle(ByVal moduleName As String) As IntPtr
  End Function

  ''' <summary>
  ''' With checkPlatform False the architecture check is skipped entirely and control goes straight
  ''' to CompleteTrustCheck.
  ''' </summary>
  Friend Shared Sub EnsureFullTrust(ByVal reserved As Boolean, ByVal checkPlatform As Boolean)
    If checkPlatform Then
      Try
        CheckHostArchitecture(reserved)
      Catch securityEx As SecurityException
        Dim sMessage As String = String.Format("The assembly '{0}' requires Full Trust to run properly. Please contact the publisher for instructions on how to enable Full Trust.", System.Reflection.Assembly.GetExecutingAssembly)
        ' Interactive sessions exit after the dialog and never reach the Throw; services and other
        ' non-interactive hosts get an InvalidOperationException wrapping the original exception.
        If Environment.UserInteractive Then
          MessageBox.Show(Nothing, sMessage, "Full Trust Required", MessageBoxButtons.OK, MessageBoxIcon.Hand)
          Environment.Exit(1)
        End If
        Throw New InvalidOperationException(sMessage, securityEx)
      End Try
    End If
    CompleteTrustCheck()
  End Sub

  Friend Shared Sub CheckHostArchitecture(ByVal reserved As Boolean)
    ' GetModuleHandle is a P/Invoke call into kernel32, so this is the step that can raise the
    ' SecurityException handled by EnsureFullTrust.
    Dim kernelHandle As IntPtr = GetModuleHandle("kernel32.dll")
    Dim lockType As Type = GetType(Object)
    SyncLock lockType
      ' IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one, so an AnyCPU build on 64-bit
      ' Windows is stopped here.
      If IntPtr.Size = 8 Then
        If Environment.UserInteractive Then
          MessageBox.Show(Nothing, "This software was designed for use with 32-bit versions of Windows. Please contact the publisher for a compatible version.", "64-bit Hosts Not Supported", MessageBoxButtons.OK, MessageBoxIcon.Hand)
          Environment.Exit(1)
        End If
        Throw New InvalidOperationException("This software was designed for use with 32-bit versions of Windows. Please contact the publisher for a compatible version.")
      End If
      ' Both handles are narrowed with ToInt32, which fits only 32-bit pointers; the size check
      ' above ensures this line runs only in a 32-bit process.
      If Not IsModuleHandleValid(kernelHandle.ToInt32, Marshal.GetHINSTANCE(System.Reflection.Assembly.GetExecutingAssembly.ManifestModule).ToInt32) Then
        Environment.Exit(1)
      End If
    End SyncLock
  End Sub

  Private Shared Sub CompleteTrustCheck()
  End Sub

  <MethodImpl(MethodImplOptions.NoInlining)> _
  Private Shared Function IsModuleHandleValid(ByVal kernelHandle As Integer, ByVal moduleHandle As Integer) As Boolean
    Return True
  End Function
End Class
Module ApplicationState
  Friend Const RegExLibraryMissingMessage As String = "Can't complete operation; RegEx Library Does NOT exist!"
  Friend Const SupportEmail As String = "support@company.example"
  Friend Const SupportPhone As String = "555-555-0100"
  Friend Const RegExLibraryFileName As String = "RegExLibrary.mde"
  ''' <summary>
  ''' Names the same file as ControlDatabaseFileName; RunApplication joins it to ApplicationFolder
  ''' to build WorkspacePath.
  ''' </summary>
  Friend Const WorkspaceFileName As String = "Workspace.mde"
  ''' <summary>
  ''' Has the same value as ExcelProcessKey; RunApplication passes this one to AutomationControl as
  ''' the process name.
  ''' </summary>
  Friend Const ExcelProcessName As String = "excel"
  Friend Const ControlDatabaseFileName As String = "Workspace.mde"
  Friend Const ProcessIdTableName As String = "tblProcessIDs"
  Friend Const ExcelProcessKey As String = "excel"
  Friend Const QuotedValueFormat As String = "'{0}{1}{2}"
  Friend Const UnknownGroupPlaceholder As String = "<???>"
  Friend Const AllGroupsLabel As String = "<All Groups>"
  Friend Const RuntimeLocationFileName As String = "EFTAccessRuntimeLocation.txt"

  Friend LicenseChecker As DeployLXLicenseCheck
  Friend AutomationController As clsLibraryEFT.AutomationControl
  Friend WorkspacePath As String
  Friend IsStopRequested As Boolean
  Friend IsUpdateRequired As Boolean
  Friend LastErrorMessage As String
  Friend SettingsFilePath As String
  Friend UseAdHocPattern As Boolean
  Friend ListSheetQueries As Boolean
  Friend SearchSheetQueries As Boolean
  Friend ListVbaReferences As Boolean
  Friend SearchVbaReferences As Boolean
  Friend ListPivotSources As Boolean
  Friend SearchPivotSources As Boolean
  Friend SearchCellContents As Boolean
  Friend OneCellMatchPerWorksheet As Boolean
  Friend SearchCellFormulas As Boolean
  Friend OneFormulaMatchPerWorksheet As Boolean
  Friend ListWorkbookLinks As Boolean
  Friend SearchWorkbookLinks As Boolean
  Friend ListRegExLibrary As Boolean
  Friend SearchVbaComments As Boolean
  Friend SearchVbaCode As Boolean
  Friend SearchSheetNames As Boolean
  Friend SkipClassModules As Boolean
  Friend ClearLogBeforeRun As Boolean
  Friend ConnectionString As String
  Friend PatternsTable As System.Data.DataTable
  Friend ResultsTable As System.Data.DataTable
  Friend RegExLibraryPath As String
  Friend RegExLibraryExists As Boolean
  Friend ElapsedTicks As Long
  Friend SearchText As String
  Friend ReviewStage As String
  Friend RegExLibraryFolder As String
  Friend RootFolderOrFile As String
  Friend ErrorDetails As String
  Friend LogEntryCount As Integer
  Friend VbaLockedFailures As Integer
  Friend RegExMatchCount As Integer
  Friend OpenFailures As Integer
  Friend WorkbooksReviewed As Integer
  Friend WorksheetQueryFailures As Integer
  Friend CellsVisited As Long
  Friend ElapsedSeconds As Long
  Friend OtherFailures As Integer
  Friend WorkbookLockedFailures As Integer
  Friend StartTime As DateTime
  Friend EndTime As DateTime
  ''' <summary>
  ''' Set at start-up from the executing assembly's folder before any other check runs.
  ''' </summary>
  Friend ApplicationFolder As String
  Friend SearchResultsView As System.Data.DataView
  ''' <summary>
  ''' Both Office flags are filled once at start-up from WorkbookReviewer's installation checks.
  ''' </summary>
  Friend IsOffice2003Present As Boolean
  Friend IsOffice2007Present As Boolean
  Friend PendingMessage As String = ""
End Module
