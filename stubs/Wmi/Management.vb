' Stand-in for the System.Management (WMI) members that clsLibraryEFT.Utilities.GetPIDs calls; Mono's
' System.Management throws NotImplementedException. Win32_Process instances come from this machine's
' live processes: Name is the image file name, Processid the ID, GetOwner the owning user's name.
Public Class ManagementScope
    Public Sub New(ByVal path As String)
    End Sub
End Class

Public Class ManagementPath
    Public Sub New(ByVal path As String)
    End Sub
End Class

Public Class ObjectGetOptions
End Class

Public Class ManagementClass
    Public Sub New(ByVal scope As ManagementScope, ByVal path As ManagementPath, ByVal options As ObjectGetOptions)
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim oInstances As New ManagementObjectCollection
        For Each oProcess As Process In Process.GetProcesses()
            oInstances.Add(New ManagementObject(oProcess))
        Next
        Return oInstances
    End Function
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class PropertyData
    Public Property Value As Object
End Class

Public Class ManagementObject
    Private ReadOnly _processId As Integer
    Public ReadOnly Properties As New Dictionary(Of String, PropertyData)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal oProcess As Process)
        _processId = oProcess.Id
        Dim sImage As String = oProcess.ProcessName
        Try
            Dim sCommandLine As String = IO.File.ReadAllText("/proc/" & _processId & "/cmdline").Split(ChrW(0))(0)
            If sCommandLine.Length > 0 Then sImage = IO.Path.GetFileName(sCommandLine)
        Catch ex As Exception
            ' the process ended or its command line can't be read: keep its process name
        End Try
        Properties("Name") = New PropertyData With {.Value = sImage}
        Properties("Processid") = New PropertyData With {.Value = _processId}
    End Sub

    ''' <summary>
    ''' Only GetOwner is served: args(0) receives the owning user's name, or stays Nothing when the
    ''' owner can't be read. Returns 0 on success, as WMI does.
    ''' </summary>
    Public Function InvokeMethod(ByVal methodName As String, ByVal args As Object()) As Object
        If methodName <> "GetOwner" Then Throw New NotSupportedException(methodName)
        Try
            args(0) = New Mono.Unix.UnixFileInfo("/proc/" & _processId).OwnerUser.UserName
            Return 0
        Catch ex As Exception
            Return 2
        End Try
    End Function
End Class
