Imports System.IO
Imports System.Threading

''' <summary>
''' Checks the main window two ways. Some tests start NTS.exe as a child process and find or click
''' its windows by exact title through xdotool. Others build the form in this process with
''' OpenMainWindow and read its controls directly. Either way the proxy points at a port with
''' nothing behind it, so the update check finds no host.
''' </summary>
Public Class MainWindowTests
    <Fact>
    Public Sub StartWithNoUpdateHostOpensTheMainWindow()
        Dim nts As Process = StartProgram("NTS.exe", "", FreePort())
        Try
            Assert.NotEqual("", WaitForWindow("NTS   V1.0.0"))
            Assert.NotEqual("", WaitForWindow("Flag NTS"))
        Finally
            EndsWithin(nts, 0)
        End Try
    End Sub

    <Fact>
    Public Sub StatusPanelsShowTheCheckTheDateAndATickingClock()
        Using form As NTSForm = OpenMainWindow()
            Assert.Equal("NTS   V1.0.0", form.Text)
            Assert.Equal("Current Version", form.StatusBar1.Panels(0).Text)
            Assert.Equal(Today.ToLongDateString, form.StatusBar1.Panels(1).Text)
            ' Blanking the clock panel first means only a timer tick can fill it again within the
            ' three seconds, and DoEvents lets that tick run.
            form.StatusBar1.Panels(2).Text = ""
            Dim deadline As Date = Now.AddSeconds(3)
            Do While form.StatusBar1.Panels(2).Text = "" And Now < deadline
                Application.DoEvents()
                Thread.Sleep(50)
            Loop
            Assert.Equal(Date.Now.ToShortTimeString, form.StatusBar1.Panels(2).Text)
        End Using
    End Sub

    <Fact>
    Public Sub OnTopAndTransparentToggleWithTheirCheckMarks()
        Using form As NTSForm = OpenMainWindow()
            Assert.True(form.TopMost And form.mnuOnTop.Checked)
            form.mnuOnTop.PerformClick()
            ' Or asserts that the window property and the check mark both went off together.
            Assert.False(form.TopMost Or form.mnuOnTop.Checked)
            form.mnuOnTop.PerformClick()
            Assert.True(form.TopMost And form.mnuOnTop.Checked)

            form.mnuTransparent.PerformClick()
            Assert.Equal(0.5, form.Opacity)
            Assert.True(form.mnuTransparent.Checked)
            form.mnuTransparent.PerformClick()
            Assert.Equal(1.0, form.Opacity)
            Assert.False(form.mnuTransparent.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub ExitButtonAndFileExitEndTheProgram()
        Dim nts As Process = StartProgram("NTS.exe", "", FreePort())
        ClickWindow("Exit", 10, 10)
        Assert.True(EndsWithin(nts, 20))

        nts = StartProgram("NTS.exe", "", FreePort())
        ' The second run reaches exit through the menu: a click near the top left of the main
        ' window, then one inside the popup it opens.
        ClickWindow("NTS   V1.0.0", 15, 10)
        ClickWindow("Menu PopUp", 20, 10)
        Assert.True(EndsWithin(nts, 20))
    End Sub

    <Fact>
    Public Sub XmlSwitchWritesTheVersionFileAndEndsWithoutAWindow()
        Dim versionFile As String = Path.Combine(TestFolder, "NTS.xml")
        ' Deleting any earlier file first means the file loaded below can only come from this run.
        File.Delete(versionFile)
        Dim nts As Process = StartProgram("NTS.exe", "xml", FreePort())
        Assert.True(EndsWithin(nts, 20))
        Dim written As New Xml.XmlDocument
        written.Load(versionFile)
        Assert.Equal("NTS", written.SelectSingleNode("/upgradeagent/title").InnerText)
        Assert.Equal("1.0.0", written.SelectSingleNode("/upgradeagent/version").InnerText)
        Assert.Equal("http://updates.example/UpgradeAgent/NTS.msi", written.SelectSingleNode("/upgradeagent/url").InnerText)
    End Sub
End Class
