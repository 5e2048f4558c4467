Partial Class NTSForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents cmdNTS As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboNTSlayer As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboColor As System.Windows.Forms.ComboBox
    Friend WithEvents mnuChkonlineUpdate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEmailSupport As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTransparent As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOnTop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel3 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuPayPal As System.Windows.Forms.MenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuAddToAutoCADMenu As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NTSForm))
        Me.cmdNTS = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuOnTop = New System.Windows.Forms.MenuItem
        Me.mnuTransparent = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuChkonlineUpdate = New System.Windows.Forms.MenuItem
        Me.mnuEmailSupport = New System.Windows.Forms.MenuItem
        Me.mnuPayPal = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboNTSlayer = New System.Windows.Forms.ComboBox
        Me.cboColor = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel3 = New System.Windows.Forms.StatusBarPanel
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.mnuAddToAutoCADMenu = New System.Windows.Forms.MenuItem
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdNTS
        '
        Me.cmdNTS.Location = New System.Drawing.Point(224, 48)
        Me.cmdNTS.Name = "cmdNTS"
        Me.cmdNTS.Size = New System.Drawing.Size(88, 32)
        Me.cmdNTS.TabIndex = 0
        Me.cmdNTS.Text = "Flag NTS"
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(320, 48)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(88, 32)
        Me.cmdExit.TabIndex = 1
        Me.cmdExit.Text = "Exit"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem4, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExit})
        Me.MenuItem1.Text = "&File"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 0
        Me.mnuExit.Text = "E&xit"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOnTop, Me.mnuTransparent, Me.mnuAddToAutoCADMenu})
        Me.MenuItem4.Text = "&Tools"
        '
        'mnuOnTop
        '
        Me.mnuOnTop.Checked = True
        Me.mnuOnTop.Index = 0
        Me.mnuOnTop.Text = "On Top"
        '
        'mnuTransparent
        '
        Me.mnuTransparent.Index = 1
        Me.mnuTransparent.MdiList = True
        Me.mnuTransparent.Text = "50% Transparent"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuChkonlineUpdate, Me.mnuEmailSupport, Me.mnuPayPal, Me.mnuAbout})
        Me.MenuItem2.Text = "&Help"
        '
        'mnuChkonlineUpdate
        '
        Me.mnuChkonlineUpdate.Index = 0
        Me.mnuChkonlineUpdate.Text = "Check for online Updates"
        '
        'mnuEmailSupport
        '
        Me.mnuEmailSupport.Index = 1
        Me.mnuEmailSupport.Text = "Email Support -- comments or suggestions"
        '
        'mnuPayPal
        '
        Me.mnuPayPal.Index = 2
        Me.mnuPayPal.Text = "Purchase NTS for $29.95"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 3
        Me.mnuAbout.Text = "A&bout"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "NTS Layer:"
        '
        'cboNTSlayer
        '
        Me.cboNTSlayer.Items.AddRange(New Object() {"No Change", "NTS"})
        Me.cboNTSlayer.Location = New System.Drawing.Point(72, 8)
        Me.cboNTSlayer.Name = "cboNTSlayer"
        Me.cboNTSlayer.Size = New System.Drawing.Size(121, 21)
        Me.cboNTSlayer.TabIndex = 3
        Me.cboNTSlayer.Text = "No Change"
        '
        'cboColor
        '
        Me.cboColor.Items.AddRange(New Object() {"No Change", "Red", "Yellow", "Green", "Cyan", "Blue", "Magenta", "White", "By Layer"})
        Me.cboColor.Location = New System.Drawing.Point(288, 8)
        Me.cboColor.Name = "cboColor"
        Me.cboColor.Size = New System.Drawing.Size(121, 21)
        Me.cboColor.TabIndex = 4
        Me.cboColor.Text = "No Change"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(216, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "NTS Color:"
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 91)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2, Me.StatusBarPanel3})
        Me.StatusBar1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(424, 22)
        Me.StatusBar1.TabIndex = 6
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.MinWidth = 200
        Me.StatusBarPanel1.Width = 200
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.StatusBarPanel2.MinWidth = 150
        Me.StatusBarPanel2.Width = 150
        '
        'StatusBarPanel3
        '
        Me.StatusBarPanel3.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.StatusBarPanel3.MinWidth = 100
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'mnuAddToAutoCADMenu
        '
        Me.mnuAddToAutoCADMenu.Index = 2
        Me.mnuAddToAutoCADMenu.Text = "Add to AutoCAD Menu"
        '
        'NTSForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 113)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboColor)
        Me.Controls.Add(Me.cboNTSlayer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdNTS)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "NTSForm"
        Me.Text = "Form1"
        Me.TopMost = True
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
