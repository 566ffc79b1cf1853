' Stand-in for the maker's web site, used for trying and testing the program's update check
' (https://www.toolmaker.example/Software/ADTidy/LatestVersion.txt). A tiny web server on
' 127.0.0.1 that answers each request with the file at the request's path under a folder,
' whatever host the request names, so the program reaches it when started with http_proxy
' pointing here. An https request comes through the proxy as a CONNECT; the tunnel is answered
' with the stand-in's own self-signed certificate for www.toolmaker.example, which openssl makes
' beside UpdateSite.exe on the first start (site.pfx, and site.crt for the client to trust, e.g.
' with cert-sync --user site.crt). Stop it with Ctrl+C or by killing its process.
'
'   mono UpdateSite.exe [port [folder]]     port 8080 and the www folder next to it by default
'
' A TcpListener rather than an HttpListener: Mono's HttpListener, given a 127.0.0.1 prefix,
' refuses a proxied request ("Invalid host"), and given a * prefix, listens on every address.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Module Program

    Sub Main(ByVal args As String())
        Dim Port As Integer = If(args.Length > 0, CInt(args(0)), 8080)
        Dim Folder As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www"))
        Dim Certificate As X509Certificate2 = LoadCertificate(AppDomain.CurrentDomain.BaseDirectory)

        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Console.WriteLine("Serving " & Folder & " on http://127.0.0.1:" & Port & "/")

        Do
            Using Client As TcpClient = Listener.AcceptTcpClient(), Stream As NetworkStream = Client.GetStream()
                Try
                    Dim Channel As Stream = Stream
                    Dim Reader As New StreamReader(Channel, Encoding.ASCII)
                    ' The request line, e.g. "GET http://www.toolmaker.example/Software/ADTidy/LatestVersion.txt HTTP/1.1"
                    ' through a proxy, or "GET /Software/ADTidy/LatestVersion.txt HTTP/1.1" sent here directly
                    ' or inside a tunnel that began with "CONNECT www.toolmaker.example:443 HTTP/1.1".
                    Dim RequestLine As String = ReadRequest(Reader)
                    If RequestLine IsNot Nothing AndAlso RequestLine.StartsWith("CONNECT ") Then
                        Dim Established As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                        Stream.Write(Established, 0, Established.Length)
                        Dim Tls As New SslStream(Stream)
                        Tls.AuthenticateAsServer(Certificate)
                        Channel = Tls
                        Reader = New StreamReader(Channel, Encoding.ASCII)
                        RequestLine = ReadRequest(Reader)
                    End If
                    If RequestLine Is Nothing Then Continue Do

                    Dim Target As New Uri(New Uri("http://127.0.0.1/"), RequestLine.Split(" "c)(1))
                    Dim FilePath As String = Path.Combine(Folder, Target.AbsolutePath.TrimStart("/"c))
                    Dim Status As String = "404 Not Found"
                    Dim Body As Byte() = {}
                    If File.Exists(FilePath) Then
                        Status = "200 OK"
                        Body = File.ReadAllBytes(FilePath)
                    End If

                    Dim Head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & Status & vbCrLf & "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    Channel.Write(Head, 0, Head.Length)
                    Channel.Write(Body, 0, Body.Length)
                    Channel.Flush()
                Catch ex As Exception
                    ' A client that refuses the certificate or hangs up ends only its own connection.
                    Console.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    ''' <summary>Reads a request line and skips its headers; prints and returns the line.</summary>
    Private Function ReadRequest(ByVal Reader As StreamReader) As String
        Dim RequestLine As String = Reader.ReadLine()
        Do While Not String.IsNullOrEmpty(Reader.ReadLine())
        Loop
        Console.WriteLine(RequestLine)
        Return RequestLine
    End Function

    ''' <summary>The stand-in's certificate, made with openssl in Folder the first time.</summary>
    Private Function LoadCertificate(ByVal Folder As String) As X509Certificate2
        Dim Pfx As String = Path.Combine(Folder, "site.pfx")
        If Not File.Exists(Pfx) Then
            OpenSsl(Folder, "req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=www.toolmaker.example -addext subjectAltName=DNS:www.toolmaker.example -keyout site.key -out site.crt")
            ' Mono reads a PKCS#12 file only in the older SHA1 and 3DES form.
            OpenSsl(Folder, "pkcs12 -export -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -inkey site.key -in site.crt -out site.pfx")
        End If
        Return New X509Certificate2(Pfx, String.Empty)
    End Function

    Private Sub OpenSsl(ByVal Folder As String, ByVal Arguments As String)
        Using Tool As Process = Process.Start(New ProcessStartInfo("openssl", Arguments) With {.WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardError = True})
            Tool.StandardError.ReadToEnd()
            Tool.WaitForExit()
            If Tool.ExitCode <> 0 Then Throw New InvalidOperationException("openssl " & Arguments & " failed")
        End Using
    End Sub

End Module
