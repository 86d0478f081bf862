Imports spg

''' <summary>The database jobs, against the SQL Server stand-in.</summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Picks out message boxes by the runtime type name alone, since MessageText shows that a
    ''' message box here is shown as a form; Answer uses it as the predicate to find the box in
    ''' Application.OpenForms.
    ''' </summary>
    Private Shared Function IsMessageBox(ByVal form As Form) As Boolean
        Return form.GetType().Name = "MessageBoxForm"
    End Function

    ''' <summary>
    ''' Each expected line ends with vbNewLine, the last one too, so Assert.Contains must match
    ''' every line whole; for example, Lines("A", "B") is "A" &amp; vbNewLine &amp; "B" &amp;
    ''' vbNewLine.
    ''' </summary>
    Private Shared Function Lines(ParamArray text As String()) As String
        Return String.Join(vbNewLine, text) & vbNewLine
    End Function

    <Fact>
    Sub ConnectListsUserDatabasesSortedWithoutSystemOnes()
        ' Connected logs in with SQL Server security as tester; "Right1" is the password these
        ' tests expect the server to accept.
        Using main = Connected("Right1")
            Assert.Equal({"Archive", "Depot", "Shop"}, main.lbDataBases.Items.Cast(Of String)())
        End Using
    End Sub

    <Fact>
    Sub WrongPasswordShowsTheServerErrorAndListsNothing()
        ' Answer only starts a timer, so it must run before Connect. The box's own message loop
        ' runs the timer's ticks while pbConnect.PerformClick inside Connected is still blocked.
        Dim message As String = Nothing
        Answer(AddressOf IsMessageBox, Sub(box)
                                           message = MessageText(box)
                                           box.Close()
                                       End Sub)
        Using main = Connected("Wrong1")
            ' Mono's SqlClient repeats the server's message on further lines.
            Assert.StartsWith("18456 Login failed for user 'tester'." & vbLf, message)
            ' A failed login is expected to leave the list empty, not partly filled.
            Assert.Empty(main.lbDataBases.Items)
        End Using
    End Sub

    <Fact>
    Sub DatabaseListsItsBaseTablesWithConstraintsOnly()
        Using main = Connected("Right1")
            ' Setting SelectedItem raises the list's selection events, which are expected to fill
            ' dgTables before the next line reads it.
            main.lbDataBases.SelectedItem = "Shop"
            ' The grid's DataSource is read back as a DataTable: column 0 holds the owner and
            ' column 1 the table name, and they are joined as owner.name for the comparison.
            Dim rows = CType(main.dgTables.DataSource, DataTable).Rows.Cast(Of DataRow)()
            Assert.Equal({"dbo.Customers", "dbo.OrderLines", "dbo.Tags", "dbo.Tickets", "dbo.Wide", "Sales.Orders"}, rows.Select(Function(r) r(0) & "." & r(1)))
            Assert.True(main.dgTables.Visible)
        End Using
    End Sub

    <Fact>
    Sub AnotherDatabaseCanBeBrowsedAfterTheGridWasUsed()
        ' Browses Archive and focuses the grid before switching databases, so the grid is rebound
        ' while it has focus and a current row.
        Using main = Connected("Right1")
            main.lbDataBases.SelectedItem = "Archive"
            main.dgTables.Focus()
            main.lbDataBases.SelectedItem = "Shop"
            ' Row 2 of Shop's list is dbo.Tags. The click must make it current through the grid's
            ' own handlers.
            ClickRowHeader(main.dgTables, 2)
            Assert.Equal(2, main.dgTables.CurrentRowIndex)
            main.lbDataBases.SelectedItem = "Depot"
            ClickRowHeader(main.dgTables, 0)
            ' Row 0 of Depot is expected to be Bins. Column 1 holds the table name, as in the test
            ' above.
            Assert.Equal("Bins", main.dgTables(main.dgTables.CurrentRowIndex, 1))
        End Using
    End Sub

    ''' <summary>No public member clicks a row header: the grid's own mouse handlers take the click.</summary>
    Private Shared Sub ClickRowHeader(ByVal grid As DataGrid, ByVal row As Integer)
        ' The bounds of column 0 give the row's first data cell. Going 5 pixels left of it lands
        ' in the row header, at half the row's height; a cell at Left 40, Top 20, Height 18 gives
        ' the point (35, 29).
        Dim cell = grid.GetCellBounds(row, 0)
        Dim click As New MouseEventArgs(MouseButtons.Left, 1, cell.Left - 5, cell.Top + cell.Height \ 2, 0)
        ' The handlers run in the order down, then up, as a real click; they are protected, so
        ' reflection calls them.
        For Each handler In {"OnMouseDown", "OnMouseUp"}
            GetType(DataGrid).GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(grid, {click})
        Next
    End Sub

    <Fact>
    Sub DoubleClickOpensTheTableInTheStoredProcWindowUntilItCloses()
        Using main = Connected("Right1")
            ' OnDoubleClick is protected on Control, so reflection invokes it on the grid to raise
            ' DoubleClick as a user's double-click would.
            Dim doubleClick = Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(main.dgTables, {EventArgs.Empty})
            ' An empty list opens nothing.
            main.lbDataBases.SelectedItem = "Archive"
            doubleClick()
            ' The main window stays visible, which shows that no Stored Procedure window was
            ' opened for the empty list.
            Assert.True(main.Visible)
            main.lbDataBases.SelectedItem = "Shop"
            ' Row 1 of Shop is dbo.OrderLines, the table the assertion on fields expects.
            main.dgTables.CurrentRowIndex = 1
            Dim fields As String() = Nothing
            Dim script As String = Nothing
            Dim mainVisibleMeanwhile = True
            ' The reply reads the four fields, generates a Delete script and records whether the
            ' main window is visible while this window is modal. It then clicks Exit so that the
            ' double-click call can return.
            Answer(Function(f) TypeOf f Is frmStoredProc,
                   Sub(f)
                       Dim sp = CType(f, frmStoredProc)
                       fields = {sp.txtServer.Text, sp.txtDataBase.Text, sp.txtTableOwner.Text, sp.txtTableName.Text}
                       script = Generated(sp, sp.rbDelete)
                       mainVisibleMeanwhile = main.Visible
                       sp.pbExit.PerformClick()
                   End Sub)
            doubleClick()
            ' ServerName carries the port, so the window must receive the server text exactly as
            ' the main window holds it.
            Assert.Equal({ServerName, "Shop", "dbo", "OrderLines"}, fields)
            Assert.Contains("@OrderId          int,", script)
            Assert.False(mainVisibleMeanwhile)
            Assert.True(main.Visible)
        End Using
    End Sub

    <Fact>
    Sub InsertTakesEveryColumnButTheIdentity()
        ' StoredProc builds and fills frmStoredProc directly, with a login to Shop, the way the
        ' main window does.
        Using sp = StoredProc("Customers")
            Dim script = Generated(sp, sp.rbInsert)
            ' The script opens by checking dbo.sysobjects for a procedure named p_Insert followed
            ' by the table name.
            Assert.StartsWith("if exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[p_InsertCustomers]')", script)
            ' CustomerId is missing from the parameters, since it is the identity column. A column
            ' name with a space becomes a parameter with an underscore (Country Code gives
            ' @Country_Code), and the last parameter has no comma.
            Assert.Contains(Lines("CREATE PROCEDURE [dbo].[p_InsertCustomers]",
                                  "                    @Name          nvarchar (40) = NULL,",
                                  "                    @Country_Code          char (2) = NULL,",
                                  "                    @Credit          decimal (10, 2) = NULL",
                                  "AS"), script)
            Assert.Contains(Lines("     INSERT INTO [dbo].[Customers]",
                                  "          (",
                                  "           [Name],",
                                  "           [Country Code],",
                                  "           [Credit]",
                                  "          )",
                                  "     VALUES(",
                                  "           @Name,",
                                  "           @Country_Code,",
                                  "           @Credit",
                                  "          )",
                                  "     SET @ERRORCODE = @@ERROR"), script)
            ' ProcName is the name that Save offers as the file name.
            Assert.Equal("p_InsertCustomers", sp.ProcName)
        End Using
        ' Outside dbo the identity column is looked up in the table's own schema.
        Using sp = StoredProc("Orders", "Sales")
            ' Only @Note is left as a parameter, so the identity column of Sales.Orders was found
            ' and dropped.
            Assert.Contains(Lines("CREATE PROCEDURE [Sales].[p_InsertOrders]",
                                  "                    @Note          nvarchar (20) = NULL",
                                  "AS"), Generated(sp, sp.rbInsert))
        End Using
    End Sub

    <Fact>
    Sub InsertRequiresKeyColumns()
        Using sp = StoredProc("OrderLines")
            ' Key columns get no "= NULL" default, so callers must pass them; Product is not in
            ' the key and defaults to NULL.
            Assert.Contains(Lines("                    @OrderId          int,",
                                  "                    @Line_No          smallint,",
                                  "                    @Product          varchar (30) = NULL",
                                  "AS"), Generated(sp, sp.rbInsert))
        End Using
    End Sub

    <Fact>
    Sub UpdateKeepsOldValuesForNullArguments()
        Using sp = StoredProc("Customers")
            Dim script = Generated(sp, sp.rbUpdate)
            ' The key column comes first and has no default. Every other column gets a nullable
            ' parameter and a @p_ local of the same type.
            Assert.Contains(Lines("CREATE PROCEDURE [dbo].[p_UpdateCustomers]",
                                  "                    @CustomerId          int,",
                                  "                    @Name          nvarchar (40) = NULL,",
                                  "                    @Country_Code          char (2) = NULL,",
                                  "                    @Credit          decimal (10, 2) = NULL",
                                  "AS",
                                  "     DECLARE @p_Name          nvarchar (40),",
                                  "             @p_Country_Code          char (2),",
                                  "             @p_Credit          decimal (10, 2)"), script)
            ' The current row, found by its key, is read into the locals before anything is
            ' changed.
            Assert.Contains(Lines("           SELECT @p_Name = [Name],",
                                  "                  @p_Country_Code = [Country Code],",
                                  "                  @p_Credit = [Credit]",
                                  "     FROM [dbo].[Customers]",
                                  "     WHERE [CustomerId] = @CustomerId"), script)
            ' A NULL argument is replaced by the stored value, so that column keeps its old value.
            ' As a result, this procedure cannot set a column to NULL.
            Assert.Contains(Lines("     IF @Name IS NULL SET @Name = @p_Name",
                                  "     IF @Country_Code IS NULL SET @Country_Code = @p_Country_Code",
                                  "     IF @Credit IS NULL SET @Credit = @p_Credit",
                                  "     UPDATE [dbo].[Customers]",
                                  "           SET [Name] = @Name,",
                                  "               [Country Code] = @Country_Code,",
                                  "               [Credit] = @Credit",
                                  "     WHERE [CustomerId] = @CustomerId"), script)
        End Using
    End Sub

    <Fact>
    Sub UpdateDeclaresNoLocalForAnIdentityOutsideTheKey()
        Using sp = StoredProc("Tickets")
            ' The final "" makes the expected text end with an empty line, so @p_Title is the only
            ' local in the DECLARE.
            Assert.Contains(Lines("                    @Code          char (4),",
                                  "                    @Title          nvarchar (50) = NULL",
                                  "AS",
                                  "     DECLARE @p_Title          nvarchar (50)",
                                  ""), Generated(sp, sp.rbUpdate))
        End Using
    End Sub

    <Fact>
    Sub UpdateOfATableOfKeysOnlyShowsAMessageAndNoScript()
        ' Every column of Tags is in its key, so an update would have nothing left to SET.
        Using sp = StoredProc("Tags")
            Dim message As String = Nothing
            Answer(AddressOf IsMessageBox, Sub(box)
                                               message = MessageText(box)
                                               box.Close()
                                           End Sub)
            Assert.Equal("", Generated(sp, sp.rbUpdate))
            Assert.Equal("All columns on this table are part of primary key. Table cannot be updated.", message)
            ' With no script, Save stays disabled.
            Assert.False(sp.pbSave.Enabled)
        End Using
    End Sub

    <Fact>
    Sub DeleteJoinsTheKeyColumnsWithAnd()
        Using sp = StoredProc("OrderLines")
            ' Delete takes only the key columns as parameters.
            Assert.Contains(Lines("CREATE PROCEDURE [dbo].[p_DeleteOrderLines]",
                                  "                    @OrderId          int,",
                                  "                    @Line_No          smallint",
                                  "AS"), Generated(sp, sp.rbDelete))
            ' The text is read from txtStoredProc itself. " AND " leaves a trailing space at the
            ' end of each joined line except the last.
            Assert.Contains(Lines("     DELETE FROM [dbo].[OrderLines]",
                                  "     WHERE [OrderId] = @OrderId AND ",
                                  "           [Line No] = @Line_No",
                                  "     SET @ERRORCODE = @@ERROR"), sp.txtStoredProc.Text)
        End Using
    End Sub

    <Fact>
    Sub OutputButtonsFollowTheScriptAndAnotherTypeClearsIt()
        Using sp = StoredProc("Customers")
            Dim outputs = {sp.pbSave, sp.pbCopyToClipboard, sp.pbPrint, sp.pbPrintPreview, sp.pbPageSetup}
            ' Save, Copy, Print, Print Preview and Page Setup are all expected to be disabled
            ' before anything is generated.
            Assert.All(outputs, Sub(b) Assert.False(b.Enabled))
            Generated(sp, sp.rbInsert)
            Assert.All(outputs, Sub(b) Assert.True(b.Enabled))
            ' Moving focus to another procedure type is expected to clear the script and disable
            ' the buttons again.
            sp.rbUpdate.Focus()
            Assert.Equal("", sp.txtStoredProc.Text)
            Assert.All(outputs, Sub(b) Assert.False(b.Enabled))
        End Using
    End Sub

    <Fact>
    Sub SaveWritesTheScriptToTheFileChosen()
        ' A new folder with a random name under the temp path keeps the written file apart from
        ' other runs.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Using sp = StoredProc("Customers")
            Dim script = Generated(sp, sp.rbDelete)
            Dim offered As String = Nothing
            Answer(Function(f) f.Text = "Save As",
                   Sub(dialog)
                       ' The file-name box is found by its text being equal to ProcName, which
                       ' proves that name is offered by default. The box is then given a full path
                       ' into the folder.
                       Dim name = Descendants(dialog).OfType(Of ComboBox)().First(Function(c) c.Text = sp.ProcName)
                       offered = name.Text
                       name.Text = IO.Path.Combine(folder, name.Text)
                       Press(dialog, "Save")
                   End Sub)
            sp.pbSave.PerformClick()
            Assert.Equal("p_DeleteCustomers", offered)
            ' The file gets the .sql extension and holds the script followed by one more newline.
            Assert.Equal(script & vbNewLine, IO.File.ReadAllText(IO.Path.Combine(folder, "p_DeleteCustomers.sql")))
        End Using
    End Sub

    <Fact>
    Sub CopyPutsTheScriptOnTheClipboard()
        Using sp = StoredProc("Customers")
            Dim script = Generated(sp, sp.rbInsert)
            sp.pbCopyToClipboard.PerformClick()
            ' Unlike Save, the clipboard holds the script exactly, with no added newline.
            Assert.Equal(script, Clipboard.GetText())
        End Using
    End Sub
End Class
