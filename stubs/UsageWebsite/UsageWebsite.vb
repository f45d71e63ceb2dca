' Stand-in for the usage website, which can't be had here. It listens on this machine, records each
' usage report it receives (one line each, appended to the record file) and, being a licence server,
' always answers that the licence is disabled.
' Usage: UsageWebsite.exe [prefix, default http://localhost:8085/usage/] [record file, default UsageReports.log]
Module UsageWebsite
    Private Const DisabledLicenseMarker As String = "<~DISABLED~>"

    Sub Main(ByVal args As String())
        Dim sPrefix As String = If(args.Length > 0, args(0), "http://localhost:8085/usage/")
        Dim sRecordFile As String = If(args.Length > 1, args(1), "UsageReports.log")
        Dim oListener As New Net.HttpListener
        oListener.Prefixes.Add(sPrefix)
        oListener.Start()
        Console.WriteLine("Listening on " & sPrefix)
        Do
            Dim oContext As Net.HttpListenerContext = oListener.GetContext()
            Using oReader As New StreamReader(oContext.Request.InputStream)
                File.AppendAllText(sRecordFile, oReader.ReadToEnd() & Environment.NewLine)
            End Using
            Dim aAnswer As Byte() = Text.Encoding.UTF8.GetBytes(DisabledLicenseMarker)
            oContext.Response.OutputStream.Write(aAnswer, 0, aAnswer.Length)
            oContext.Response.Close()
        Loop
    End Sub
End Module
