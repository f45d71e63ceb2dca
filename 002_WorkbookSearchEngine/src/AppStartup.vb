' Starts the workbook search application and runs its main form only after every start-up check
' passes. It first trims the error and app logs to the current day, validates the DeployLX license
' and refuses to run from a non-local drive. It then checks a stored license-disabled answer and,
' if the website replies, this run's answer, confirms the workspace database exists and clears
' saved Excel process IDs. The drive, license and workspace checks each show a message and return
' before frmMain opens. ApplicationState receives the folder, license checker, Office flags and
' workspace path that the rest of the program reads.
Imports clsLibraryEFT
Imports System.IO
Module AppStartup
  Friend Const AppName As String = "WorkbookSearchEngine"
  Friend Const LastWebResponseTableName As String = "tblLastWebResponse"
  ''' <summary>
  ''' The stored web response is upper-cased before it is compared with this marker, so the marker
  ''' must stay all upper case or it can never match.
  ''' </summary>
  Friend Const DisabledLicenseMarker As String = "<~DISABLED~>" 'DO NOT EVER CHANGE!!!!!

  Friend ConfigPath As String
  Friend ConnectionLabel As String
  Friend ErrorTitle As String

  ''' <summary>
  ''' Main only forwards to RunApplication; STAThread is needed because the process hosts Windows
  ''' Forms and Office COM automation.
  ''' </summary>
  <STAThread()> _
  Public Sub Main()
    RunApplication()
  End Sub

  ''' <summary>
  ''' MAIN ENTRY POINT of application searches Excel Workbooks for phrases.
  ''' </summary>
  <STAThread()> _
  Public Sub RunApplication()
    Dim bLicenseIsDisabled As Boolean
    Dim oAppLog As AppLog = Nothing
    Dim oAutomationControl As clsLibraryEFT.AutomationControl
    Dim oErrorLog As ErrorLog = Nothing
    Dim fiLogFile As System.IO.FileInfo
    Dim fiExecutingAssembly As System.IO.FileInfo
    Dim licenseInfo As clsLicense.License
    Dim oLicensingHelper As LicensingHelper
    Dim oUsageLogging As UsageLogging
    Dim objUtilities As clsLibraryEFT.Utilities
    Dim sAppPathRoot As String
    Dim ttTimeResponseText As String
    Dim sCustomerInfo As String
    Dim sErrorMsg As String = ""
    Dim sExecutingAssemblyPath As String
    Dim sAppLoggingPathAndFile As String
    Dim sErrorLoggingPathAndFile As String
    Dim sMachineName As String = ""
    Dim Ex As DeployLX.Licensing.v3.NoLicenseException

    ' ApplicationFolder is set before the Try block, so the drive check and the workspace path
    ' below can both rely on it.
    sExecutingAssemblyPath = System.Reflection.Assembly.GetExecutingAssembly.Location
    fiExecutingAssembly = My.Computer.FileSystem.GetFileInfo(sExecutingAssemblyPath)
    ApplicationState.ApplicationFolder = fiExecutingAssembly.DirectoryName

    Try
      objUtilities = New clsLibraryEFT.Utilities
      oErrorLog = New ErrorLog()
      sErrorLoggingPathAndFile = oErrorLog.LogPathAndFileName
      If System.IO.File.Exists(path:=sErrorLoggingPathAndFile) Then
        fiLogFile = New System.IO.FileInfo(fileName:=sErrorLoggingPathAndFile)
        ' A log is deleted when its last write falls on an earlier calendar day, so each log holds
        ' only today's entries; one written yesterday at 23:59 is removed, one written today at
        ' 00:01 is kept.
        If System.DateTime.Compare(t1:=fiLogFile.LastWriteTime.Date, t2:=System.DateTime.Today) <> 0 Then
          System.IO.File.Delete(path:=sErrorLoggingPathAndFile)
        End If
      End If
      ' This handler is added before Application.Run, so unhandled exceptions on the form's UI
      ' thread reach LastChanceErrorHandlerForm.
      AddHandler System.Windows.Forms.Application.ThreadException, AddressOf objUtilities.LastChanceErrorHandlerForm
      oAppLog = New clsLibraryEFT.AppLog()
      sAppLoggingPathAndFile = oAppLog.LogPathAndFileName
      If System.IO.File.Exists(path:=sAppLoggingPathAndFile) Then
        fiLogFile = New System.IO.FileInfo(fileName:=sAppLoggingPathAndFile)
        If System.DateTime.Compare(t1:=fiLogFile.LastWriteTime.Date, t2:=System.DateTime.Today) <> 0 Then
          System.IO.File.Delete(path:=sAppLoggingPathAndFile)
        End If
      End If

      ApplicationState.LicenseChecker = New DeployLXLicenseCheck()
      ' Validate runs before anything reads LicenseChecker; a NoLicenseException from here or
      ' later is caught by the first Catch clause below.
      ApplicationState.LicenseChecker.Validate()
      sMachineName = System.Environment.MachineName.ToUpper
      ApplicationState.IsOffice2003Present = WorkbookReviewer.IsOffice2003Installed()
      ApplicationState.IsOffice2007Present = WorkbookReviewer.IsOffice2007Installed()

      ' For a folder such as D:\Tools\WSE the root is D:\, which is the drive named in the
      ' message.
      sAppPathRoot = System.IO.Path.GetPathRoot(path:=ApplicationState.ApplicationFolder)
      If Not objUtilities.DriveIsLocal(ApplicationState.ApplicationFolder) Then
        sErrorMsg = String.Concat("Drive '", sAppPathRoot, "' is not a local drive; this software must be run from a local hard drive; please email " & ApplicationState.SupportEmail & " for assistance!", System.Environment.NewLine, System.Environment.NewLine, _
                     "A copy of this message can be found in the log file:", System.Environment.NewLine, oAppLog.LogPathAndFileName)
        ' The message is written to the app log before the dialog, so the log path the dialog
        ' quotes already holds the text.
        oAppLog.Write(sErrorMsg, True)
        Call objUtilities.SystemMessage(sErrorMsg, clsLibraryEFT.Utilities.MsgTitle.CantStartSoftware, _
                                        System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, _
                                        System.Windows.Forms.MessageBoxDefaultButton.Button1, False, _
                                        "Software Must Be On Local Drive!")
        Return
      End If

      oUsageLogging = New UsageLogging()
      licenseInfo = New clsLicense.License()
      oLicensingHelper = New LicensingHelper()
      ' Every value except CopyID gets a trailing newline, so each label starts its own line, for
      ' example "Customer Name: X", then "Customer ID: Y", through "Copy ID: Z".
      sCustomerInfo = String.Format("Customer Name: {0}Customer ID: {1}Product Name: {2}Product ID: {3}Copy ID: {4}", New Object() { _
                                    String.Concat(licenseInfo.CustomerName, System.Environment.NewLine), _
                                    String.Concat(licenseInfo.CustomerID, System.Environment.NewLine), _
                                    String.Concat(licenseInfo.ProductName, System.Environment.NewLine), _
                                    String.Concat(licenseInfo.ProductID, System.Environment.NewLine), _
                                    licenseInfo.CopyID})
      With oUsageLogging
        .CustomerID = licenseInfo.CustomerID
        .ProductID = licenseInfo.ProductID
        .CopyID = licenseInfo.CopyID
        ' Trial licenses have no serial number, so only non-trial runs append it to MiscInfo.
        If ApplicationState.LicenseChecker.IsTrial = True Then
          .MiscInfo = String.Concat(licenseInfo.CustomerName, " / ", licenseInfo.ProductName)
        Else
          .MiscInfo = String.Concat(licenseInfo.CustomerName, " / ", licenseInfo.ProductName, " / ", ApplicationState.LicenseChecker.GetSerialNumber)
        End If
      End With

      ' Reads the answer saved from an earlier run; a read failure stops start-up before any usage
      ' is logged.
      ttTimeResponseText = oLicensingHelper.ReadLastWebResponse()
      If oLicensingHelper.Success = False AndAlso oLicensingHelper.Success = False Then
        sErrorMsg = oLicensingHelper.LastErrorText
        ReportLicensingFailure(sErrorMsg, sCustomerInfo, oAppLog)
        Return
      Else
        ' Upper-casing the stored text makes the comparison ignore case, so a stored
        ' "<~disabled~>" also counts as disabled.
        If ttTimeResponseText.ToUpper = DisabledLicenseMarker Then
          bLicenseIsDisabled = True
        Else
          bLicenseIsDisabled = False
        End If
      End If

      oUsageLogging.Log_Product_Usage()
      If oUsageLogging.Success AndAlso oUsageLogging.WebsiteResponded Then
        ' The new response is saved so the next start-up can still decide when the website does
        ' not answer.
        oLicensingHelper.WriteLastWebResponse(oUsageLogging.WebSiteResponse)
        If oLicensingHelper.Success = False AndAlso oLicensingHelper.Success = False Then
          sErrorMsg = oLicensingHelper.LastErrorText
          ReportLicensingFailure(sErrorMsg, sCustomerInfo, oAppLog)
          Return
        Else
          ' The live answer replaces the stored one only after it has been saved without error.
          bLicenseIsDisabled = oUsageLogging.LicenseDisabled
        End If
      End If

      ' The exit decision uses the stored answer, replaced by this run's answer when the website responded.
      If bLicenseIsDisabled = True Then
        sErrorMsg = "The software license for this product has been disabled!"
        ReportLicensingFailure(sErrorMsg, sCustomerInfo, oAppLog)
        Return
      End If

      ' For a folder C:\Apps\WSE this gives C:\Apps\WSE\Workspace.mde.
      ApplicationState.WorkspacePath = String.Concat(ApplicationState.ApplicationFolder, "\" & ApplicationState.WorkspaceFileName)
      If Not System.IO.File.Exists(path:=ApplicationState.WorkspacePath) Then
        sErrorMsg = String.Concat("Required Component Missing; please re-install software!", _
                                  System.Environment.NewLine, _
                                  "Component: " & ApplicationState.WorkspaceFileName)
        Call objUtilities.SystemMessage(sErrorMsg, _
                            clsLibraryEFT.Utilities.MsgTitle.CantStartSoftware, _
                            System.Windows.Forms.MessageBoxButtons.OK, _
                            System.Windows.Forms.MessageBoxIcon.Error, _
                            System.Windows.Forms.MessageBoxDefaultButton.Button1, _
                            False, _
                            "Can't Start Software")
        Return
      End If

      oAutomationControl = New clsLibraryEFT.AutomationControl
      oAutomationControl.ControlDBPathAndFile = ApplicationState.WorkspacePath
      oAutomationControl.ControlDBTable = ApplicationState.ProcessIdTableName
      oAutomationControl.ProcessName = ApplicationState.ExcelProcessName
      ' Runs before frmMain opens, using the workspace database and the process-ID table named in
      ' ApplicationState; a failure is raised as an exception so the general Catch logs it and
      ' start-up stops.
      oAutomationControl.KillSavedProcessIDs()
      If Not oAutomationControl.Success Then
        Throw New System.Exception(message:=oAutomationControl.LastErrorText)
      End If
      oAutomationControl = Nothing

      sErrorMsg = String.Concat(AppName & " begun on machine: ", sMachineName, ".")
      oAppLog.Write(sErrorMsg, True)
      ' Application.Run blocks until frmMain closes, so the completion line is logged only after a
      ' normal close.
      Application.Run(mainForm:=New frmMain())
      sErrorMsg = AppName & " successfully completed."
      oAppLog.Write(sErrorMsg, True)
    Catch eEX As DeployLX.Licensing.v3.NoLicenseException
      Ex = eEX
    Catch exError As Exception
      ' Any other exception is written to the error log and then passed on to the caller.
      oErrorLog.LogException(exError, Nothing, False)
      Throw exError
    End Try
  End Sub

  ''' <summary>
  ''' Builds one licensing error text and always shows it in a dialog; when an AppLog is given it
  ''' also writes that text to the log.
  ''' </summary>
  Private Sub ReportLicensingFailure(ByVal sErrorMsg As String, ByVal sCustomerInfo As String, Optional ByVal oAppLog As AppLog = Nothing)
    Dim objUtilities As clsLibraryEFT.Utilities
    Dim sFullMessage As String
    Dim sHelpEmailAddress As String
    Dim sLogFileMessage As String
    Dim sMessage As String

    objUtilities = New clsLibraryEFT.Utilities
    sHelpEmailAddress = My.Settings.cfgHelpEmailAddress

    ' Nothing or an empty message falls back to a generic license-validation message.
    If sErrorMsg Is Nothing OrElse sErrorMsg.Length = 0 Then
      sMessage = "Problem validating license!"
    Else
      sMessage = sErrorMsg
    End If
    If oAppLog Is Nothing Then
      sFullMessage = String.Concat(sMessage, System.Environment.NewLine, _
                                   "Re-Install application or Email: ", sHelpEmailAddress, " for assistance!", _
                                   System.Environment.NewLine, System.Environment.NewLine, _
                                   "Note: Please include the information below with any correspondance:", System.Environment.NewLine, System.Environment.NewLine, sCustomerInfo)
    Else
      sFullMessage = String.Concat(sMessage, System.Environment.NewLine, _
                           "Re-Install application or Email: ", sHelpEmailAddress, " for assistance!", _
                           System.Environment.NewLine, System.Environment.NewLine, _
                           "Note: Please include the information below with any correspondance:", System.Environment.NewLine, System.Environment.NewLine, sCustomerInfo, _
                           System.Environment.NewLine, System.Environment.NewLine, "A copy of this message can be found in the log file:", System.Environment.NewLine, oAppLog.LogPathAndFileName)
      ' The logged copy leaves out the log-path paragraph that the dialog adds, since it is
      ' already inside that file.
      sLogFileMessage = String.Concat(sMessage, System.Environment.NewLine, _
                              "Re-Install application or Email: ", sHelpEmailAddress, " for assistance!", _
                              System.Environment.NewLine, System.Environment.NewLine, _
                              "Note: Please include the information below with any correspondance:", System.Environment.NewLine, System.Environment.NewLine, sCustomerInfo)
      oAppLog.Write(sLogFileMessage, True)
    End If
    Call objUtilities.SystemMessage(sFullMessage, clsLibraryEFT.Utilities.MsgTitle.CantStartSoftware, _
          System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, _
          System.Windows.Forms.MessageBoxDefaultButton.Button1, _
          False, "Licensing Failure Message")
  End Sub
End Module
