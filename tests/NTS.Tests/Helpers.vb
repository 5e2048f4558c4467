Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Threading.Tasks

' The tests share NTS's module state, the console and one display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Child processes, windows and the update host, for the tests.</summary>
Module Helpers
    Public ReadOnly TestFolder As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>Runs a program of the test folder under Mono; http_proxy points at proxyPort.</summary>
    Function StartProgram(ByVal program As String, ByVal arguments As String, ByVal proxyPort As Integer) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(TestFolder, program) & """ " & arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & proxyPort
        Return Process.Start(info)
    End Function

    ''' <summary>Waits up to the time limit for the process to end, and ends it by its id if it has not.</summary>
    Function EndsWithin(ByVal child As Process, ByVal seconds As Integer) As Boolean
        EndsWithin = child.WaitForExit(seconds * 1000)
        If Not EndsWithin Then Process.GetProcessById(child.Id).Kill()
    End Function

    Function RunTool(ByVal program As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(program, arguments)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using tool As Process = Process.Start(info)
            Dim output As Threading.Tasks.Task(Of String) = tool.StandardOutput.ReadToEndAsync()
            EndsWithin(tool, 10)
            Return output.Result
        End Using
    End Function

    ''' <summary>The id of the first window with this exact title, or "" when none comes in time.</summary>
    Function WaitForWindow(ByVal title As String, Optional ByVal seconds As Integer = 30) As String
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do
            Dim found As String = RunTool("xdotool", "search --onlyvisible --name ""^" & title & "$""").Split(ChrW(10))(0).Trim()
            If found <> "" Then Return found
            Thread.Sleep(200)
        Loop While Now < deadline
        Return ""
    End Function

    Function AnswerDialog(ByVal title As String, ByVal key As String) As Boolean
        Dim window As String = WaitForWindow(title)
        If window <> "" Then RunTool("xdotool", "key --window " & window & " " & key)
        Return window <> ""
    End Function

    Sub ClickWindow(ByVal title As String, ByVal x As Integer, ByVal y As Integer)
        RunTool("xdotool", "mousemove --window " & WaitForWindow(title) & " " & x & " " & y & " click 1")
    End Sub

    Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Makes the main window in this process, as at a fresh start with no update host reachable.</summary>
    Function OpenMainWindow() As NTSForm
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & FreePort())
        UpgradeAvailable = False
        Return New NTSForm
    End Function

    ''' <summary>
    ''' Clicks in this process while another thread answers the dialog of this title with the key.
    ''' False where it never came or another dialog followed; that one is closed with Escape, which
    ''' answers no dialog with Yes, so that the click returns.
    ''' </summary>
    Function ClickAnswering(ByVal item As MenuItem, ByVal title As String, ByVal key As String) As Boolean
        Dim clicked As New ManualResetEventSlim
        Dim answered As Task(Of Boolean) = Task.Run(
            Function()
                Dim expected As Boolean = AnswerDialog(title, key)
                Do Until clicked.Wait(2000)
                    expected = False
                    For Each window As String In RunTool("xdotool", "search --onlyvisible --name ""^(NTS   V1.0.0|Application Version Check)$""").Split(ChrW(10))
                        If window <> "" Then RunTool("xdotool", "key --window " & window & " Escape")
                    Next
                Loop
                Return expected
            End Function)
        item.PerformClick()
        clicked.Set()
        Return answered.Result
    End Function
End Module

''' <summary>The update host's stand-in serving a copy of its site, with NTS.xml at a given version.</summary>
Class UpdateHost
    Implements IDisposable
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Site As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly mServer As Process

    Sub New(ByVal version As String, Optional ByVal credentials As String = "")
        Dim shipped As String = Path.Combine(TestFolder, "../../../../../stubs/UpdateServer/site/UpgradeAgent")
        Directory.CreateDirectory(Path.Combine(Site, "UpgradeAgent"))
        For Each shippedFile As String In Directory.GetFiles(shipped)
            File.Copy(shippedFile, Path.Combine(Site, "UpgradeAgent", Path.GetFileName(shippedFile)))
        Next
        File.WriteAllText(Path.Combine(Site, "UpgradeAgent/NTS.msi"), "NTS installer " & version)
        SetVersion(version)
        mServer = StartProgram("UpdateServer.exe", Port & " """ & Site & """ " & credentials, 0)
        mServer.StandardOutput.ReadLine()
    End Sub

    Sub SetVersion(ByVal version As String)
        File.WriteAllText(Path.Combine(Site, "UpgradeAgent/NTS.xml"), "<?xml version=""1.0""?><upgradeagent><title>NTS</title><version>" & version & _
            "</version><url>http://updates.example/UpgradeAgent/NTS.msi</url></upgradeagent>")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        EndsWithin(mServer, 0)
        Directory.Delete(Site, True)
    End Sub
End Class
