' Stand-in for IIS Express's command line (iisexpress /path:<folder> /port:<n>): serves the folder at the
' site's root on that port with the development server stand-in until the process is ended.
Module IisExpress
    Sub Main(args As String())
        Dim folder = "", port = 8080
        For Each a In args
            If a.StartsWith("/path:") Then folder = a.Substring(6)
            If a.StartsWith("/port:") Then port = CInt(a.Substring(6))
        Next
        Call New Microsoft.VisualStudio.WebHost.Server(port, "/", folder).Start()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
