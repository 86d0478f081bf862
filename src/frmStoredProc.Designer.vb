Partial Public Class frmStoredProc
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

    Friend WithEvents lblServr As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDataBase As System.Windows.Forms.Label
    Friend WithEvents txtDataBase As System.Windows.Forms.TextBox
    Friend WithEvents pbExit As System.Windows.Forms.Button
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents ToolTipControl As System.Windows.Forms.ToolTip
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents rbUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents rbInsert As System.Windows.Forms.RadioButton
    Friend WithEvents rbDelete As System.Windows.Forms.RadioButton
    Friend WithEvents txtStoredProc As System.Windows.Forms.TextBox
    Friend WithEvents txtTableName As System.Windows.Forms.TextBox
    Friend WithEvents txtTableOwner As System.Windows.Forms.TextBox
    Friend WithEvents grpProcType As System.Windows.Forms.GroupBox
    Friend WithEvents pbGenerate As System.Windows.Forms.Button
    Friend WithEvents pbSave As System.Windows.Forms.Button
    Friend WithEvents pbPrint As System.Windows.Forms.Button
    Friend WithEvents pbCopyToClipboard As System.Windows.Forms.Button
    Friend WithEvents SaveStoredProcedure As System.Windows.Forms.SaveFileDialog
    Friend WithEvents PrintPreviewDialog As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PageSetupDialog As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents pbPrintPreview As System.Windows.Forms.Button
    Friend WithEvents PrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents pbPageSetup As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmStoredProc))
        Me.lblServr = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.lblDataBase = New System.Windows.Forms.Label
        Me.txtDataBase = New System.Windows.Forms.TextBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.txtTableOwner = New System.Windows.Forms.TextBox
        Me.txtTableName = New System.Windows.Forms.TextBox
        Me.lblTable = New System.Windows.Forms.Label
        Me.rbUpdate = New System.Windows.Forms.RadioButton
        Me.rbInsert = New System.Windows.Forms.RadioButton
        Me.rbDelete = New System.Windows.Forms.RadioButton
        Me.grpProcType = New System.Windows.Forms.GroupBox
        Me.txtStoredProc = New System.Windows.Forms.TextBox
        Me.pbGenerate = New System.Windows.Forms.Button
        Me.pbSave = New System.Windows.Forms.Button
        Me.pbPrint = New System.Windows.Forms.Button
        Me.pbExit = New System.Windows.Forms.Button
        Me.pbCopyToClipboard = New System.Windows.Forms.Button
        Me.SaveStoredProcedure = New System.Windows.Forms.SaveFileDialog
        Me.PrintPreviewDialog = New System.Windows.Forms.PrintPreviewDialog
        Me.PrintDocument = New System.Drawing.Printing.PrintDocument
        Me.pbPrintPreview = New System.Windows.Forms.Button
        Me.PrintDialog = New System.Windows.Forms.PrintDialog
        Me.pbPageSetup = New System.Windows.Forms.Button
        Me.PageSetupDialog = New System.Windows.Forms.PageSetupDialog
        Me.ToolTipControl = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpProcType.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblServr
        '
        Me.lblServr.Location = New System.Drawing.Point(32, 8)
        Me.lblServr.Name = "lblServr"
        Me.lblServr.Size = New System.Drawing.Size(48, 23)
        Me.lblServr.TabIndex = 0
        Me.lblServr.Text = "Server:"
        Me.lblServr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtServer
        '
        Me.txtServer.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServer.Location = New System.Drawing.Point(104, 8)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.ReadOnly = True
        Me.txtServer.TabIndex = 1
        Me.txtServer.TabStop = False
        Me.txtServer.Text = ""
        '
        'lblDataBase
        '
        Me.lblDataBase.Location = New System.Drawing.Point(8, 40)
        Me.lblDataBase.Name = "lblDataBase"
        Me.lblDataBase.Size = New System.Drawing.Size(72, 23)
        Me.lblDataBase.TabIndex = 2
        Me.lblDataBase.Text = "Data Base:"
        Me.lblDataBase.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDataBase
        '
        Me.txtDataBase.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDataBase.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataBase.Location = New System.Drawing.Point(104, 40)
        Me.txtDataBase.Name = "txtDataBase"
        Me.txtDataBase.ReadOnly = True
        Me.txtDataBase.TabIndex = 3
        Me.txtDataBase.TabStop = False
        Me.txtDataBase.Text = ""
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(224, 8)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.TabIndex = 0
        Me.lblUser.Text = "User Name:"
        Me.lblUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTableOwner
        '
        Me.txtTableOwner.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTableOwner.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTableOwner.Location = New System.Drawing.Point(344, 8)
        Me.txtTableOwner.Name = "txtTableOwner"
        Me.txtTableOwner.ReadOnly = True
        Me.txtTableOwner.Size = New System.Drawing.Size(264, 15)
        Me.txtTableOwner.TabIndex = 0
        Me.txtTableOwner.TabStop = False
        Me.txtTableOwner.Text = ""
        '
        'txtTableName
        '
        Me.txtTableName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTableName.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTableName.Location = New System.Drawing.Point(344, 40)
        Me.txtTableName.Name = "txtTableName"
        Me.txtTableName.ReadOnly = True
        Me.txtTableName.Size = New System.Drawing.Size(264, 15)
        Me.txtTableName.TabIndex = 0
        Me.txtTableName.TabStop = False
        Me.txtTableName.Text = ""
        '
        'lblTable
        '
        Me.lblTable.Location = New System.Drawing.Point(224, 40)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.TabIndex = 0
        Me.lblTable.Text = "Table Name:"
        Me.lblTable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbUpdate
        '
        Me.rbUpdate.Location = New System.Drawing.Point(24, 40)
        Me.rbUpdate.Name = "rbUpdate"
        Me.rbUpdate.TabIndex = 8
        Me.rbUpdate.Text = "Update"
        '
        'rbInsert
        '
        Me.rbInsert.Checked = True
        Me.rbInsert.Location = New System.Drawing.Point(24, 16)
        Me.rbInsert.Name = "rbInsert"
        Me.rbInsert.Size = New System.Drawing.Size(56, 24)
        Me.rbInsert.TabIndex = 9
        Me.rbInsert.TabStop = True
        Me.rbInsert.Text = "Insert"
        '
        'rbDelete
        '
        Me.rbDelete.Location = New System.Drawing.Point(24, 64)
        Me.rbDelete.Name = "rbDelete"
        Me.rbDelete.TabIndex = 10
        Me.rbDelete.Text = "Delete"
        '
        'grpProcType
        '
        Me.grpProcType.Controls.Add(Me.rbInsert)
        Me.grpProcType.Controls.Add(Me.rbDelete)
        Me.grpProcType.Controls.Add(Me.rbUpdate)
        Me.grpProcType.Location = New System.Drawing.Point(16, 72)
        Me.grpProcType.Name = "grpProcType"
        Me.grpProcType.Size = New System.Drawing.Size(152, 96)
        Me.grpProcType.TabIndex = 11
        Me.grpProcType.TabStop = False
        Me.grpProcType.Text = "Procedure Type"
        '
        'txtStoredProc
        '
        Me.txtStoredProc.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right
        Me.txtStoredProc.Font = New System.Drawing.Font("Courier New", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStoredProc.Location = New System.Drawing.Point(200, 80)
        Me.txtStoredProc.Multiline = True
        Me.txtStoredProc.Name = "txtStoredProc"
        Me.txtStoredProc.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtStoredProc.Size = New System.Drawing.Size(440, 400)
        Me.txtStoredProc.TabIndex = 12
        Me.txtStoredProc.Text = ""
        Me.txtStoredProc.WordWrap = False
        '
        'pbGenerate
        '
        Me.pbGenerate.Location = New System.Drawing.Point(16, 184)
        Me.pbGenerate.Name = "pbGenerate"
        Me.pbGenerate.Size = New System.Drawing.Size(144, 32)
        Me.pbGenerate.TabIndex = 13
        Me.pbGenerate.Text = "&Generate"
        '
        'pbSave
        '
        Me.pbSave.Location = New System.Drawing.Point(16, 224)
        Me.pbSave.Name = "pbSave"
        Me.pbSave.Size = New System.Drawing.Size(144, 32)
        Me.pbSave.TabIndex = 14
        Me.pbSave.Text = "&Save"
        '
        'pbPrint
        '
        Me.pbPrint.Location = New System.Drawing.Point(16, 304)
        Me.pbPrint.Name = "pbPrint"
        Me.pbPrint.Size = New System.Drawing.Size(144, 32)
        Me.pbPrint.TabIndex = 15
        Me.pbPrint.Text = "&Print"
        '
        'pbExit
        '
        Me.pbExit.Location = New System.Drawing.Point(16, 432)
        Me.pbExit.Name = "pbExit"
        Me.pbExit.Size = New System.Drawing.Size(144, 48)
        Me.pbExit.TabIndex = 16
        Me.pbExit.Text = "C&lose"
        '
        'pbCopyToClipboard
        '
        Me.pbCopyToClipboard.Location = New System.Drawing.Point(16, 264)
        Me.pbCopyToClipboard.Name = "pbCopyToClipboard"
        Me.pbCopyToClipboard.Size = New System.Drawing.Size(144, 32)
        Me.pbCopyToClipboard.TabIndex = 17
        Me.pbCopyToClipboard.Text = "&Copy To Clipboard"
        '
        'PrintPreviewDialog
        '
        Me.PrintPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog.Enabled = True
        Me.PrintPreviewDialog.Icon = CType(resources.GetObject("PrintPreviewDialog.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog.Location = New System.Drawing.Point(263, 20)
        Me.PrintPreviewDialog.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialog.Name = "PrintPreviewDialog"
        Me.PrintPreviewDialog.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialog.Visible = False
        '
        'pbPrintPreview
        '
        Me.pbPrintPreview.Location = New System.Drawing.Point(16, 344)
        Me.pbPrintPreview.Name = "pbPrintPreview"
        Me.pbPrintPreview.Size = New System.Drawing.Size(144, 32)
        Me.pbPrintPreview.TabIndex = 18
        Me.pbPrintPreview.Text = "Print Pre&view"
        '
        'pbPageSetup
        '
        Me.pbPageSetup.Location = New System.Drawing.Point(16, 384)
        Me.pbPageSetup.Name = "pbPageSetup"
        Me.pbPageSetup.Size = New System.Drawing.Size(144, 32)
        Me.pbPageSetup.TabIndex = 19
        Me.pbPageSetup.Text = "Pa&ge Setup"
        '
        'frmStoredProc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(656, 496)
        Me.Controls.Add(Me.pbPageSetup)
        Me.Controls.Add(Me.pbPrintPreview)
        Me.Controls.Add(Me.pbCopyToClipboard)
        Me.Controls.Add(Me.pbExit)
        Me.Controls.Add(Me.pbPrint)
        Me.Controls.Add(Me.pbSave)
        Me.Controls.Add(Me.pbGenerate)
        Me.Controls.Add(Me.txtStoredProc)
        Me.Controls.Add(Me.grpProcType)
        Me.Controls.Add(Me.txtTableName)
        Me.Controls.Add(Me.lblTable)
        Me.Controls.Add(Me.txtTableOwner)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.txtDataBase)
        Me.Controls.Add(Me.lblDataBase)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.lblServr)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStoredProc"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stored Procedure"
        Me.grpProcType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
