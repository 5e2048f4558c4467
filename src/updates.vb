Imports System.IO
Imports System.Windows.Forms
Imports MSXML2
Module updates

    ''' <summary>
    ''' UpgradeAvailable is set by CheckOnlineUpgrade each time it reads a version document, and
    ''' CheckForNewVersion reads it back right after that call.
    ''' </summary>
    Public UpgradeAvailable, UpgradeRequired As Boolean
    ''' <summary>
    ''' Short status text written by the version check, by CheckForNewVersion in quiet mode and by
    ''' the payment message, so whichever ran last decides its value.
    ''' </summary>
    Public strStatusInfo As String
    ''' <summary>
    ''' Filled by CheckDownloadLocation and then used by CheckHaveIBeenPaid as the prefix of the
    ''' payment file URL, so CheckDownloadLocation has to run first; CheckHaveIBeenPaid may then
    ''' replace it with the downloadurl from the payment document.
    ''' </summary>
    Public strDownloadProgramLocationUrl As String

    ''' <summary>
    ''' Its result is passed to the upgrade agent after the /P switch.
    ''' </summary>
    Public Declare Function GetCurrentProcessId Lib "kernel32" () As Long
    ''' <summary>
    ''' Loads ProductName plus " download.xml" from the update server, e.g. "My App" becomes
    ''' "My%20App%20download.xml". Any load error, parse error or missing downloadurl node exits and
    ''' leaves strDownloadProgramLocationUrl unchanged.
    ''' </summary>
    Public Sub CheckDownloadLocation()
        Dim domDoc As New DOMDocument
        Dim strDownloadProgramXMLLocation As String
        strDownloadProgramXMLLocation = Application.ProductName & " download" & ".xml"
        ' InStr returns a 1-based position, so any nonzero result counts as True here.
        If InStr(strDownloadProgramXMLLocation, " ") Then
            strDownloadProgramXMLLocation = Replace(strDownloadProgramXMLLocation, " ", "%20")
        End If

        strDownloadProgramXMLLocation = "http://updates.example/UpgradeAgent/" & strDownloadProgramXMLLocation
        On Error GoTo GetOut
        ' Without async False, load would return before parsing finished and the parseError check
        ' below would not reflect the result.
        domDoc.async = False
        domDoc.load(strDownloadProgramXMLLocation)
        ' See if it didn't load.
        If domDoc.parseError.reason <> "" Then Exit Sub
        ' Read the download location.
        strDownloadProgramLocationUrl = domDoc.selectSingleNode("//downloadurl").text
GetOut:
    End Sub
    ''' <summary>
    ''' CheckOnlineUpgrade runs first, so UpgradeAvailable reflects this check. If the document
    ''' fails to load, UpgradeAvailable keeps its value from any earlier check. With bolQuiet the
    ''' result goes to strStatusInfo instead of a message box.
    ''' </summary>
    Public Sub CheckForNewVersion(ByVal bolQuiet As Boolean)
        Dim strUpgradeXMLLocation As String
        strUpgradeXMLLocation = Application.ProductName & ".xml"
        If InStr(strUpgradeXMLLocation, " ") Then
            strUpgradeXMLLocation = Replace(strUpgradeXMLLocation, " ", "%20")
        End If
        If Not CheckOnlineUpgrade("http://updates.example/UpgradeAgent/" & strUpgradeXMLLocation) And Not UpgradeAvailable Then
            If Not bolQuiet Then
                MsgBox("Update Online results: " & Chr(13) & "You have the most up to date version installed", MsgBoxStyle.Information, strProductVer)
            Else
                strStatusInfo = "Current Version"
            End If
        End If
    End Sub
    ''' <summary>
    ''' The result starts as True, so a missing or unparsable payment file leaves it True. An error
    ''' raised after the paid node was read keeps that value.
    ''' </summary>
    Public Function CheckHaveIBeenPaid() As Boolean

        Dim domDoc As New DOMDocument
        Dim strDownloadProgramXMLLocation As String
        Dim strPaidMessage As String
        CheckHaveIBeenPaid = True
        strDownloadProgramXMLLocation = Application.ProductName & " payment" & ".xml"
        If InStr(strDownloadProgramXMLLocation, " ") Then
            strDownloadProgramXMLLocation = Replace(strDownloadProgramXMLLocation, " ", "%20")
        End If

        strDownloadProgramXMLLocation = strDownloadProgramLocationUrl & strDownloadProgramXMLLocation
        On Error GoTo GetOut
        domDoc.async = False
        domDoc.load(strDownloadProgramXMLLocation)
        ' See if it didn't load.
        If domDoc.parseError.reason <> "" Then
            ' The document didn't open.
        Else
            ' Read the payment status.
            CheckHaveIBeenPaid = CType(domDoc.selectSingleNode("//paid").text, Boolean)
            strPaidMessage = domDoc.selectSingleNode("//message").text
            If strPaidMessage <> "" Then
                strStatusInfo = strPaidMessage
            End If
            strDownloadProgramLocationUrl = domDoc.selectSingleNode("//downloadurl").text
        End If
GetOut:
    End Function
    ''' <summary>
    ''' Returns True when an upgrade is mandatory, even if the user then cancels, or when the user
    ''' accepts an optional one; otherwise it returns False. When an upgrade goes ahead, it starts
    ''' the upgrade agent and ends the application.
    ''' </summary>
    Public Function CheckOnlineUpgrade(ByVal UpgradeSite As String) As Boolean

        Dim strLocalFile, pVersion As String
        Dim domDoc As New DOMDocument
        Dim upgradeloc As String
        Dim command As String
        Dim doUpgrade As Boolean = False
        Dim doRequire As Boolean = False
        Dim strCurrentVersion As String

        ' Connect to the webserver and get the xml file.
        Try
            ' Exceptions from load are swallowed; a failed load is detected through parseError
            ' instead.
            domDoc.async = False
            domDoc.load(UpgradeSite)
        Catch ex As Exception
        End Try

        ' See if it didn't load.
        If domDoc.parseError.reason <> "" Then
            ' The document didn't open.
        Else
            'we need to check the version of the program here, against the version online.
            'if they have a newer version online, then try to upgrade to that version.
            pVersion = domDoc.selectSingleNode("//version").text
            upgradeloc = domDoc.selectSingleNode("//url").text

            ' The last path segment of the url node becomes the local file name, e.g.
            ' ".../UpgradeAgent/My%20App.msi" gives StartupPath\My%20App.msi.
            strLocalFile = Trim(Application.StartupPath) & "\" & Mid(upgradeloc, InStrRev(upgradeloc, "/") + 1)
            Dim pVerMajor As Long
            ' Each version is split at its first and last dots. For example, "2.10.3" gives major
            ' 2, minor 10 and revision 3.
            pVerMajor = CType(Microsoft.VisualBasic.Left(pVersion, InStr(1, pVersion, ".") - 1), Long)
            strCurrentVersion = Application.ProductVersion
            Dim rVerMajor As Long
            rVerMajor = CType(Microsoft.VisualBasic.Left(strCurrentVersion, InStr(1, strCurrentVersion, ".") - 1), Long)
            Dim pVerMinor As Long
            pVerMinor = CType(Mid(pVersion, InStr(1, pVersion, ".") + 1, InStrRev(pVersion, ".") - InStr(1, pVersion, ".") - 1), Long)
            Dim rVerMinor As Long
            rVerMinor = CType(Mid(strCurrentVersion, InStr(1, strCurrentVersion, ".") + 1, InStrRev(strCurrentVersion, ".") - InStr(1, strCurrentVersion, ".") - 1), Long)
            Dim pVerRevision As Long
            pVerRevision = CType(Mid(pVersion, InStrRev(pVersion, ".") + 1), Long)
            Dim rVerRevision As Long
            rVerRevision = CType(Mid(strCurrentVersion, InStrRev(strCurrentVersion, ".") + 1), Long)

            ' A higher major number flags the upgrade as required. A higher minor number with an
            ' equal major flags it as optional, e.g. local 1.4.0 against server 1.5.0. Any other
            ' case leaves both flags False.
            If pVerMajor > rVerMajor Then
                doUpgrade = True
                doRequire = True
                strStatusInfo = "Update Suggested"
            ElseIf pVerMajor = rVerMajor And pVerMinor > rVerMinor Then
                doUpgrade = True
                doRequire = False
                strStatusInfo = "Update Available"
            ElseIf pVerMajor = rVerMajor And pVerMinor = rVerMinor And pVerRevision > rVerRevision Then
                doUpgrade = False
                doRequire = False
            End If
            ' This is assigned even when no branch matched, so an earlier True is cleared.
            UpgradeAvailable = doUpgrade
            If doRequire Then
                CheckOnlineUpgrade = True
                If MsgBox("An mandatory upgrade for this application is available. " & Chr(13) & _
                          "The new version will be downloaded and installed automatically for you. " & Chr(13) & _
                          "You will not be able to run this application until the upgrade has been performed.", MsgBoxStyle.OkCancel, _
                          "Application Version Check") = MsgBoxResult.Cancel Then
                    ' Cancel only skips starting the agent; the return value stays True.
                    doRequire = False
                End If
            ElseIf doUpgrade Then
                If MsgBox("An upgrade for this application is available. " & Chr(13) & Chr(13) & _
                          "Do you wish to download and install the upgrade at this time?", MsgBoxStyle.YesNo, _
                          "Application Version Check") = MsgBoxResult.Yes Then
                    CheckOnlineUpgrade = True
                    ' From here on, doRequire means "start the agent now".
                    doRequire = True
                End If
            End If

            If doRequire Then
                ' Quotes are removed from the URL and the local path so they cannot break the
                ' quoted arguments. The command passes the installer URL, the local target, the
                ' product name, this executable's path and the process id.
                command = """" & Trim(Application.StartupPath) & "\UpgradeAgent.exe"" /R """ & Replace(upgradeloc, """", "") & _
                """ /L """ & Replace(strLocalFile, """", "") & """ /A """ & Application.ProductName & """ /E """ & Application.ExecutablePath & _
                """ /P " & GetCurrentProcessId() & " /D 1"
                ' Shell the upgrade agent and quit the app
                Try
                    ' Shell returns without waiting, and the End below then terminates this
                    ' application. If Shell throws, the error is shown and the function returns
                    ' without ending.
                    Shell(command, AppWinStyle.NormalFocus, False)
                Catch ex As Exception
                    MsgBox("The upgrade agent could not be started." & Chr(13) & "Error: " & ex.Message, MsgBoxStyle.Critical, strProductVer)
                    Exit Function
                End Try
                End
            End If
        End If
        domDoc = Nothing
    End Function
    ''' <summary>
    ''' Fetches ProductName.xml from strServerLocation with a synchronous authenticated GET. The
    ''' server location must end with a separator. A status other than 200 saves nothing.
    ''' </summary>
    Public Sub WriteXML2(ByVal strServerLocation As String, ByVal strUser As String, ByVal strPassWord As String)

        Dim xhr As New XMLHTTP
        Dim domDoc As New DOMDocument

        ' Create the strings for the version.xml file
        Dim strVersionXMLLocation As String

        ' Create the string for the file location
        Dim strNowFileSpec As String
        strVersionXMLLocation = Application.ProductName & ".xml"
        If InStr(strVersionXMLLocation, " ") Then
            strVersionXMLLocation = Replace(strVersionXMLLocation, " ", "%20")
        End If
        strNowFileSpec = strServerLocation & strVersionXMLLocation

        xhr.open("GET", strNowFileSpec, False, strUser, strPassWord)
        xhr.send()

        If xhr.status = 200 Then

            ' Load the file to the domDoc object as XML.
            domDoc = xhr.responseXML

            ' Load the file synchronously.
            ' We don't want to check until its all loaded.
            domDoc.async = False
            ' The response text is parsed again here, so the parse check below applies to the text
            ' exactly as received.
            domDoc.loadXML(xhr.responseText)

            ' See if it didn't load.
            If domDoc.parseError.reason <> "" Then
                ' The document didn't open.
                GoTo CleanupAndOut
            End If
            ' The version node is overwritten with the running ProductVersion, and the file is
            ' saved under the unescaped product name.
            domDoc.selectSingleNode("//version").text = Application.ProductVersion
            domDoc.save(Application.StartupPath & "\" & Application.ProductName & ".xml")

        End If

CleanupAndOut:


        xhr = Nothing
        domDoc = Nothing

    End Sub
    ''' <summary>
    ''' Writes the descriptor that CheckOnlineUpgrade reads, with version and url elements, pointing
    ''' to ProductName.msi on the update server. File.CreateText overwrites any existing file with
    ''' the same name.
    ''' </summary>
    Public Sub Write_XML()
        Dim XMLFILENAME As String
        Dim strhighcomma As String
        Dim sw As StreamWriter

        Dim strProduct, strMSIFileName As String
        Dim strPV As String

        XMLFILENAME = Application.ProductName & ".xml"
        strhighcomma = Chr(34)

        strProduct = Application.ProductName
        strPV = Application.ProductVersion
        strMSIFileName = strProduct + ".msi"

        ' Only the file name inside the URL is escaped; the title element keeps the raw product
        ' name.
        If InStr(strMSIFileName, " ") Then
            strMSIFileName = Replace(strMSIFileName, " ", "%20")
        End If

        sw = File.CreateText(Application.StartupPath & "\" & XMLFILENAME)
        sw.WriteLine("<?xml version=" & strhighcomma & "1.0" & strhighcomma & "?>")
        sw.WriteLine("<upgradeagent>")
        sw.WriteLine("<title>" & strProduct & "</title>")
        sw.WriteLine("<version>" & strPV & "</version>")
        sw.WriteLine("<url>" & "http://updates.example/UpgradeAgent/" & strMSIFileName & "</url>")
        sw.WriteLine("</upgradeagent>")
        sw.Close()
    End Sub

End Module
