Imports System.IO

Public Class AutoCADTests
    ' Two typed-over dimensions, one whose override keeps the measured value, one with none, a line.
    Const Template As String = "DIMENSION,0,12.5" & vbLf & "DIMENSION,0,3 1/2" & vbLf & "DIMENSION,0,<> TYP" & vbLf & "DIMENSION,0," & vbLf & "LINE,0"

    ''' <summary>Clicks Flag NTS in a drawing opened from the template; returns what AutoCAD showed.</summary>
    Private Function FlagNTS(ByVal layer As String, ByVal color As String, ByVal clicks As Integer, ByRef status As String) As String
        Dim drawingFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim workingFolder As String = Environment.CurrentDirectory
        Dim console As TextWriter = System.Console.Out
        Dim shown As New StringWriter
        Directory.CreateDirectory(drawingFolder)
        File.WriteAllText(Path.Combine(drawingFolder, "acad.dwt"), Template)
        Environment.CurrentDirectory = drawingFolder
        System.Console.SetOut(shown)
        Try
            Using form As NTSForm = OpenMainWindow()
                form.Show()
                form.cboNTSlayer.Text = layer
                form.cboColor.Text = color
                ' Each click runs the flag pass again over the same drawing, which lets the first
                ' test show that a second pass adds nothing to an override already marked.
                For i As Integer = 1 To clicks
                    form.cmdNTS.PerformClick()
                Next
                status = form.StatusBar1.Panels(0).Text
            End Using
        Finally
            System.Console.SetOut(console)
            Environment.CurrentDirectory = workingFolder
            startup.objAcad.Quit()
            Directory.Delete(drawingFolder, True)
            ' Starting AutoCAD installs the menu beside the program, here the test host.
            File.Delete(Application.StartupPath & "\NTS.mnl")
            File.Delete(Application.StartupPath & "\NTS.mns")
        End Try
        Return shown.ToString()
    End Function

    <Fact>
    Public Sub FlagNTSMarksOnlyTypedOverDimensionsOnceAndCountsThem()
        Dim status As String = ""
        Dim shown As String = FlagNTS("NTS", "Red", 2, status)
        Assert.Equal("2 NTS Dimensions found", status)
        ' Two clicks give two Update lines per typed-over value, each with NTS only once ("12.5
        ' NTS", never "12.5 NTS NTS"), and Red arrives as colour 1.
        Assert.Equal(2, Split(shown, "Dimension ""12.5 NTS"": layer NTS, text colour 1").Length - 1)
        Assert.Equal(2, Split(shown, "Dimension ""3 1/2 NTS"": layer NTS, text colour 1").Length - 1)
        ' Four Update lines in all means the "<> TYP" dimension and the one with an empty override
        ' were never updated.
        Assert.Equal(4, Split(shown, "Dimension """).Length - 1)
    End Sub

    <Fact>
    Public Sub NoChangeAndAnEmptyColourLeaveLayerAndColourAlone()
        Dim status As String = ""
        Dim shown As String = FlagNTS("No Change", "", 1, status)
        Assert.Equal("2 NTS Dimensions found", status)
        Assert.Contains("Dimension ""12.5 NTS"": layer 0, text colour 256", shown)
        shown = FlagNTS("NTS", "No Change", 1, status)
        Assert.Contains("Dimension ""3 1/2 NTS"": layer NTS, text colour 256", shown)
    End Sub

    <Fact>
    Public Sub MenuInstallWritesLoadsAndInsertsTheMenuOnce()
        File.Delete(Path.Combine(TestFolder, "NTS.mns"))
        Dim nts As Process = StartProgram("NTS.exe", "MENUINSTALL", FreePort())
        ' Reading starts before the wait, so a full output pipe cannot stall the child until the
        ' time limit.
        Dim shown As Threading.Tasks.Task(Of String) = nts.StandardOutput.ReadToEndAsync()
        Assert.True(EndsWithin(nts, 30))
        Dim programFolder As String = TestFolder.TrimEnd("/"c)
        Assert.Equal(2, Split(shown.Result, "Menu group NTS loaded from " & programFolder & "\NTS.mns").Length)
        Assert.Contains("Command: (load """ & programFolder & "/NTS.mnl"")", shown.Result)
        ' The trailing line feed makes Help the last entry, so NTS went in just before it, at
        ' index 6.
        Assert.Contains("Menu bar: File | Edit | View | Draw | Dimension | Window | NTS | Help" & vbLf, shown.Result)
        Dim menu As String = File.ReadAllText(Path.Combine(TestFolder, "NTS.mns"))
        For Each entry As String In New String() {"***MENUGROUP=NTS", "[Start NTS]", "[Check for Online Update]", "[Unload NTS Menu]", "[eMail Technical Support]", "[About]"}
            Assert.Contains(entry, menu)
        Next
        Assert.Contains("(DEFUN C:NTS () (startapp """ & programFolder & "/NTS.exe"")(princ))", File.ReadAllText(Path.Combine(TestFolder, "NTS.mnl")))
    End Sub
End Class
