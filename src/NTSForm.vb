''' <summary>
''' Main window. All start-up work runs from the constructor, so the command-line modes and the
''' payment check can end the process before the form is ever shown.
''' </summary>
Public Class NTSForm

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New NTSForm)
    End Sub

    ''' <summary>
    ''' The command line is checked first, so the XML, CHECKUPDATE and MENUINSTALL modes end before
    ''' the payment and update checks run.
    ''' </summary>
    Public Sub StartUp()
        CheckCommandLine()

        'CHECK IF PROGRAMMER HAS BEEN PAID
        CheckDownloadLocation()
        If CheckHaveIBeenPaid() = False Then
            StatusBar1.Panels.Item(0).Text = "Programmer NOT paid for work!"
            MsgBox _
               ("Northwind Drafting has not been paid for this application" _
                       & vbCr & vbCr & "This program will now close..." & vbCr & vbCr & _
                        "Please phone: 1-555-010-0199 for details", MsgBoxStyle.Critical, StrProductVer)
            End
        End If

        'CHECK WEBSITE FOR NEW UPDATES
        CheckForNewVersion(True)

        'SETUP PROGRAM DESCRIPTION
        setupStatusBar()

        'SET UP PROGRAM INFO
        setupProgramInfo()
    End Sub
    ''' <summary>
    ''' The whole argument string is upper-cased, so the switches match in any case. Extra words
    ''' make it match nothing, and the form then starts normally.
    ''' </summary>
    Public Sub CheckCommandLine()
        'If user is using a command to start this program (ie: Create XML file) then do this
        Dim strCommand As String = UCase(Command())

        ' Each recognised switch calls End, which stops the process at once.
        Select Case strCommand 'see what the user typed
            Case "XML"
                Write_XML()
                End
            Case "CHECKUPDATE"
                CheckForNewVersion(False)
                End
            Case "MENUINSTALL"
                CreateSilentMenu()
                End
            Case Else
                Exit Sub
        End Select
    End Sub

    Public Sub setupProgramInfo()
        'SET UP PROGRAM INFO
        Me.Text = strProductVer 'Add name and version to form title bar
    End Sub

    Public Sub setupStatusBar()
        ' Panel 2 shows the time, panel 1 the date, and panel 0 (the spring-sized panel) the
        ' status messages.
        StatusBar1.Panels(2).Text = Date.Now.ToShortTimeString 'set time label every second

        StatusBar1.Panels(1).Text = Today.ToLongDateString

        StatusBar1.Panels(0).Text = strStatusInfo

    End Sub


    ''' <summary>
    ''' StartUp has to follow InitializeComponent because it writes to StatusBar1 and Me.Text.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        StartUp() 'Do All the starting up functions 

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub cmdNTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNTS.Click

        ' The combo text is passed as-is. Both combos default to "No Change", and they accept
        ' typed text as well as list items.
        Dim strSelectedColor, strSelectedNTSLayer As String
        strSelectedNTSLayer = cboNTSlayer.Text
        strSelectedColor = cboColor.Text

        StatusBar1.Panels.Item(0).Text = "Checking for AutoCAD..."
        Cursor.Current = Cursors.WaitCursor 'Little Egyptian guy loading

        If StartAutoCAD() Then
            StatusBar1.Panels.Item(0).Text = "Searching Drawing for NTS dimensions"
            ' The string returned by FlagNTSdimensions replaces the searching message.
            StatusBar1.Panels.Item(0).Text = FlagNTSdimensions(strSelectedNTSLayer, strSelectedColor)
        Else
            StatusBar1.Panels.Item(0).Text = "AutoCAD not found..."
        End If

        Cursor.Current = Cursors.Default 'Back to normal (arrow) cursor
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        End
    End Sub

    Private Sub mnuAddToAutoCADMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddToAutoCADMenu.Click
        Cursor.Current = Cursors.WaitCursor 'Little Egyptian guy loading
        CreateSilentMenu()
        Cursor.Current = Cursors.Default 'Back to normal (arrow) cursor
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        'EXIT PROGRAM
        End
    End Sub

    Private Sub mnuEmailSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEmailSupport.Click
        'EMAIL SUPPORT
        System.Diagnostics.Process.Start("mailto:Northwind Drafting Software Support<support@northwind.example>?Subject=" _
        & Application.ProductName & Space(2) _
        & "V" & Application.ProductVersion & Space(2) _
        & "User Name: " & strUserName & Space(2) _
        & "Computer Name: " & strComputerName)
    End Sub

    Private Sub mnuChkonlineUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChkonlineUpdate.Click
        'CHECK FOR UPDATE
        Call CheckForNewVersion(False)
        StatusBar1.Panels.Item(0).Text = strStatusInfo
    End Sub

    ''' <summary>
    ''' The designer starts the form TopMost with this item checked, so the first click turns it
    ''' off.
    ''' </summary>
    Private Sub mnuOnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOnTop.Click
        ' CHECKBOX CLICK
        If mnuOnTop.Checked = True Then
            mnuOnTop.Checked = False
            Me.TopMost = False
        Else
            mnuOnTop.Checked = True
            Me.TopMost = True
        End If
    End Sub

    Private Sub mnuTransparent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTransparent.Click
        ' FORM OPAQUE or TRANSPARENT
        If mnuTransparent.Checked = True Then
            mnuTransparent.Checked = False
            Me.Opacity = 1
            Me.Refresh()
        Else
            mnuTransparent.Checked = True
            ' This 0.5 matches the "50% Transparent" menu label.
            Me.Opacity = 0.5
            Me.Refresh()
        End If
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        System.Diagnostics.Process.Start("http://www.northwind.example/articles/nts.htm")
    End Sub

    Private Sub mnuPayPal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPayPal.Click
        ' PAYPAL PURCHASE
        System.Diagnostics.Process.Start("https://www.paypal.com/cart/add=1&business=sales@northwind.example&item_name=NTS Dimension Checker&item_number=&amount=29.95&image_url=https://www.northwind.example/images/150xbanner.gif&return=http://www.northwind.example/download/&cancel_return=http://www.northwind.example/products/")
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        StatusBar1.Panels(2).Text = Date.Now.ToShortTimeString 'set time label every second
    End Sub


End Class
