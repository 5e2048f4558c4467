' Stand-in for the upgrade agent that NTS starts when the user takes a new version. It reads the
' switches NTS passes (/R address of the new version, /L local file, /A application, /E its exe,
' /P its process id, /D), downloads /R to /L (through http_proxy where it is set) and prints what
' it did. It installs nothing.
Imports System.Net

Module UpgradeAgent
    Sub Main(ByVal args() As String)
        Dim switches As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To args.Length - 2 Step 2
            switches(args(i)) = args(i + 1)
        Next
        Console.WriteLine("Upgrading " & switches("/A") & " (" & switches("/E") & ", process " & switches("/P") & ")")
        Using client As New WebClient
            client.DownloadFile(switches("/R"), switches("/L"))
        End Using
        Console.WriteLine("Downloaded " & switches("/R") & " to " & switches("/L"))
    End Sub
End Module
