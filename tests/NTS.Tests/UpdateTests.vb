Imports System.IO
Imports System.Net

''' <summary>
''' Runs NTS against the local update host, whose NTS.xml carries the version each test gives it.
''' The host is reached through the child's http_proxy or, for a form in this process, through
''' WebRequest.DefaultWebProxy. Host versions below, equal to and above the program's own 1.0.0 are
''' tried.
''' </summary>
Public Class UpdateTests
    <Fact>
    Public Sub CheckUpdateTakesTheUpgradeAndTheAgentDownloadsIt()
        Using host As New UpdateHost("1.1.0")
            Dim installer As String = Path.Combine(TestFolder, "NTS.msi")
            File.Delete(installer)
            Dim nts As Process = StartProgram("NTS.exe", "CHECKUPDATE", host.Port)
            Dim answered As Boolean = AnswerDialog("Application Version Check", "Return")
            Assert.True(EndsWithin(nts, 30))
            Assert.True(answered)
            Dim deadline As Date = Now.AddSeconds(30)
            ' The agent runs after NTS ends, so the installer is awaited by polling, and the short
            ' sleep gives the download time to finish writing before the file is read.
            Do Until File.Exists(installer) OrElse Now > deadline
                Threading.Thread.Sleep(200)
            Loop
            Threading.Thread.Sleep(500)
            Assert.Equal("NTS installer 1.1.0", File.ReadAllText(installer))
        End Using
    End Sub

    <Fact>
    Public Sub UnpaidApplicationClosesAtStartWithoutItsWindow()
        Using host As New UpdateHost("1.0.0")
            Dim nts As Process = StartProgram("NTS.exe", "", host.Port)
            Dim paymentMessage As String = WaitForWindow("NTS   V1.0.0")
            ' This search omits --onlyvisible, so an empty result means no Flag NTS window exists
            ' at all while the message is up.
            Dim mainWindow As String = RunTool("xdotool", "search --name ""^Flag NTS$""")
            RunTool("xdotool", "key --window " & paymentMessage & " Return")
            Assert.True(EndsWithin(nts, 20))
            Assert.Equal("", mainWindow)
        End Using
    End Sub

    <Fact>
    Public Sub CheckForOnlineUpdatesAnswersEachVersionWithItsDialogAndStatus()
        Using form As NTSForm = OpenMainWindow(), host As New UpdateHost("1.0.0")
            ' The form was made first, behind a dead proxy, and is only now pointed at the host,
            ' so each answer below comes from the menu item and not from start-up.
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & host.Port)
            Assert.True(ClickAnswering(form.mnuChkonlineUpdate, "NTS   V1.0.0", "Return"))

            host.SetVersion("1.1.0")
            ' A newer minor version shows Application Version Check, and even after answering n
            ' the status reads Update Available.
            Assert.True(ClickAnswering(form.mnuChkonlineUpdate, "Application Version Check", "n"))
            Assert.Equal("Update Available", form.StatusBar1.Panels(0).Text)

            host.SetVersion("2.0.0")
            Assert.True(ClickAnswering(form.mnuChkonlineUpdate, "Application Version Check", "Escape"))
            Assert.Equal("Update Suggested", form.StatusBar1.Panels(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub WriteXML2StampsThisVersionIntoTheServersFileFetchedWithTheCredentials()
        Using host As New UpdateHost("0.9.0", "drafter:secret")
            WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & host.Port)
            Dim saved As String = Application.StartupPath & "\NTS.xml"
            Try
                ' With credentials set the host answers 401 to any request without them, so
                ' reading back 1.0.0 over the served 0.9.0 shows that the fetch carried them and
                ' the program stamped its own version.
                WriteXML2("http://updates.example/UpgradeAgent/", "drafter", "secret")
                Dim written As New Xml.XmlDocument
                written.Load(saved)
                Assert.Equal("1.0.0", written.SelectSingleNode("//version").InnerText)
                Assert.Equal("http://updates.example/UpgradeAgent/NTS.msi", written.SelectSingleNode("//url").InnerText)
            Finally
                File.Delete(saved)
            End Try
        End Using
    End Sub
End Class
