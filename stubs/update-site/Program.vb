' Stand-in for the maker's web site, used for trying and testing the program's update check
' (http://www.toolmaker.example/Software/ADTidy/LatestVersion.txt). A tiny HTTP server on
' 127.0.0.1 that answers each request with the file at the request's path under a folder,
' whatever host the request names, so the program reaches it when started with http_proxy
' pointing here. Stop it with Ctrl+C or by killing its process.
'
'   mono UpdateSite.exe [port [folder]]     port 8080 and the www folder next to it by default
'
' A TcpListener rather than an HttpListener: Mono's HttpListener, given a 127.0.0.1 prefix,
' refuses a proxied request ("Invalid host"), and given a * prefix, listens on every address.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Sub Main(ByVal args As String())
        Dim Port As Integer = If(args.Length > 0, CInt(args(0)), 8080)
        Dim Folder As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www"))

        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("Serving " & Folder & " on http://127.0.0.1:" & Port & "/")

        Do
            Using Client As TcpClient = Listener.AcceptTcpClient(), Stream As NetworkStream = Client.GetStream()
                Dim Reader As New StreamReader(Stream, Encoding.ASCII)
                ' The request line, e.g. "GET http://www.toolmaker.example/Software/ADTidy/LatestVersion.txt HTTP/1.1"
                ' through a proxy, or "GET /Software/ADTidy/LatestVersion.txt HTTP/1.1" sent here directly.
                Dim RequestLine As String = Reader.ReadLine()
                Do While Not String.IsNullOrEmpty(Reader.ReadLine())
                Loop
                If RequestLine Is Nothing Then Continue Do
                Console.WriteLine(RequestLine)

                Dim Target As New Uri(New Uri("http://127.0.0.1/"), RequestLine.Split(" "c)(1))
                Dim FilePath As String = Path.Combine(Folder, Target.AbsolutePath.TrimStart("/"c))
                Dim Status As String = "404 Not Found"
                Dim Body As Byte() = {}
                If File.Exists(FilePath) Then
                    Status = "200 OK"
                    Body = File.ReadAllBytes(FilePath)
                End If

                Dim Head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & Status & vbCrLf & "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                Stream.Write(Head, 0, Head.Length)
                Stream.Write(Body, 0, Body.Length)
            End Using
        Loop
    End Sub

End Module
