' Stand-in for the update host http://updates.example/: it serves the files of a folder on
' 127.0.0.1 by the path of each request, 404 where there is no such file.
' Usage: UpdateServer PORT FOLDER [USER:PASSWORD]; with the third argument a request without those
' credentials (HTTP Basic) gets 401. A program run with http_proxy=http://127.0.0.1:PORT sends it the
' whole address in the request line (GET http://updates.example/UpgradeAgent/NTS.xml HTTP/1.1).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module UpdateServer
    Sub Main(ByVal args() As String)
        Dim folder As String = Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Serving " & folder & " on 127.0.0.1:" & args(0))
        Do
            Try
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream)
                    Dim requestLine As String = reader.ReadLine()
                    Dim authorization As String = ""
                    Dim header As String = reader.ReadLine()
                    Do While header <> ""
                        If header.StartsWith("Authorization: Basic ", StringComparison.OrdinalIgnoreCase) Then authorization = Encoding.ASCII.GetString(Convert.FromBase64String(header.Substring(21)))
                        header = reader.ReadLine()
                    Loop
                    Dim target As String = requestLine.Split(" "c)(1)
                    If target.Contains("://") Then target = New Uri(target).AbsolutePath
                    Dim fileName As String = Path.GetFullPath(Path.Combine(folder, Uri.UnescapeDataString(target).TrimStart("/"c)))
                    Dim status As String = "404 Not Found"
                    Dim body() As Byte = Encoding.ASCII.GetBytes("Not found")
                    Dim challenge As String = ""
                    If args.Length > 2 AndAlso authorization <> args(2) Then
                        status = "401 Unauthorized"
                        body = Encoding.ASCII.GetBytes("Unauthorized")
                        challenge = "WWW-Authenticate: Basic realm=""updates""" & vbCrLf
                    ElseIf fileName.StartsWith(folder) AndAlso File.Exists(fileName) Then
                        status = "200 OK"
                        body = File.ReadAllBytes(fileName)
                    End If
                    Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & challenge & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    stream.Write(head, 0, head.Length)
                    stream.Write(body, 0, body.Length)
                    Console.WriteLine(requestLine & " -> " & status)
                End Using
            Catch ex As Exception
                Console.WriteLine("Request failed: " & ex.Message)
            End Try
        Loop
    End Sub
End Module
