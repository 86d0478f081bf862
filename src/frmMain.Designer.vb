Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtUserId As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents rbWindows As System.Windows.Forms.RadioButton
    Friend WithEvents rbSQLServer As System.Windows.Forms.RadioButton
    Friend WithEvents grpSecurityMode As System.Windows.Forms.GroupBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserId As System.Windows.Forms.Label
    Friend WithEvents pbConnect As System.Windows.Forms.Button
    Friend WithEvents lblDataBases As System.Windows.Forms.Label
    Friend WithEvents lbDataBases As System.Windows.Forms.ListBox
    Friend WithEvents dvTables As System.Data.DataView
    Friend WithEvents dgTables As System.Windows.Forms.DataGrid
    Friend WithEvents pbExit As System.Windows.Forms.Button
    Friend WithEvents ToolTipControl As System.Windows.Forms.ToolTip
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemConnect As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAbout As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblUserId = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserId = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.rbWindows = New System.Windows.Forms.RadioButton()
        Me.rbSQLServer = New System.Windows.Forms.RadioButton()
        Me.grpSecurityMode = New System.Windows.Forms.GroupBox()
        Me.pbConnect = New System.Windows.Forms.Button()
        Me.dvTables = New System.Data.DataView()
        Me.lbDataBases = New System.Windows.Forms.ListBox()
        Me.lblDataBases = New System.Windows.Forms.Label()
        Me.dgTables = New System.Windows.Forms.DataGrid()
        Me.pbExit = New System.Windows.Forms.Button()
        Me.ToolTipControl = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItemConnect = New System.Windows.Forms.MenuItem()
        Me.MenuItemExit = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItemAbout = New System.Windows.Forms.MenuItem()
        Me.grpSecurityMode.SuspendLayout()
        CType(Me.dvTables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgTables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(24, 40)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.TabIndex = 0
        Me.lblServer.Text = "Server Name:"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtServer
        '
        Me.txtServer.AccessibleName = ""
        Me.txtServer.Location = New System.Drawing.Point(144, 40)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(120, 22)
        Me.txtServer.TabIndex = 1
        Me.txtServer.Text = ""
        '
        'lblUserId
        '
        Me.lblUserId.Location = New System.Drawing.Point(344, 112)
        Me.lblUserId.Name = "lblUserId"
        Me.lblUserId.Size = New System.Drawing.Size(56, 23)
        Me.lblUserId.TabIndex = 4
        Me.lblUserId.Text = "User Id:"
        Me.lblUserId.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(328, 152)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(72, 23)
        Me.lblPassword.TabIndex = 5
        Me.lblPassword.Text = "Password:"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUserId
        '
        Me.txtUserId.Location = New System.Drawing.Point(416, 112)
        Me.txtUserId.Name = "txtUserId"
        Me.txtUserId.TabIndex = 6
        Me.txtUserId.Text = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(416, 152)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.TabIndex = 7
        Me.txtPassword.Text = ""
        '
        'rbWindows
        '
        Me.rbWindows.Checked = True
        Me.rbWindows.Location = New System.Drawing.Point(8, 24)
        Me.rbWindows.Name = "rbWindows"
        Me.rbWindows.Size = New System.Drawing.Size(96, 24)
        Me.rbWindows.TabIndex = 8
        Me.rbWindows.TabStop = True
        Me.rbWindows.Text = "Windows"
        '
        'rbSQLServer
        '
        Me.rbSQLServer.Location = New System.Drawing.Point(128, 24)
        Me.rbSQLServer.Name = "rbSQLServer"
        Me.rbSQLServer.TabIndex = 9
        Me.rbSQLServer.Text = "SQL Server"
        '
        'grpSecurityMode
        '
        Me.grpSecurityMode.Controls.Add(Me.rbSQLServer)
        Me.grpSecurityMode.Controls.Add(Me.rbWindows)
        Me.grpSecurityMode.Location = New System.Drawing.Point(336, 32)
        Me.grpSecurityMode.Name = "grpSecurityMode"
        Me.grpSecurityMode.Size = New System.Drawing.Size(248, 64)
        Me.grpSecurityMode.TabIndex = 10
        Me.grpSecurityMode.TabStop = False
        Me.grpSecurityMode.Text = "Security Mode"
        '
        'pbConnect
        '
        Me.pbConnect.Location = New System.Drawing.Point(40, 80)
        Me.pbConnect.Name = "pbConnect"
        Me.pbConnect.Size = New System.Drawing.Size(168, 48)
        Me.pbConnect.TabIndex = 11
        Me.pbConnect.Text = "&Connect"
        '
        'lbDataBases
        '
        Me.lbDataBases.ItemHeight = 16
        Me.lbDataBases.Location = New System.Drawing.Point(40, 232)
        Me.lbDataBases.Name = "lbDataBases"
        Me.lbDataBases.Size = New System.Drawing.Size(248, 244)
        Me.lbDataBases.TabIndex = 12
        '
        'lblDataBases
        '
        Me.lblDataBases.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.lblDataBases.Location = New System.Drawing.Point(40, 200)
        Me.lblDataBases.Name = "lblDataBases"
        Me.lblDataBases.Size = New System.Drawing.Size(136, 23)
        Me.lblDataBases.TabIndex = 13
        Me.lblDataBases.Text = "User Databases"
        Me.lblDataBases.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'dgTables
        '
        Me.dgTables.DataMember = ""
        Me.dgTables.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTables.Location = New System.Drawing.Point(328, 232)
        Me.dgTables.Name = "dgTables"
        Me.dgTables.ReadOnly = True
        Me.dgTables.Size = New System.Drawing.Size(360, 240)
        Me.dgTables.TabIndex = 14
        '
        'pbExit
        '
        Me.pbExit.Location = New System.Drawing.Point(40, 144)
        Me.pbExit.Name = "pbExit"
        Me.pbExit.Size = New System.Drawing.Size(168, 48)
        Me.pbExit.TabIndex = 15
        Me.pbExit.Text = "&Exit"
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemConnect, Me.MenuItemExit})
        Me.MenuItem1.Text = "&File"
        '
        'MenuItemConnect
        '
        Me.MenuItemConnect.Index = 0
        Me.MenuItemConnect.Text = "&Connect"
        '
        'MenuItemExit
        '
        Me.MenuItemExit.Index = 1
        Me.MenuItemExit.Text = "E&xit"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemAbout})
        Me.MenuItem2.Text = "&Help"
        '
        'MenuItemAbout
        '
        Me.MenuItemAbout.Index = 0
        Me.MenuItemAbout.Text = "&About"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(736, 520)
        Me.Controls.Add(Me.pbExit)
        Me.Controls.Add(Me.dgTables)
        Me.Controls.Add(Me.lblDataBases)
        Me.Controls.Add(Me.lbDataBases)
        Me.Controls.Add(Me.pbConnect)
        Me.Controls.Add(Me.grpSecurityMode)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserId)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserId)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.txtServer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stored Procedure Generator"
        Me.grpSecurityMode.ResumeLayout(False)
        CType(Me.dvTables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgTables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
