' Lets the user name a SQL Server and choose Windows or SQL Server login, then lists that server's
' user databases by querying master, and on a database click fills a grid with its base tables
' that have at least one constraint. A double-click on a table row opens frmStoredProc modally,
' passing a connection string built from the same controls along with the server, database, schema
' and table names. The controls themselves are the shared state. Every change to the server, the
' user id or the security mode clears the database list and hides the grid, so the steps must run
' in order: connect, pick a database, then pick a table.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

Public Class frmMain

    ''' <summary>
    ''' Names the DataTable that BindData fills and is also the MappingName of the grid's table
    ''' style; if the two differ, the grid ignores the style and shows its default columns.
    ''' </summary>
    Protected Const USER_TABLES_LIST As String = "UserTables"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Entry point; Windows Forms needs the single-threaded apartment attribute here.
    ''' </summary>
    <STAThread()> Shared Sub Main()
        Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Switching security mode shows or hides the login fields, then re-evaluates whether
    ''' connecting is possible.
    ''' </summary>
    Private Sub rbWindows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbWindows.Click
        fnShowLogin()
        fnEnableConnect()

    End Sub
    Private Sub rbSQLServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSQLServer.Click
        fnShowLogin()
        fnEnableConnect()

    End Sub

    ''' <summary>
    ''' fnEnableConnect first runs with an empty server, so connect is disabled. Setting the server
    ''' text then raises TextChanged, which calls fnEnableConnect again and enables connect for the
    ''' default server.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fnShowLogin()
        fnEnableConnect()
        txtServer.Text = "LocalHost"
        dgTables.Visible = False


        'ToolTips
        ToolTipControl.SetToolTip(txtServer, "Enter server name.")
        ToolTipControl.SetToolTip(txtUserId, "Enter SQL Server Login ID.")
        ToolTipControl.SetToolTip(txtPassword, "Enter SQL Server Password.")
        ToolTipControl.SetToolTip(lbDataBases, "Select database by single click.")
        ToolTipControl.SetToolTip(dgTables, "Double click on the row to select table.")
        ' vbCrLf breaks the tooltip onto two lines.
        ToolTipControl.SetToolTip(grpSecurityMode, "Select security mode. User name and password " & vbCrLf & "is to be entered, if SQL Server security is selected")
        ToolTipControl.SetToolTip(pbConnect, "Click to connect.")
        ToolTipControl.SetToolTip(pbExit, "Return to operating system.")
    End Sub

    Private Sub txtServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServer.TextChanged
        fnEnableConnect()
    End Sub
    Private Sub txtUserId_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserId.TextChanged
        fnEnableConnect()

    End Sub
    ''' <summary>
    ''' The user id and password fields appear only under SQL Server security, since Windows
    ''' security sends no credentials.
    ''' </summary>
    Private Sub fnShowLogin()
        lblPassword.Visible = rbSQLServer.Checked
        lblUserId.Visible = rbSQLServer.Checked
        txtPassword.Visible = rbSQLServer.Checked
        txtUserId.Visible = rbSQLServer.Checked
    End Sub
    ''' <summary>
    ''' Connecting needs a server name and, under SQL Server security, a user id; the password may
    ''' be empty. For example, server "LocalHost" with SQL Server checked and an empty user id
    ''' disables both the button and the menu item. Whatever the outcome, the database list is
    ''' cleared and the grid hidden, so results from earlier settings never stay on screen.
    ''' </summary>
    Private Sub fnEnableConnect()
        If txtServer.Text = "" Then
            pbConnect.Enabled = False
            MenuItemConnect.Enabled = False
        Else
            If rbSQLServer.Checked = True Then
                If txtUserId.Text = "" Then
                    pbConnect.Enabled = False
                    MenuItemConnect.Enabled = False
                Else
                    pbConnect.Enabled = True
                    MenuItemConnect.Enabled = True
                End If
            Else
                pbConnect.Enabled = True
                MenuItemConnect.Enabled = True
            End If
        End If
        lbDataBases.Items.Clear()
        lblDataBases.Visible = pbConnect.Enabled
        lbDataBases.Visible = pbConnect.Enabled
        dgTables.Visible = False

    End Sub
    Private Sub pbConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbConnect.Click
        fnConnect()

    End Sub
    Private Sub lbDataBases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbDataBases.SelectedIndexChanged
        ' With no database selected, as when the list is cleared, there is nothing to bind.
        If lbDataBases.SelectedItem Is Nothing Then Exit Sub
        ' The grid is reset and rebound before the style is rebuilt, so each selection starts from
        ' the same state. The rows of the list bound before are unselected first: Mono keeps their
        ' selection across a new DataSource, and the next click would reset rows the new list lacks.
        If dgTables.DataSource IsNot Nothing Then
            For row As Integer = 0 To dgTables.BindingContext(dgTables.DataSource).Count - 1
                dgTables.UnSelect(row)
            Next
        End If
        dgTablesReset()
        BindData()
        FormatGridColumnStyles()
        dgTables.Visible = True
    End Sub
    ''' <summary>
    ''' The two column styles are added schema first and name second, which makes them cell indexes
    ''' 0 and 1 for dgTables_DoubleClick. Styles are cleared before the add because this runs on
    ''' every selection, and adding a second style with the same mapping name would fail.
    ''' </summary>
    Private Sub FormatGridColumnStyles()
        With dgTables
            .BorderStyle = BorderStyle.Fixed3D
            .CaptionText = "User Tables"
            .Width = 350
        End With

        Dim cs As DataGridTableStyle = New DataGridTableStyle()
        With cs
            .AlternatingBackColor = System.Drawing.Color.Bisque
            .HeaderForeColor = System.Drawing.Color.Black
            .MappingName = USER_TABLES_LIST
            .PreferredColumnWidth = 150
            .PreferredRowHeight = 15
        End With

        Dim styUserTable As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        With styUserTable
            .HeaderText = "User ID"
            .MappingName = "TABLE_SCHEMA"
            .Width = 75
            .ReadOnly = True
            ' Disabling the cell text box stops an edit caret from appearing in the read-only
            ' cells.
            .TextBox.Enabled = False
        End With

        Dim styTableName As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        With styTableName
            .HeaderText = "Table Name"
            .MappingName = "TABLE_NAME"
            .ReadOnly = True
            .TextBox.Enabled = False
            .Width = 200
        End With

        cs.GridColumnStyles.AddRange(New DataGridColumnStyle() {styUserTable, styTableName})
        dgTables.TableStyles.Clear()
        dgTables.TableStyles.Add(cs)
    End Sub
    ''' <summary>
    ''' Returns the grid's colours, header font and caption text to their defaults, so nothing set
    ''' before carries into the next binding.
    ''' </summary>
    Private Sub dgTablesReset()
        dgTables.ResetAlternatingBackColor()
        dgTables.ResetBackColor()
        dgTables.ResetForeColor()
        dgTables.ResetGridLineColor()
        dgTables.ResetHeaderBackColor()
        dgTables.ResetHeaderFont()
        dgTables.ResetHeaderForeColor()
        dgTables.ResetLinkColor()
        dgTables.ResetLinkHoverColor()
        dgTables.ResetSelectionBackColor()
        dgTables.ResetSelectionForeColor()
        dgTables.ResetText()
    End Sub
    Private Sub BindData()
        Dim sql As String
        Dim cnStr As String
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim cb As SqlCommandBuilder

        ' Keeps only base tables with at least one matching row in TABLE_CONSTRAINTS, matched on
        ' catalog, schema and name; tables with no constraint at all are left out.
        sql = "SELECT TABLE_SCHEMA, TABLE_NAME " & _
            "FROM INFORMATION_SCHEMA.TABLES tb " & _
            "WHERE TABLE_TYPE = 'BASE TABLE' " & _
            "AND EXISTS (SELECT * " & _
                        "FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS cs " & _
                        "WHERE(cs.TABLE_CATALOG = tb.TABLE_CATALOG) " & _
                        "AND cs.CONSTRAINT_SCHEMA = tb.TABLE_SCHEMA " & _
                        "AND cs.TABLE_NAME = tb.TABLE_NAME)"

        ' The connection string is rebuilt from the current controls, with the selected database
        ' as the catalog.
        cnStr = fnConnectionString(txtServer.Text, lbDataBases.SelectedItem.ToString(), rbWindows.Checked, txtUserId.Text.Trim(), txtPassword.Text.Trim())

        da = New SqlDataAdapter()
        ds = New DataSet()
        Dim cn As New System.Data.SqlClient.SqlConnection(cnStr)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            da = New SqlDataAdapter(sql, cn)
            cb = New SqlCommandBuilder(da)
            ' Fill opens the closed connection itself and closes it again afterwards.
            da.Fill(ds, USER_TABLES_LIST)
            ' The grid is read-only, so its list offers no new row either.
            ds.Tables(USER_TABLES_LIST).DefaultView.AllowNew = False
            dgTables.DataSource = ds.Tables(USER_TABLES_LIST)
        Catch oException As SqlException
            MessageBox.Show(oException.Number & " " & oException.Message)
        End Try
        ' Reached after success or a caught SqlException alike, so the wait cursor is always
        ' cleared on those paths.
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' End stops the program at once instead of closing the form.
    ''' </summary>
    Private Sub pbExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExit.Click
        End
    End Sub

    Private Sub dgTables_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgTables.DoubleClick
        Dim StoredProcForm As frmStoredProc
        ' An empty list has no row to open.
        If dgTables.DataSource Is Nothing OrElse dgTables.BindingContext(dgTables.DataSource).Count = 0 Then Exit Sub
        StoredProcForm = New frmStoredProc()
        StoredProcForm.SQLConnectionString = fnConnectionString(txtServer.Text, lbDataBases.SelectedItem.ToString(), rbWindows.Checked, txtUserId.Text.Trim(), txtPassword.Text.Trim())
        StoredProcForm.txtServer.Text = txtServer.Text
        StoredProcForm.txtDataBase.Text = lbDataBases.SelectedItem.ToString()
        ' Columns 0 and 1 of the current row hold the schema and the table name, following the
        ' order set in FormatGridColumnStyles.
        StoredProcForm.txtTableOwner.Text = CType(dgTables(dgTables.CurrentRowIndex, 0), String)
        StoredProcForm.txtTableName.Text = CType(dgTables(dgTables.CurrentRowIndex, 1), String)
        ' The main form is hidden while the child form is open modally, then disposed and shown
        ' again after ShowDialog returns.
        Me.Visible = False
        StoredProcForm.ShowDialog(Me)
        StoredProcForm.Dispose()
        Me.Visible = True

    End Sub
    ''' <summary>
    ''' Connects to the master catalog and fills the database list, returning True on success and
    ''' False after reporting a SqlException; the callers shown ignore the result.
    ''' </summary>
    Private Function fnConnect() As Boolean

        Dim cnStr As String
        ' CHARINDEX returns 0 when a name does not occur in the slash-separated string, so master,
        ' tempdb, model and msdb are excluded, along with any name that is a substring of that
        ' string.
        Dim sql As String = "SELECT name FROM sysdatabases WHERE CHARINDEX(name, 'master/tempdb/model/msdb') = 0 ORDER BY name"

        cnStr = fnConnectionString(txtServer.Text, "Master", rbWindows.Checked, txtUserId.Text.Trim(), txtPassword.Text.Trim())
        lbDataBases.Items.Clear()


        Dim cn As New SqlConnection(cnStr)
        Dim cmd As New SqlCommand(sql, cn)
        Dim rdr As SqlDataReader
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The grid is hidden because the database it showed may no longer be in the rebuilt list.
        dgTables.Visible = False
        Try
            cn.Open()
            rdr = cmd.ExecuteReader()

            While rdr.Read()
                lbDataBases.Items.Add(rdr.Item(0))

            End While

            rdr.Close()
            cn.Close()
            fnConnect = True
        Catch oException As SqlException
            MessageBox.Show(oException.Number & " " & oException.Message)
            ' The reader is not closed on this path, but closing the connection ends the session
            ' either way.
            cn.Close()
            fnConnect = False
        End Try
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Function

    ''' <summary>
    ''' SqlConnectionStringBuilder escapes each value as it builds the string, and a Nothing
    ''' argument becomes an empty string. Integrated security is decided by rbWindows.Checked;
    ''' otherwise the user id and password are set.
    ''' </summary>
    Private Function fnConnectionString(ByVal Server As String, ByVal DataBase As String, ByVal WindowsSecurity As Boolean, ByVal UserID As String, ByVal Password As String) As String
        Dim strConnect As New SqlConnectionStringBuilder()
        strConnect.DataSource = If(Server, "")
        strConnect.InitialCatalog = If(DataBase, "")
        If rbWindows.Checked Then
            strConnect.IntegratedSecurity = True
        Else
            strConnect.UserID = If(UserID, "")
            strConnect.Password = If(Password, "")
        End If
        Return strConnect.ConnectionString

    End Function

    Private Sub MenuItemExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExit.Click
        End
    End Sub

    ''' <summary>
    ''' As with the stored procedure form, the main form is hidden while About is shown modally and
    ''' returns once About is disposed.
    ''' </summary>
    Private Sub MenuItemAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAbout.Click
        Dim AboutForm As New frmAbout()
        Me.Visible = False
        AboutForm.ShowDialog(Me)
        AboutForm.Dispose()
        Me.Visible = True
    End Sub

    Private Sub MenuItemConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemConnect.Click
        fnConnect()
    End Sub
End Class
