Imports System.Data.SqlClient
Imports spg
Imports SqlServerStandIn

''' <summary>
''' The SQL Server stand-in, started once in this process on a free port with the tests' own
''' catalog.sql, and the windows of the program logged in to it.
''' </summary>
Module StandIn
    Private ReadOnly Server As New Lazy(Of TdsServer)(
        Function()
            Dim catalog As New Catalog()
            catalog.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalog.sql"))
            Return New TdsServer(catalog, 0)
        End Function)

    ReadOnly Property ServerName As String
        Get
            Return "LocalHost," & Server.Value.Port
        End Get
    End Property

    ''' <summary>The main window after Connect with SQL Server security.</summary>
    Function Connected(ByVal password As String) As frmMain
        Dim main = Shown(New frmMain())
        main.rbSQLServer.PerformClick()
        main.txtServer.Text = ServerName
        main.txtUserId.Text = "tester"
        main.txtPassword.Text = password
        main.pbConnect.PerformClick()
        Return main
    End Function

    ''' <summary>The Stored Procedure window as the main window fills it, for a table of Shop.</summary>
    Function StoredProc(ByVal table As String, Optional ByVal owner As String = "dbo") As frmStoredProc
        Dim login As New SqlConnectionStringBuilder With {.DataSource = ServerName, .InitialCatalog = "Shop", .UserID = "tester", .Password = "Right1"}
        Dim form As New frmStoredProc With {.SQLConnectionString = login.ConnectionString}
        form.txtServer.Text = ServerName
        form.txtDataBase.Text = "Shop"
        form.txtTableOwner.Text = owner
        form.txtTableName.Text = table
        Return Shown(form)
    End Function

    Function Generated(ByVal form As frmStoredProc, ByVal type As RadioButton) As String
        type.Checked = True
        form.pbGenerate.Focus()
        form.pbGenerate.PerformClick()
        Return form.txtStoredProc.Text
    End Function

    ''' <summary>The text of a message box that Mono shows as a form.</summary>
    Function MessageText(ByVal box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box))
    End Function
End Module
