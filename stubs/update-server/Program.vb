'Stand-in for the vendor's update site (http://www.vendor.example/), which can't be had here.
'It serves a folder on 127.0.0.1 to the program, which reaches it as its HTTP proxy
'(GET http://www.vendor.example/<path> HTTP/1.1): "/" answers the connection check,
'<folder>/files_in_dir.php lists every file under that folder as date|size|relative/path<br>,
'any other path gives the file's bytes, and what isn't there gives 404.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module Program

    'update-server.exe <site folder> <port>
    Sub Main(ByVal args() As String)
        Dim listener As TcpListener = Listen(args(0), CInt(args(1)))
        Console.WriteLine("Serving " & Path.GetFullPath(args(0)) & " on " & listener.LocalEndpoint.ToString())
        Thread.Sleep(Timeout.Infinite)
    End Sub

    'Starts serving the folder at the port (0: any free one) and returns the listener
    Public Function Listen(ByVal root As String, ByVal port As Integer) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim site As String = Path.GetFullPath(root)
        Dim accepting As New Thread(Sub()
                                        Try
                                            Do
                                                Dim client As TcpClient = listener.AcceptTcpClient()
                                                ThreadPool.QueueUserWorkItem(Sub() Serve(client, site))
                                            Loop
                                        Catch ex As SocketException
                                            'listener stopped
                                        End Try
                                    End Sub)
        accepting.IsBackground = True
        accepting.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal client As TcpClient, ByVal site As String)
        Using client
            Try
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim request_line As String = reader.ReadLine()
                If request_line Is Nothing Then Return 'connected and closed without a request
                While reader.ReadLine() <> ""
                End While
                Dim status As String = "200 OK"
                Dim body() As Byte = Answer(site, request_line.Split(" "c)(1))
                If body Is Nothing Then
                    status = "404 Not Found"
                    body = Encoding.ASCII.GetBytes("Not found")
                End If
                Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            Catch ex As IOException
                'the client went away (a cancelled download): its connection is closed
            End Try
        End Using
    End Sub

    'The bytes that answer a request target (absolute, as a proxy gets it, or a path); Nothing for 404
    Public Function Answer(ByVal site As String, ByVal target As String) As Byte()
        Dim url_path As String = If(target.StartsWith("/"), target, New Uri(target).AbsolutePath)
        Dim local As String = Path.GetFullPath(Path.Combine(site, Uri.UnescapeDataString(url_path).TrimStart("/"c)))
        If Not (local & Path.DirectorySeparatorChar).StartsWith(site & Path.DirectorySeparatorChar) Then Return Nothing
        If Path.GetFileName(local) = "files_in_dir.php" Then
            Dim folder As String = Path.GetDirectoryName(local)
            If Not Directory.Exists(folder) Then Return Nothing
            Dim list As New StringBuilder("<html><body>")
            Dim files() As String = Directory.GetFiles(folder, "*", SearchOption.AllDirectories)
            Array.Sort(files, StringComparer.Ordinal)
            For Each file As String In files
                Dim info As New FileInfo(file)
                list.Append(info.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "|" & info.Length & "|" & file.Substring(folder.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c) & "<br>")
            Next
            Return Encoding.UTF8.GetBytes(list.Append("</body></html>").ToString())
        End If
        If File.Exists(local) Then Return File.ReadAllBytes(local)
        If Directory.Exists(local) Then Return Encoding.ASCII.GetBytes("<html><body>Update site</body></html>")
        Return Nothing
    End Function

End Module
