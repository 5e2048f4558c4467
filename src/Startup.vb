' Drives AutoCAD through its COM automation interface: it attaches to a running instance or
' launches one, makes sure a drawing is open, installs a custom pull-down menu, and marks
' dimensions whose text override hides the measured value by appending NTS. The module-level
' objAcad and Thisdrawing hold the application and active document that the other routines use.
' StartAutoCAD, CheckForAutoCAD or FlagNTSdimensions must set them before vbdPowerSet,
' sendAcadPrompt or the menu builders run. Both startup routines end by calling CreateCustomMenu,
' which writes an AutoLISP .mnl file and a .mns menu source beside the executable, loads them and
' saves every menu group.
Imports System.IO
Imports AutoCAD

Module startup
    ''' <summary>
    ''' Shared application and document handles, assigned only by the startup routines and
    ''' FlagNTSdimensions and read by every other member here.
    ''' </summary>
    Public objAcad As AcadApplication
    Public Thisdrawing As AcadDocument
    Public strFileName As String
    Public strUserName As String = SystemInformation.UserName
    Public strComputerName As String = SystemInformation.ComputerName
    Public strProductVer As String = Application.ProductName & Space(3) & "V" & Application.ProductVersion

    Public strWheel As String
    Public newSS As AcadSelectionSet
    ' True when the last StartAutoCAD launched AutoCAD itself rather than attaching to a running one.
    Public bolAcadLaunched As Boolean

    ''' <summary>
    ''' Returns a count message rather than a flag, and binds objAcad and Thisdrawing itself, so it
    ''' can run without either startup routine.
    ''' </summary>
    Function FlagNTSdimensions(ByVal strLayer As String, ByVal strColor As String) As String
        Dim Point1(2) As Double
        Dim Point2(2) As Double
        Dim FilterType(0) As Short
        Dim FilterData(0) As Object
        Dim adim As AcadDimension
        Dim intDimCounter As Integer = 0

        ' The select-all mode ignores these corner points, but the Select call still needs both
        ' arrays in its argument list.
        Point1(0) = 1 : Point1(1) = 1 : Point1(2) = 0
        Point2(0) = 2 : Point2(1) = 2 : Point2(2) = 0

        ' DXF group code 0 filters on entity type, so the set receives only dimension objects.
        FilterType(0) = 0 : FilterData(0) = "DIMENSION"

        ' try to grab the running instance of AutoCAD in case the user already has a copy running
        objAcad = GetObject(, "AutoCAD.Application")
        Thisdrawing = objAcad.ActiveDocument
        ' This only warns when a command is active; the selection below still runs afterwards.
        If Thisdrawing.GetVariable("cmdactive") = 1 Then
            MsgBox("AutoCAD is doing the ho hum thing", MsgBoxStyle.Information, strProductVer)
        End If
        ' A uniquely named set is recreated on each call, so leftovers from an earlier run cannot
        ' clash.
        newSS = vbdPowerSet("DimensionsOnly")

        ' now select all of the dimensions in the drawing
        newSS.Select(AcSelect.acSelectionSetAll, Point1, Point2, FilterType, FilterData)

        For Each adim In newSS
            ' A non-empty override without the "<>" placeholder replaces the measured value
            ' entirely, so the shown text no longer follows the geometry. Overrides containing
            ' "<>", and dimensions with no override, are skipped and not counted.
            If adim.TextOverride <> "" And Not adim.TextOverride Like "*<>*" Then
                If strColor <> "No Change" And strColor <> "" Then
                    ' Names map to AutoCAD color index numbers, 1 to 7 for the basic colors, 256
                    ' for ByLayer and 0 for ByBlock. Any unlisted name leaves the color unchanged.
                    Select Case strColor
                        Case "Red" : adim.TextColor = 1
                        Case "Yellow" : adim.TextColor = 2
                        Case "Green" : adim.TextColor = 3
                        Case "Cyan" : adim.TextColor = 4
                        Case "Blue" : adim.TextColor = 5
                        Case "Magenta" : adim.TextColor = 6
                        Case "White" : adim.TextColor = 7
                        Case "By Layer" : adim.TextColor = 256
                        Case "By Block" : adim.TextColor = 0
                    End Select
                End If
                ' The layer is added before it is assigned so that the target layer exists in the
                ' drawing.
                If strLayer <> "No Change" Then
                    Thisdrawing.Layers.Add(strLayer)
                    adim.Layer = strLayer
                End If
                ' The Like test keeps a second run from appending NTS twice, and any override
                ' already containing NTS anywhere is left as it is.
                If Not adim.TextOverride Like "*NTS*" Then
                    adim.TextOverride = adim.TextOverride & " NTS"
                End If
                intDimCounter = intDimCounter + 1
                adim.Update()
            End If
        Next
        ' The named set is deleted when the loop ends, so the next vbdPowerSet call starts from a
        ' clean name.
        newSS.Delete()
        newSS = Nothing
        ' For example, three matching dimensions give "3 NTS Dimensions found".
        Return intDimCounter & " NTS Dimensions found"
    End Function

    ''' <summary>
    ''' Needs Thisdrawing to be set. It returns a new, empty selection set under the requested name.
    ''' </summary>
    Public Function vbdPowerSet(ByVal strName As String) As AcadSelectionSet
        Dim aSet As AcadSelectionSets
        Dim tSet As AcadSelectionSet

        ' here is a simple way to make sure there is no problem with a duplicate selection set name
        ' With ACAD you could just swipe the selection set by the same name but with BricsCAD and 
        ' IntelliCAD you will get an error. So the solution is quite simple. Here I will look
        ' through all of the existing selection sets and match names with whatever we want to create
        ' if we find it then just delete the one already there, and there is no danger of getting
        ' an error
        aSet = Thisdrawing.SelectionSets
        ' Set names are unique, so the loop stops after the first match and never walks the
        ' collection after deleting from it.
        For Each tSet In aSet
            If tSet.Name = strName Then
                aSet.Item(strName).Delete()
                Exit For
            End If
        Next
        tSet = aSet.Add(strName)
        vbdPowerSet = tSet
    End Function

    ''' <summary>
    ''' The message follows a "Command: " prefix, and the second call prints a fresh "Command: "
    ''' prompt so the command line looks idle again.
    ''' </summary>
    Sub sendAcadPrompt(ByVal strMessage As String)
        Thisdrawing.Utility.Prompt(vbCrLf & "Command: " & strMessage & vbCr)
        Thisdrawing.Utility.Prompt(vbCrLf & "Command: ")
    End Sub


    ''' <summary>
    ''' StartAutoCAD already builds the menu, so this second CreateCustomMenu call finds the group
    ''' loaded and writes nothing.
    ''' </summary>
    Sub CreateSilentMenu()
        If StartAutoCAD() Then
            CreateCustomMenu(Application.ProductName)
            ' AutoCAD is closed again only if this run started it, so a session the user already
            ' had open stays running.
            If bolAcadLaunched Then objAcad.Quit()
        Else
            MsgBox("Waring AutoCAD 2000, 2002i, 2002 or 2002 is not installed" & _
                 vbCr & "The program application: " & strProductVer & " " & vbCr & "is will not run properly on this computer", _
                 MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, strProductVer)
        End If
    End Sub
    ''' <summary>
    ''' Binds only to a running instance registered under the version-specific ProgID, and never
    ''' launches AutoCAD.
    ''' </summary>
    Function CheckForAutoCAD() As Boolean
        Dim bolAnswer As Boolean = False
        ' Any error in the steps below jumps to Err_Return. If GetObject had already succeeded,
        ' bolAnswer is True there, so a later failure still returns True after the message.
        On Error GoTo Err_Return
        objAcad = GetObject(, "autocad.application.16")
        bolAnswer = True
        ' A blank drawing from acad.dwt is opened when no document exists, because ActiveDocument
        ' needs one.
        If objAcad.Documents.Count < 1 Then
            objAcad.Documents.Add("acad.dwt")
        End If
        Thisdrawing = objAcad.ActiveDocument
        Thisdrawing.SendCommand("redraw" & vbCr)
        objAcad.Visible = True
        CreateCustomMenu(Application.ProductName)
        Return bolAnswer
Err_Return:
        MsgBox(Err.Description & vbCr & vbCr & "Is AutoCAD running??", MsgBoxStyle.Critical, strProductVer)
        Err.Clear()
        Return bolAnswer
    End Function

    ''' <summary>
    ''' Sets objAcad and Thisdrawing, and sets bolAcadLaunched to True only when the instance had to
    ''' be created here.
    ''' </summary>
    Function StartAutoCAD() As Boolean
        Dim bolAnswer As Boolean = False
        bolAcadLaunched = False
        Try
            objAcad = GetObject(, "AutoCAD.Application")
            bolAnswer = True
        Catch
            Try
                ' GetObject throws when no instance is running, so the fallback creates a new one.
                objAcad = CreateObject("AutoCAD.Application", "")
                bolAnswer = True
                bolAcadLaunched = True
            Catch
                bolAnswer = False
            End Try
        End Try
        ' If both attach and launch fail, it returns False before touching objAcad.
        If Not bolAnswer Then Return bolAnswer
' The Documents call throws while AutoCAD is busy with a command. The handler asks the user to
' press ESC and jumps back, so this loop repeats until the call succeeds.
StartACADagain:
        Try
            If objAcad.Documents.Count < 1 Then objAcad.Documents.Add("acad.dwt")
        Catch
            MsgBox("An AutoCAD command is currently active" & vbCr _
            & "Please press your ESC key while in AutoCAD" & vbCr _
            & "AFTER you have pressed the ESC key in AutoCAD," & vbCr _
            & "Please press the OK button below", MsgBoxStyle.Information, strProductVer)
            GoTo StartACADagain
        End Try
        Thisdrawing = objAcad.ActiveDocument
        ' The window is maximized and shown and the drawing redrawn before the menu is built.
        objAcad.WindowState = AcWindowState.acMax
        Thisdrawing.SendCommand("redraw" & vbCr)
        objAcad.Visible = True
        CreateCustomMenu(Application.ProductName)
        Return bolAnswer
    End Function

    ''' <summary>
    ''' Builds the same menu as CreateCustomMenu but without the email item, and its unload entry is
    ''' labelled without the word Menu.
    ''' </summary>
    Sub CreateCustomMenuOri(ByVal strProgram As String)
        Dim acadMnuGroup As AcadMenuGroup
        Dim sw As StreamWriter
        Dim sw1 As StreamWriter
        Dim i As Integer
        Dim strtempcommand As String
        Dim strProgramPath As String = Application.ExecutablePath
        Dim strhighcomma As String = Chr(34)
        ' Worked example: "NTS Flag Tool" becomes "NTS_Flag_Tool", then "NTS_Flag" after the
        ' 8-character cut, and that string is the menu group name checked and loaded below.
        Dim strGroupName As String = Replace(strProgram, " ", "_")
        Dim bolProgram As Boolean
        Dim aMenuGroup As AcadMenuGroup
        Dim acadMnuGroups As AcadMenuGroups

        strGroupName = Left(strGroupName, 8)
        strGroupName = Trim(strGroupName)
        ' AutoLISP reads a backslash inside a string as an escape, so paths written into LISP or
        ' menu code use forward slashes.
        strProgramPath = Replace(strProgramPath, "\", "/")
        bolProgram = False

        ' An existing group with the same name means the menu was installed earlier, and then no
        ' files are written.
        acadMnuGroups = Thisdrawing.Application.MenuGroups
        For Each aMenuGroup In acadMnuGroups
            If aMenuGroup.Name = strGroupName Then
                bolProgram = True
            End If
        Next

        If bolProgram Then
            ' we already made this custom menu
        Else
            '  now create a simple mnl file so that we can have a menu control
            sw = File.CreateText(Application.StartupPath & "\" & strProgram & ".mnl")
            sw.WriteLine(";;;  Custom programing by Example Drafting Services")
            sw.WriteLine(";;;  Call: 1-555-0100")
            ' Defines an NTS command that starts this executable through startapp.
            sw.WriteLine("(DEFUN C:NTS () " & "(startapp " & Chr(34) & strProgramPath & Chr(34) & ")(princ))")
            sw.WriteLine("(princ " & strhighcomma & strProgram & " Custom Menu is Loaded..." & strhighcomma & ")(princ)")
            sw.Close()

            ' now must write the custom menu file...
            sendAcadPrompt("Creating Custom Menu for: " & Application.ProductName)
            sw1 = File.CreateText(Application.StartupPath & "\" & strProgram & ".mns")
            sw1.WriteLine("//")
            sw1.WriteLine("//      AutoCAD menu file - For: " & strProgram & Space(3) & "V" & Application.ProductVersion)
            sw1.WriteLine("//       Dynamically Created on: " & Format(Now(), "Long Date"))
            sw1.WriteLine("//        Custom Programming By: " & Application.CompanyName)
            sw1.WriteLine("//                         Call: 1-555-0100")
            sw1.WriteLine("//")
            sw1.WriteLine("//")
            sw1.WriteLine("***MENUGROUP=" & strGroupName)
            sw1.WriteLine("***POP14")
            sw1.WriteLine("     [" & strProgram & "]")
            sw1.WriteLine("     [--]")
            ' In menu macros ^c^c^c cancels any active command, and the trailing semicolon acts as
            ' Enter.
            sw1.WriteLine("     [Start " & strProgram & "]^c^c^c" & "(startapp " & Chr(34) & strProgramPath & Chr(34) & ")(princ);")
            sw1.WriteLine("     [Check for Online Update]^c^c^c" & "(startapp " & Chr(34) & strProgramPath & " CHECKUPDATE" & Chr(34) & ")(princ);")
            sw1.WriteLine("     [--]")
            ' ^P turns off menu echo, and the macro unloads this menu group by name.
            sw1.WriteLine("     [Unload " & strProgram & "]^C^C^C^P(command " & strhighcomma & "menuunload" & strhighcomma & " " & strhighcomma & strGroupName & strhighcomma & ");")
            sw1.WriteLine("     [--]")
            sw1.WriteLine("     [About]^c^c^c(command " & strhighcomma & "browser" & strhighcomma & " " & strhighcomma & "http://www.drafting-tools.example/articles/nts.htm" & strhighcomma & ")(princ);")
            sw1.WriteLine("//")
            sw1.WriteLine("//      End of AutoCAD menu file - For: " & strProgram)
            sw1.WriteLine("//")
            sw1.Close()

            ' The group must be loaded before Item(strGroupName) below can find it.
            objAcad.MenuGroups.Load(Application.StartupPath & "\" & strProgram & ".mns")
            ' The .mnl file is loaded by a typed command, and its backslashes are swapped after
            ' the string is built, as explained above.
            strtempcommand = "(load " & strhighcomma & Application.StartupPath & "\" & strProgram & ".mnl" & strhighcomma & ")" & vbCr
            strtempcommand = Replace(strtempcommand, "\", "/")
            Thisdrawing.SendCommand(strtempcommand)
            Thisdrawing.SendCommand("REDRAW" & vbCr)
            ' The new group is saved in compiled form before its menu is placed on the menu bar.
            objAcad.MenuGroups.Item(strGroupName).Save(AcMenuFileType.acMenuFileCompiled)
            acadMnuGroup = objAcad.MenuGroups.Item(strGroupName)
            ' Index Count - 1 inserts the menu before the last menu-bar entry.
            acadMnuGroup.Menus.InsertMenuInMenuBar(strProgram, objAcad.MenuBar.Count - 1)

            ' Every loaded group is saved in both source and compiled form, not only the new one.
            For i = 0 To objAcad.MenuGroups.Count - 1
                objAcad.MenuGroups.Item(i).Save(AcMenuFileType.acMenuFileSource)
                objAcad.MenuGroups.Item(i).Save(AcMenuFileType.acMenuFileCompiled)
            Next
        End If
        acadMnuGroups = Nothing
    End Sub

    ''' <summary>
    ''' Called by both startup routines. It needs objAcad and Thisdrawing to be set and writes its
    ''' files into the executable's folder.
    ''' </summary>
    Sub CreateCustomMenu(ByVal strProgram As String)
        Dim acadMnuGroup As AcadMenuGroup
        Dim sw As StreamWriter
        Dim sw1 As StreamWriter
        Dim i As Integer
        Dim strtempcommand As String
        Dim strProgramPath As String = Application.ExecutablePath
        Dim strhighcomma As String = Chr(34)
        Dim strGroupName As String
        Dim bolProgram As Boolean
        Dim aMenuGroup As AcadMenuGroup
        Dim acadMnuGroups As AcadMenuGroups
        ' The mailto subject carries product, version, user name and computer name, so a support
        ' message identifies the sender's setup.
        Dim strEmail As String = "mailto:Example Drafting Software Support<software@drafting-tools.example>?Subject=" & _
               Application.ProductName & Space(1) & "V" & Application.ProductVersion & Space(1) & "User: " & _
               strUserName & Space(1) & "PC: " & strComputerName

        ' This derives the same 8-character group name as the other menu builder, so either one
        ' detects a menu installed by the other.
        strGroupName = Replace(strProgram, " ", "_")
        strGroupName = Left(strGroupName, 8)
        strGroupName = Trim(strGroupName)
        strProgramPath = Replace(strProgramPath, "\", "/")
        bolProgram = False

        acadMnuGroups = Thisdrawing.Application.MenuGroups
        For Each aMenuGroup In acadMnuGroups
            If aMenuGroup.Name = strGroupName Then
                bolProgram = True
            End If
        Next

        If bolProgram Then
            ' we already made this custom menu
        Else
            '  now create a simple mnl file so that we can have a menu control
            sw = File.CreateText(Application.StartupPath & "\" & strProgram & ".mnl")
            sw.WriteLine(";;;  Custom programing by Example Drafting Services")
            sw.WriteLine(";;;  Call: 1-555-0100")
            ' The startapp path uses the forward-slash form computed above.
            sw.WriteLine("(DEFUN C:NTS () " & "(startapp " & Chr(34) & strProgramPath & Chr(34) & ")(princ))")
            sw.WriteLine("(princ " & strhighcomma & strProgram & " Custom Menu is Loaded..." & strhighcomma & ")(princ)")
            sw.Close()

            ' now must write the custom menu file...
            sendAcadPrompt("Creating Custom Menu for: " & Application.ProductName)
            sw1 = File.CreateText(Application.StartupPath & "\" & strProgram & ".mns")
            sw1.WriteLine("//")
            sw1.WriteLine("//      AutoCAD menu file - For: " & strProgram & Space(3) & "V" & Application.ProductVersion)
            sw1.WriteLine("//       Dynamically Created on: " & Format(Now(), "Long Date"))
            sw1.WriteLine("//        Custom Programming By: " & Application.CompanyName)
            sw1.WriteLine("//                         Call: 1-555-0100")
            sw1.WriteLine("//")
            sw1.WriteLine("//")
            sw1.WriteLine("***MENUGROUP=" & strGroupName)
            sw1.WriteLine("***POP14")
            sw1.WriteLine("     [" & strProgram & "]")
            sw1.WriteLine("     [--]")
            sw1.WriteLine("     [Start " & strProgram & "]^c^c^c" & "(startapp " & Chr(34) & strProgramPath & Chr(34) & ")(princ);")
            sw1.WriteLine("     [Check for Online Update]^c^c^c" & "(startapp " & Chr(34) & strProgramPath & " CHECKUPDATE" & Chr(34) & ")(princ);")
            sw1.WriteLine("     [--]")
            ' The unload entry passes the group name, not the display name, to menuunload.
            sw1.WriteLine("     [Unload " & strProgram & " Menu]^C^C^C^P(command " & strhighcomma & "menuunload" & strhighcomma & " " & strhighcomma & strGroupName & strhighcomma & ");")
            sw1.WriteLine("     [--]")
            ' The mailto link is opened through AutoCAD's browser command.
            sw1.WriteLine("     [eMail Technical Support]^c^c^c(command " & strhighcomma & "browser" & strhighcomma & " " & strhighcomma & strEmail & strhighcomma & ")(princ);")
            sw1.WriteLine("     [About]^c^c^c(command " & strhighcomma & "browser" & strhighcomma & " " & strhighcomma & "http://www.drafting-tools.example/articles/nts.htm" & strhighcomma & ")(princ);")
            sw1.WriteLine("//")
            sw1.WriteLine("//      End of AutoCAD menu file - For: " & strProgram)
            sw1.WriteLine("//")
            sw1.Close()

            ' Loading must come before Item(strGroupName) below, which fails if the group is
            ' absent.
            objAcad.MenuGroups.Load(Application.StartupPath & "\" & strProgram & ".mns")
            strtempcommand = "(load " & strhighcomma & Application.StartupPath & "\" & strProgram & ".mnl" & strhighcomma & ")" & vbCr
            strtempcommand = Replace(strtempcommand, "\", "/")
            Thisdrawing.SendCommand(strtempcommand)
            Thisdrawing.SendCommand("REDRAW" & vbCr)
            ' The compiled save comes before the insert into the menu bar, in the same order as
            ' the other builder.
            objAcad.MenuGroups.Item(strGroupName).Save(AcMenuFileType.acMenuFileCompiled)
            acadMnuGroup = objAcad.MenuGroups.Item(strGroupName)
            ' Count - 1 places the menu just before the last existing menu-bar entry.
            acadMnuGroup.Menus.InsertMenuInMenuBar(strProgram, objAcad.MenuBar.Count - 1)

            ' This saves all loaded groups in source and compiled form, including ones this
            ' program did not create.
            For i = 0 To objAcad.MenuGroups.Count - 1
                objAcad.MenuGroups.Item(i).Save(AcMenuFileType.acMenuFileSource)
                objAcad.MenuGroups.Item(i).Save(AcMenuFileType.acMenuFileCompiled)
            Next
        End If
        acadMnuGroups = Nothing
    End Sub


End Module
