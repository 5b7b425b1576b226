' Stand-in for Microsoft.VisualStudio.WebHost.Server (Visual Studio's development web server): an ASP.NET
' host on Mono's System.Web that serves a physical folder under a virtual path on a port of this machine.
Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Web.Hosting

Namespace Microsoft.VisualStudio.WebHost
    Public Class Server
        Private ReadOnly port As Integer, virtualPath As String, physicalPath As String
        Private host As Host

        Public Sub New(port As Integer, virtualPath As String, physicalPath As String)
            Me.port = port
            Me.virtualPath = virtualPath
            Me.physicalPath = physicalPath.Replace("\"c, Path.DirectorySeparatorChar) ' Windows callers use \
        End Sub

        Public ReadOnly Property RootUrl As String
            Get
                Return "http://localhost:" & port & virtualPath.TrimEnd("/"c)
            End Get
        End Property

        Public Sub Start()
            ' Mono's ApplicationHost loads the host's assembly from the application's bin folder (Visual Studio's is in the GAC).
            Dim self = GetType(Host).Assembly.Location, copy = Path.Combine(physicalPath, "bin", Path.GetFileName(self))
            If Not File.Exists(copy) OrElse File.GetLastWriteTimeUtc(copy) < File.GetLastWriteTimeUtc(self) Then
                Directory.CreateDirectory(Path.GetDirectoryName(copy))
                File.Copy(self, copy, True)
            End If
            host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), virtualPath, physicalPath), Host)
            host.Start(port, virtualPath)
        End Sub

        Public Sub [Stop]()
            host.Stop()
        End Sub
    End Class

    ''' <summary>Lives in the application's domain: takes the requests from an HttpListener and hands them to ASP.NET.</summary>
    Public Class Host
        Inherits MarshalByRefObject
        Private listener As New HttpListener

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

        Public Sub Start(port As Integer, virtualPath As String)
            listener.Prefixes.Add("http://localhost:" & port & virtualPath.TrimEnd("/"c) & "/")
            listener.Start()
            Dim t As New Threading.Thread(
                Sub()
                    Try
                        Do
                            HttpRuntime.ProcessRequest(New Request(listener.GetContext(), virtualPath))
                        Loop
                    Catch ex As HttpListenerException ' Stop closed the listener
                    End Try
                End Sub)
            t.IsBackground = True
            t.Start()
        End Sub

        Public Sub [Stop]()
            listener.Close()
        End Sub
    End Class

    ''' <summary>One request: what ASP.NET reads comes from the listener's request, what it writes is sent at its end.</summary>
    Friend Class Request
        Inherits SimpleWorkerRequest
        Private ReadOnly c As HttpListenerContext, body As Byte(), output As New MemoryStream

        Public Sub New(c As HttpListenerContext, virtualPath As String)
            MyBase.New(Page(c, virtualPath), Query(c), Nothing)
            Me.c = c
            Dim b As New MemoryStream
            c.Request.InputStream.CopyTo(b)
            body = b.ToArray()
        End Sub

        Private Shared Function Page(c As HttpListenerContext, virtualPath As String) As String
            Dim p = c.Request.RawUrl.Split("?"c)(0)
            Return Uri.UnescapeDataString(p.Substring(Math.Min(p.Length, virtualPath.TrimEnd("/"c).Length + 1)))
        End Function

        Private Shared Function Query(c As HttpListenerContext) As String
            Dim i = c.Request.RawUrl.IndexOf("?"c)
            Return If(i < 0, "", c.Request.RawUrl.Substring(i + 1))
        End Function

        ' The whole path is the page: no path info, so files in sub-folders (IMG/…) are found.
        Public Overrides Function GetUriPath() As String
            Return Uri.UnescapeDataString(c.Request.RawUrl.Split("?"c)(0))
        End Function
        Public Overrides Function GetFilePath() As String
            Return GetUriPath()
        End Function
        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function
        Public Overrides Function GetFilePathTranslated() As String
            Return Path.Combine(GetAppPathTranslated(), GetUriPath().Substring(Math.Min(GetUriPath().Length, GetAppPath().TrimEnd("/"c).Length + 1)))
        End Function
        Public Overrides Function GetHttpVerbName() As String
            Return c.Request.HttpMethod
        End Function
        Public Overrides Function GetLocalPort() As Integer
            Return c.Request.LocalEndPoint.Port
        End Function
        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            Return c.Request.Headers(GetKnownRequestHeaderName(index))
        End Function
        Public Overrides Function GetUnknownRequestHeader(name As String) As String
            Return c.Request.Headers(name)
        End Function
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return body
        End Function
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
            c.Response.StatusCode = statusCode
            c.Response.StatusDescription = statusDescription
        End Sub
        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
            ' The listener writes length and connection headers itself.
            If Array.IndexOf({"Content-Length", "Transfer-Encoding", "Connection", "Keep-Alive"}, name) < 0 Then c.Response.AppendHeader(name, value)
        End Sub
        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            output.Write(data, 0, length)
        End Sub
        Public Overrides Sub SendResponseFromFile(filename As String, offset As Long, length As Long)
            Dim data = File.ReadAllBytes(filename)
            output.Write(data, CInt(offset), CInt(If(length < 0, data.Length - offset, length)))
        End Sub
        Public Overrides Sub FlushResponse(finalFlush As Boolean)
        End Sub
        Public Overrides Sub EndOfRequest()
            c.Response.ContentLength64 = output.Length
            c.Response.OutputStream.Write(output.ToArray(), 0, CInt(output.Length))
            c.Response.Close()
        End Sub
    End Class
End Namespace
