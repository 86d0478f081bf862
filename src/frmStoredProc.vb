''' <summary>
''' Generates T-SQL insert, update or delete stored procedure scripts for one table, and lets the
''' user save, copy, print or preview them. On load it queries INFORMATION_SCHEMA for the table
''' named in the owner and table text boxes, caches each column's metadata in dtRows, and tallies
''' key, identity and plain data columns. Every generator reads those cached rows and counts, so
''' Load must have run before Generate is clicked. Each generator writes a shared header through
''' storeProcHeader, builds its lines in a Collection, appends them to txtStoredProc and sets
''' ProcName for the save dialog. Printing and preview share pdoc and PrintPageSettings, and
''' ControlButtons enables the output buttons only while the text box holds text.
''' </summary>
Public Class frmStoredProc

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public SQLConnectionString As String
    ''' <summary>
    ''' Set by each generator to the name it gives the procedure, and used by the save dialog as the
    ''' default file name.
    ''' </summary>
    Public ProcName As String = ""
    ''' <summary>
    ''' Single space that the name builders replace with an underscore, so table and column names
    ''' containing spaces become usable identifiers.
    ''' </summary>
    Protected Const Blanc As String = " "
    Dim DemoFlag As Boolean = False
    ''' <summary>
    ''' One row of column metadata from fnBuildColumnListQuery. Identity and PKFflag hold 1 or 0,
    ''' and the length and precision fields are 0 where the query's ISNULL replaced a NULL.
    ''' </summary>
    Structure ColumnsRow
        Dim Schema As String
        Dim TableName As String
        Dim ColumnName As String
        Dim Identity As Integer
        Dim PKFflag As Integer
        Dim DataType As String
        Dim MaxLength As Integer
        Dim NumPrecision As Integer
        Dim NumScale As Integer
        Dim DateTimePrecision As Integer
    End Structure

    ' Control Printing
    Dim PrintPageSettings As New System.Drawing.Printing.PageSettings
    Dim StringToPrint As String
    ' Define the default print font.
    Dim PrintFont As New System.Drawing.Font("Arial", 10)
    ''' <summary>
    ''' Shared by print and preview, and its PrintPage event renders txtStoredProc page by page.
    ''' </summary>
    Private WithEvents pdoc As New System.Drawing.Printing.PrintDocument

    ' Column counts for the table
    Dim ColumnCount As Integer
    ''' <summary>
    ''' Key columns, whether identity or not; used to place the AND separators in WHERE clauses and
    ''' commas in delete parameters.
    ''' </summary>
    Dim PKColCount As Integer
    ''' <summary>
    ''' Columns that are neither key nor identity. These are the only columns an update procedure
    ''' can change.
    ''' </summary>
    Dim DataColCount As Integer
    Dim IdentityColCount As Integer
    ''' <summary>
    ''' Holds a boxed copy of each ColumnsRow, in the order the query returned the columns; every
    ''' generator walks it in that order.
    ''' </summary>
    Dim dtRows As New Collection

    ''' <summary>
    ''' Loads column metadata once per form instance. txtTableOwner and txtTableName must already
    ''' hold the schema and table when the form loads, because the query is built from them here.
    ''' </summary>
    Private Sub frmStoredProc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ColumnCount = 0
        PKColCount = 0
        DataColCount = 0
        IdentityColCount = 0

        ' The schema and table names are embedded as string literals with single quotes doubled,
        ' so a name containing an apostrophe still yields a valid query.
        Dim sqlQuery As String = fnBuildColumnListQuery(Me.txtTableOwner.Text, Me.txtTableName.Text)

        Dim sqlConnection As New SqlClient.SqlConnection(Me.SQLConnectionString)
        Try
            Dim sqlCommand As New SqlClient.SqlCommand(sqlQuery, sqlConnection)
            Dim dtReader As SqlClient.SqlDataReader
            Dim drRowData As ColumnsRow
            sqlConnection.Open()
            dtReader = sqlCommand.ExecuteReader()

            ' drRowData is a structure, so each Add below stores a separate copy and reusing the
            ' same variable across iterations does not overwrite earlier rows.
            While (dtReader.Read())
                With drRowData
                    .Schema = dtReader("TABLE_SCHEMA")
                    .TableName = dtReader("TABLE_NAME")
                    .ColumnName = dtReader("COLUMN_NAME")
                    .Identity = dtReader("IsIdentity")
                    .PKFflag = dtReader("PK_FLAG")
                    .DataType = dtReader("DATA_TYPE")
                    .MaxLength = dtReader("CHARACTER_MAXIMUM_LENGTH")
                    .NumPrecision = dtReader("NUMERIC_PRECISION")
                    .NumScale = dtReader("NUMERIC_SCALE")
                    .DateTimePrecision = dtReader("DATETIME_PRECISION")

                End With

                ' False compares as 0 against these Integer fields, so this counts columns whose
                ' key flag and identity flag are both 0.
                If (drRowData.PKFflag = False And drRowData.Identity = False) Then
                    DataColCount = DataColCount + 1
                End If

                ' An identity primary key is counted in both PKColCount and IdentityColCount, so
                ' the counts can overlap; the generators rely on that when computing their comma
                ' positions.
                If (drRowData.PKFflag = 1) Then
                    PKColCount = PKColCount + 1
                End If

                If drRowData.Identity = 1 Then
                    IdentityColCount = IdentityColCount + 1
                End If


                Me.dtRows.Add(drRowData)
                ColumnCount = ColumnCount + 1
            End While
            ' The tooltips are set only after every row is read; if the query throws, the handler
            ' skips them and the form still opens with no columns.
            Me.ToolTipControl.SetToolTip(Me.rbInsert, "Click to be genrate insert stored procedure")
            Me.ToolTipControl.SetToolTip(Me.rbUpdate, "Click to be genrate update stored procedure")
            Me.ToolTipControl.SetToolTip(Me.rbDelete, "Click to be genrate delete stored procedure")
            Me.ToolTipControl.SetToolTip(Me.pbGenerate, "Click to generate stored procedure for selected table")
            Me.ToolTipControl.SetToolTip(Me.pbSave, "Click to save generated code to the file")
            Me.ToolTipControl.SetToolTip(Me.pbPrint, "Click to print to the default printer")
            Me.ToolTipControl.SetToolTip(Me.pbCopyToClipboard, "Click to copy code to the clipboard")
            Me.ToolTipControl.SetToolTip(Me.pbPrintPreview, "Click to preview printout")
            Me.ToolTipControl.SetToolTip(Me.pbPageSetup, "Click to setup a print page")
            Me.ToolTipControl.SetToolTip(Me.pbExit, "Click to return to the main window")
        Catch ex As System.Data.SqlClient.SqlException
            MessageBox.Show(ex.Number & " " & ex.Message)
            ' Added null reference exception 2005/06/21
        Catch ex2 As NullReferenceException
            MessageBox.Show(ex2.StackTrace, ex2.Message)
        Finally
            ' Closing the connection also closes its reader.
            sqlConnection.Close()
        End Try
        ' Runs after the Finally block so the output buttons start disabled, since the text box is
        ' empty at this point.
        ControlButtons()

    End Sub
    ''' <summary>
    ''' Clears any generated script when focus enters the procedure type group, so old output from a
    ''' different type is not left on screen.
    ''' </summary>
    Private Sub grpProcType_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpProcType.Enter
        txtStoredProc.Clear()
        Call ControlButtons()
    End Sub
    Private Sub pbClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExit.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Regenerates from scratch on each click, because every generator appends to txtStoredProc
    ''' rather than replacing it.
    ''' </summary>
    Private Sub pbGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbGenerate.Click
        txtStoredProc.Clear()
        Cursor.Current = Cursors.WaitCursor
        ' Delete is the fallback when neither insert nor update is checked.
        If Me.rbInsert.Checked Then
            GenerateInsertProc()
        ElseIf Me.rbUpdate.Checked Then
            GenerateUpdateProc()
        Else
            GenerateDeleteProc()
        End If
        ' Re-evaluated after generation because the update generator can exit early with no
        ' output, which must leave the output buttons disabled.
        Call ControlButtons()
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Writes the script as a .sql file, proposing ProcName as the file name.
    ''' </summary>
    Private Sub pbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbSave.Click
        SaveStoredProcedure.Filter = "SQL Scripts (*.sql)|*.sql"
        SaveStoredProcedure.FileName = ProcName
        If SaveStoredProcedure.ShowDialog() = DialogResult.OK AndAlso SaveStoredProcedure.FileName <> "" Then
            ' OpenMode.Output creates or overwrites the file, and PrintLine writes the whole text
            ' followed by one newline before file number 1 is released.
            FileOpen(1, SaveStoredProcedure.FileName, OpenMode.Output)
            PrintLine(1, Me.txtStoredProc.Text)
            FileClose(1)
        End If
    End Sub
    ''' <summary>
    ''' Assigning PrintPageSettings shares the same object that PageSetupDialog edits, so margins
    ''' and orientation chosen there apply here.
    ''' </summary>
    Private Sub pbPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrint.Click
        Try

            ' Define the default page settings.
            pdoc.DefaultPageSettings = PrintPageSettings
            ' Mono's preview leaves its own controller on pdoc, so each run starts from a plain one.
            pdoc.PrintController = New System.Drawing.Printing.StandardPrintController
            StringToPrint = txtStoredProc.Text

            ' Assign it to the PrintDialog control.
            PrintDialog.Document = pdoc

            Dim result As DialogResult
            ' Only an OK result prints; cancelling leaves pdoc untouched.
            result = PrintDialog.ShowDialog()
            If (result = DialogResult.OK) Then
                ' Print the document.
                pdoc.Print()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same pdoc and PrintPageSettings as printing, so the preview pages match what
    ''' pdoc_PrintPage later prints.
    ''' </summary>
    Private Sub pbPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrintPreview.Click
        Dim ppvw As New PrintPreviewDialog()

        Try

            ' Define the default page settings.
            pdoc.DefaultPageSettings = PrintPageSettings
            ' Mono's preview leaves its own controller on pdoc, so each run starts from a plain one.
            pdoc.PrintController = New System.Drawing.Printing.StandardPrintController
            StringToPrint = txtStoredProc.Text

            ' Assign pdoc as the Document to be previewed.
            ppvw.Document = pdoc

            ' Display the PrintPreview dialog.
            ppvw.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub pbPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPageSetup.Click
        Try
            ' The dialog edits PrintPageSettings in place; no copy is returned, and the next print
            ' or preview picks the changes up through DefaultPageSettings.
            PageSetupDialog.PageSettings = PrintPageSettings
            PageSetupDialog.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an insert procedure taking one parameter per non-identity column, so the database
    ''' still supplies identity values. Key parameters are required and all others default to NULL.
    ''' </summary>
    Private Sub GenerateInsertProc()
        Dim rowCount As Integer
        Dim rowPosition As Integer
        Dim DrRowData As ColumnsRow
        Dim prtLines As New Collection

        Dim strOutput As String
        ProcName = "p_Insert" & Me.txtTableName.Text.Replace(Blanc, "_")
        Call storeProcHeader(ProcName, prtLines)


        rowCount = 1
        ' Number of parameters that will be written, used so the last one gets no trailing comma.
        ' For 4 columns with 1 identity it is 3, so parameters 1 and 2 get commas and parameter 3
        ' does not.
        rowPosition = Me.ColumnCount - Me.IdentityColCount
        For Each DrRowData In dtRows

            If DrRowData.Identity = False Then
                strOutput = Space(20) & fnFormatVariableName(DrRowData.ColumnName) & Space(10) & DrRowData.DataType
                ' Character types get their maximum length and decimal or numeric types get
                ' precision and scale; any other type is written bare.
                If DrRowData.DataType.IndexOf("char") >= 0 Then
                    strOutput += " (" & DrRowData.MaxLength & ")"
                ElseIf DrRowData.DataType.IndexOf("decimal") >= 0 Or DrRowData.DataType.IndexOf("numeric") >= 0 Then
                    strOutput += " (" & DrRowData.NumPrecision & ", " & DrRowData.NumScale & ")"
                End If
                ' Only non-key parameters get a NULL default, which makes key values mandatory
                ' when the procedure is called.
                If DrRowData.PKFflag = False Then
                    strOutput += " = NULL"
                End If
                If rowCount < rowPosition Then
                    strOutput += ","
                End If

                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If

        Next
        prtLines.Add("AS")
        ' Insert Error Handling Variable Declarations
        strOutput = vbNewLine & _
                    Space(5) & "DECLARE @ERRORCODE [int], @ERRMSG [varchar] (128)  --- Declare error handling variable " & vbCrLf

        prtLines.Add(strOutput)
        ' Define Insert Statement
        strOutput = Space(5) & "INSERT INTO [" & Me.txtTableOwner.Text & "].[" & Me.txtTableName.Text & "]"
        prtLines.Add(strOutput)
        prtLines.Add(Space(10) & "(")
        ' List column names in Insert statement
        strOutput = ""
        ' Here rowCount is incremented before the test. With rowPosition 3 it becomes 2, 3 and
        ' then 4, so the first two names get commas and the third closes the parenthesis.
        rowCount = 1
        For Each DrRowData In dtRows

            If DrRowData.Identity = False Then
                strOutput = "[" & DrRowData.ColumnName & "]"
                strOutput = Space(11) & strOutput
                rowCount = rowCount + 1
                If rowCount <= rowPosition Then
                    strOutput += ","
                Else
                    strOutput += vbNewLine & Space(10) & ")"
                End If
                prtLines.Add(strOutput)
            End If
        Next
        prtLines.Add(Space(5) & "VALUES(")
        ' List values names in Insert statement
        strOutput = ""
        rowCount = 1
        ' Lists the parameters in the same order as the column list above, so each value lines up
        ' with its column.
        For Each DrRowData In dtRows

            If DrRowData.Identity = False Then
                strOutput = Space(11) & fnFormatVariableName(DrRowData.ColumnName)
                rowCount = rowCount + 1
                If rowCount <= rowPosition Then
                    strOutput += ","
                Else
                    strOutput += vbNewLine & Space(10) & ")"
                End If
                prtLines.Add(strOutput)
            End If
        Next
        ' Checks @@ERROR right after the INSERT; on failure it raises an error naming the
        ' procedure and code and returns -1, otherwise it returns 0.
        prtLines.Add(Space(5) & "SET @ERRORCODE = @@ERROR")
        prtLines.Add(Space(5) & "IF @ERRORCODE <> 0")
        prtLines.Add(Space(8) & "BEGIN")
        strOutput = "SET @ERRMSG = 'Insert failed - ' + OBJECT_NAME(@@PROCID)"

        prtLines.Add(Space(10) & strOutput)
        strOutput = "SET @ERRMSG = @ERRMSG " & "+ 'Error Code: '"
        strOutput += " + CONVERT(CHAR, @ERRORCODE)"

        prtLines.Add(Space(10) & strOutput)
        prtLines.Add(Space(10) & "RAISERROR(@ERRMSG, 16, 1)")
        prtLines.Add(Space(10) & "RETURN -1")
        prtLines.Add(Space(8) & "END")
        prtLines.Add(Space(5) & "RETURN 0" & vbNewLine & "GO")
        ' Restores the session settings switched on by storeProcHeader once the procedure has been
        ' created.
        prtLines.Add("SET QUOTED_IDENTIFIER OFF" & vbNewLine & "GO")
        prtLines.Add("SET ANSI_NULLS OFF" & vbNewLine & "GO")

        Dim strLine As String
        ' Appends rather than assigns, which is why pbGenerate_Click clears the text box first.
        For Each strLine In prtLines
            Me.txtStoredProc.Text &= strLine & vbNewLine
        Next
    End Sub


    ''' <summary>
    ''' Builds an update procedure that looks up the current row by key, keeps each column whose
    ''' parameter is passed as NULL, and updates the rest.
    ''' </summary>
    Private Sub GenerateUpdateProc()
        Dim rowCount As Integer
        Dim rowPosition As Integer
        Dim DrRowData As ColumnsRow
        Dim prtLines As New Collection

        Dim strOutput As String

        ' With no non-key, non-identity column there is nothing to SET, so the procedure is not
        ' generated and the text box stays empty.
        If Me.DataColCount = 0 Then
            MessageBox.Show("All columns on this table are part of primary key. Table cannot be updated.", "Message", MessageBoxButtons.OK)

            Exit Sub
        End If

        ProcName = "p_Update" & Me.txtTableName.Text.Replace(Blanc, "_")
        Call storeProcHeader(ProcName, prtLines)

        ' Create list of parameters that may be updated.
        rowCount = 1
        ' Parameters are written for every non-identity column plus identity columns that are part
        ' of the key, which totals DataColCount + PKColCount. A table with an identity key, key
        ' columns A and B and data columns C and D gets 4 parameters.
        rowPosition = Me.DataColCount + Me.PKColCount
        For Each DrRowData In dtRows

            ' Identity columns outside the key are skipped because they cannot be updated or used
            ' to locate the row.
            If DrRowData.Identity = False Or _
                (DrRowData.Identity = 1 And DrRowData.PKFflag = 1) Then
                strOutput = Space(20) & fnFormatVariableName(DrRowData.ColumnName) & Space(10) & DrRowData.DataType
                If DrRowData.DataType.IndexOf("char") >= 0 Then
                    strOutput += " (" & DrRowData.MaxLength & ")"
                ElseIf DrRowData.DataType.IndexOf("decimal") >= 0 Or DrRowData.DataType.IndexOf("numeric") >= 0 Then
                    strOutput += " (" & DrRowData.NumPrecision & ", " & DrRowData.NumScale & ")"
                End If
                If DrRowData.PKFflag = False Then
                    strOutput += " = NULL"
                End If
                If rowCount < rowPosition Then
                    strOutput += ","
                End If

                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If

        Next

        prtLines.Add("AS")
        strOutput = ""
        rowCount = 1
        ' Declares one @p_ local per updatable column to hold the row's current values, placing
        ' the comma by DataColCount since the same columns are counted in Load.
        For Each DrRowData In dtRows
            If DrRowData.PKFflag = False And DrRowData.Identity = False Then
                If rowCount = 1 Then
                    strOutput = Space(5) & "DECLARE "
                Else
                    'rowCount>=2
                    strOutput = Space(13)
                End If
                strOutput += fnFormatVariableName(DrRowData.ColumnName, "@p_") & Space(10) & DrRowData.DataType

                If DrRowData.DataType.IndexOf("char") >= 0 Then
                    strOutput += " (" & DrRowData.MaxLength & ")"
                ElseIf DrRowData.DataType.IndexOf("decimal") >= 0 Or DrRowData.DataType.IndexOf("numeric") >= 0 Then
                    strOutput += " (" & DrRowData.NumPrecision & ", " & DrRowData.NumScale & ")"

                End If
                If rowCount < Me.DataColCount Then
                    strOutput += ","
                End If

                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If
        Next

        ' Insert Error Handling Variable Declarations
        strOutput = vbNewLine & _
                    Space(5) & "DECLARE @ERRORCODE [int], @ERRMSG [varchar] (128)  --- Declare error handling variable " & vbCrLf
        prtLines.Add(strOutput)

        ' Select Data from the Table Into Parameters
        rowCount = 1
        strOutput = ""

        ' Reads the current values into the @p_ locals, matching the row through the key-column
        ' WHERE clause built next.
        For Each DrRowData In dtRows

            If DrRowData.PKFflag = False And DrRowData.Identity = False Then
                If rowCount = 1 Then
                    strOutput = Space(11) & "SELECT "
                Else
                    strOutput = Space(18)
                End If
                strOutput += fnFormatVariableName(DrRowData.ColumnName, "@p_") & " = [" & DrRowData.ColumnName & "]"

                If rowCount < Me.DataColCount Then
                    strOutput += ","
                End If

                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If
        Next
        ' Define Select Statement
        strOutput = Space(5) & "FROM [" & Me.txtTableOwner.Text & "].[" & Me.txtTableName.Text & "]"
        prtLines.Add(strOutput)

        rowCount = 1
        strOutput = ""
        ' Joins one equality per key column with AND; PKColCount decides where the AND goes, so a
        ' two-column key gives "WHERE [A] = @A AND" followed by "[B] = @B".
        For Each DrRowData In dtRows
            If DrRowData.PKFflag = 1 Then
                If rowCount = 1 Then
                    strOutput = Space(5) & "WHERE "
                Else
                    'Else rowCount>=2
                    strOutput = Space(11)
                End If
                strOutput += "[" & DrRowData.ColumnName & "] = " & fnFormatVariableName(DrRowData.ColumnName)
                If rowCount < Me.PKColCount Then
                    strOutput += " AND "
                End If
                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If

        Next
        prtLines.Add(Space(5) & "SET @ERRORCODE = @@ERROR")
        prtLines.Add(Space(5) & "IF @ERRORCODE <> 0")
        prtLines.Add(Space(8) & "BEGIN")
        strOutput = "SET @ERRMSG = 'Select failed - '"

        prtLines.Add(Space(10) & strOutput)
        prtLines.Add(Space(10) & "GOTO ERROR")
        prtLines.Add(Space(8) & "END")


        ' For every parameter the caller left NULL, copy in the current value, so the UPDATE that
        ' follows leaves that column unchanged. A column named "Order Date" gives "IF @Order_Date
        ' IS NULL SET @Order_Date = @p_Order_Date".
        rowCount = 1
        strOutput = ""
        For Each drRowData In dtRows
            If drRowData.PKFflag = False And drRowData.Identity = False Then
                strOutput = Space(5) & "IF " & fnFormatVariableName(drRowData.ColumnName) & " IS NULL SET " & fnFormatVariableName(drRowData.ColumnName) & " = " & fnFormatVariableName(drRowData.ColumnName, "@p_")
                prtLines.Add(strOutput)
            End If
        Next

        ' Define Update Statement
        strOutput = Space(5) & "UPDATE [" & Me.txtTableOwner.Text & "].[" & Me.txtTableName.Text & "]"
        prtLines.Add(strOutput)

        ' List column names in Update statement
        strOutput = ""
        rowCount = 1
        ' SET lists only updatable columns, so key and identity columns are never changed by this
        ' procedure.
        For Each DrRowData In dtRows

            If DrRowData.PKFflag = False And DrRowData.Identity = False Then
                If rowCount = 1 Then
                    strOutput = Space(11) & "SET "
                Else
                    'Else rowCount >=2
                    strOutput = Space(15)
                End If
                strOutput += "[" & DrRowData.ColumnName & "] = " & fnFormatVariableName(DrRowData.ColumnName)
                If rowCount < Me.DataColCount Then
                    strOutput += ","
                End If
                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If
        Next
        rowCount = 1
        strOutput = ""
        For Each DrRowData In dtRows
            If DrRowData.PKFflag = 1 Then
                If rowCount = 1 Then
                    strOutput = Space(5) & "WHERE "
                Else
                    'rowCount >= 2
                    strOutput = Space(11)
                End If
                strOutput += "[" & DrRowData.ColumnName & "] = " & fnFormatVariableName(DrRowData.ColumnName)
                If rowCount < Me.PKColCount Then
                    strOutput += " AND "
                End If
                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If
        Next

        ' Both failure checks jump to the ERROR label, where the stage text already in @ERRMSG is
        ' extended with the procedure name and error code before the error is raised and -1
        ' returned.
        prtLines.Add(Space(5) & "SET @ERRORCODE = @@ERROR")
        prtLines.Add(Space(5) & "IF @ERRORCODE <> 0")
        prtLines.Add(Space(8) & "BEGIN")
        strOutput = "SET @ERRMSG = 'Update failed - '"

        prtLines.Add(Space(10) & strOutput)
        prtLines.Add(Space(10) & "GOTO ERROR")
        prtLines.Add(Space(8) & "END")
        ' The success path returns 0 before reaching the ERROR label.
        prtLines.Add(Space(5) & "RETURN(0)")
        prtLines.Add(Space(5) & "ERROR:")
        strOutput = "SET @ERRMSG = @ERRMSG " & " + OBJECT_NAME(@@PROCID)" & " + 'Error Code: '"
        strOutput += " + CONVERT(CHAR, @ERRORCODE)"

        prtLines.Add(Space(10) & strOutput)
        prtLines.Add(Space(10) & "RAISERROR(@ERRMSG, 16, 1)")
        prtLines.Add(Space(10) & "RETURN -1")
        prtLines.Add("GO")
        prtLines.Add("SET QUOTED_IDENTIFIER OFF" & vbNewLine & "GO")
        prtLines.Add("SET ANSI_NULLS OFF" & vbNewLine & "GO")
        Dim strLine As String
        For Each strLine In prtLines
            Me.txtStoredProc.Text &= strLine & vbNewLine
        Next

    End Sub

    ''' <summary>
    ''' Builds a delete procedure whose parameters are the key columns only, each required because
    ''' none gets a NULL default.
    ''' </summary>
    Private Sub GenerateDeleteProc()
        Dim rowCount As Integer
        Dim DrRowData As ColumnsRow
        Dim prtLines As New Collection

        Dim strOutput As String
        ProcName = "p_Delete" & Me.txtTableName.Text.Replace(Blanc, "_")
        Call storeProcHeader(ProcName, prtLines)


        ' Create list of parameters .
        rowCount = 1
        ' rowCount is compared with PKColCount so the last key parameter gets no trailing comma.
        For Each drRowData In dtRows

            If drRowData.PKFflag = 1 Then
                strOutput = Space(20) & fnFormatVariableName(drRowData.ColumnName) & Space(10) & drRowData.DataType
                If drRowData.DataType.IndexOf("char") >= 0 Then
                    strOutput += " (" & drRowData.MaxLength & ")"
                ElseIf drRowData.DataType.IndexOf("decimal") >= 0 Or drRowData.DataType.IndexOf("numeric") >= 0 Then
                    strOutput += " (" & drRowData.NumPrecision & ", " & drRowData.NumScale & ")"
                End If
                If rowCount < Me.PKColCount Then
                    strOutput += ","
                End If

                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If

        Next

        prtLines.Add("AS")

        ' Insert Error Handling Variable Declarations
        strOutput = vbNewLine & _
                    Space(5) & "DECLARE @ERRORCODE [int], @ERRMSG [varchar] (128)  --- Declare error handling variable " & vbCrLf
        prtLines.Add(strOutput)

        ' Define Delete Statement
        strOutput = Space(5) & "DELETE FROM [" & Me.txtTableOwner.Text & "].[" & Me.txtTableName.Text & "]"
        prtLines.Add(strOutput)

        ' List column names in Where statement
        rowCount = 1
        ' Matches the row on every key column, joined with AND as in the update procedure.
        For Each drRowData In dtRows

            If drRowData.PKFflag = 1 Then
                If rowCount = 1 Then
                    strOutput = Space(5) & "WHERE "
                Else
                    'rowCount >= 2
                    strOutput = Space(11)
                End If
                strOutput += "[" & drRowData.ColumnName & "] = " & fnFormatVariableName(drRowData.ColumnName)
                If rowCount < Me.PKColCount Then
                    strOutput += " AND "
                End If
                prtLines.Add(strOutput)
                rowCount = rowCount + 1
            End If

        Next
        prtLines.Add(Space(5) & "SET @ERRORCODE = @@ERROR")
        prtLines.Add(Space(5) & "IF @ERRORCODE <> 0")
        prtLines.Add(Space(8) & "BEGIN")
        strOutput = "SET @ERRMSG = 'Delete failed - ' + OBJECT_NAME(@@PROCID)"

        prtLines.Add(Space(10) & strOutput)
        strOutput = "SET @ERRMSG = @ERRMSG " & "+ 'Error Code: '"
        strOutput += " + CONVERT(CHAR, @ERRORCODE)"

        prtLines.Add(Space(10) & strOutput)
        prtLines.Add(Space(10) & "RAISERROR(@ERRMSG, 16, 1)")
        prtLines.Add(Space(10) & "RETURN -1")
        prtLines.Add(Space(8) & "END")
        prtLines.Add(Space(5) & "RETURN 0" & vbNewLine & "GO")
        prtLines.Add("SET QUOTED_IDENTIFIER OFF" & vbNewLine & "GO")
        prtLines.Add("SET ANSI_NULLS OFF" & vbNewLine & "GO")

        Dim strLine As String
        For Each strLine In prtLines
            Me.txtStoredProc.Text &= strLine & vbNewLine
        Next
    End Sub


    ''' <summary>
    ''' Builds the metadata query on INFORMATION_SCHEMA.COLUMNS for one table; text, ntext and image
    ''' columns are left out, so they get no parameters and never appear in a generated script.
    ''' </summary>
    Private Function fnBuildColumnListQuery(ByVal TableSchema As String, ByVal TableName As String) As String
        Dim strQuery As String
        ' When DemoFlag is True, TOP 7 limits the result to at most seven columns.
        If DemoFlag Then
            strQuery = "SELECT TOP 7 TABLE_SCHEMA, "
        Else
            strQuery = "SELECT TABLE_SCHEMA, "
        End If
        ' PK_FLAG is 1 when the column belongs to a PRIMARY KEY constraint on the same table and
        ' schema, and COLUMNPROPERTY reports identity columns as 1. The ISNULL wrappers turn
        ' missing lengths and precisions into 0 so Load can assign them to Integer fields.
        strQuery = strQuery & " TABLE_NAME, COLUMN_NAME,  COLUMNPROPERTY(OBJECT_ID(QUOTENAME(TABLE_SCHEMA) + '.' + QUOTENAME(TABLE_NAME)), COLUMN_NAME, 'IsIdentity' ) AS IsIdentity,  CASE " &
                    "WHEN EXISTS (SELECT *  FROM INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE cu  JOIN " &
                    "INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc ON cu.TABLE_CATALOG = tc.TABLE_CATALOG AND  cu.TABLE_SCHEMA = tc.TABLE_SCHEMA  AND " &
                    "cu.TABLE_NAME = tc.TABLE_NAME  AND cu.CONSTRAINT_NAME = tc.CONSTRAINT_NAME  WHERE(cu.TABLE_NAME = INFORMATION_SCHEMA.COLUMNS.TABLE_NAME)  AND " &
                    "cu.TABLE_SCHEMA = INFORMATION_SCHEMA.COLUMNS.TABLE_SCHEMA AND " &
                    "cu.COLUMN_NAME = INFORMATION_SCHEMA.COLUMNS.COLUMN_NAME AND " &
                    "tc.CONSTRAINT_TYPE = 'PRIMARY KEY') " &
                    "THEN 1 ELSE 0 END PK_FLAG, DATA_TYPE, " &
                    " ISNULL(CHARACTER_MAXIMUM_LENGTH, 0) CHARACTER_MAXIMUM_LENGTH, ISNULL(NUMERIC_PRECISION, 0) NUMERIC_PRECISION, ISNULL(NUMERIC_SCALE, 0) NUMERIC_SCALE, " &
                    "ISNULL(DATETIME_PRECISION, 0) DATETIME_PRECISION " & _
                    " FROM INFORMATION_SCHEMA.COLUMNS " & _
                    " WHERE [TABLE_NAME] = '" & TableName.Replace("'", "''") & "' AND [TABLE_SCHEMA] = '" & TableSchema.Replace("'", "''") & "' AND DATA_TYPE NOT IN ('text', 'ntext', 'image')"
        Return strQuery
    End Function

    Public Function fnFormatVariableName(ByVal colName As String) As String
        Return "@" & colName.Replace(Blanc, "_")
    End Function

    Public Function fnFormatVariableName(ByVal colName As String, ByVal Prefix As String) As String
        Return Prefix & colName.Replace(Blanc, "_")
    End Function


    ''' <summary>
    ''' Selects the whole script before copying, so the clipboard gets everything whatever the user
    ''' had selected.
    ''' </summary>
    Private Sub pbCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCopyToClipboard.Click
        txtStoredProc.SelectAll()
        txtStoredProc.Copy()
    End Sub
    ''' <summary>
    ''' Prints one page per call, continuing from where the previous page ended, and signals another
    ''' page until the whole script is printed.
    ''' </summary>
    Private Sub pdoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdoc.PrintPage
        ' Character offset into the script that persists between calls, so each page starts where
        ' the last one stopped.
        Static p As Integer

        Dim font As New Font("Microsoft Sans Serif", 10)
        ' Print each line of the file.
        Dim length As Integer
        Dim linesPerPage As Integer
        Dim pageWidth As Integer
        Dim pageHeight As Integer
        Dim leftMargin As Integer
        Dim topMargin As Integer
        Dim count As Integer
        Dim FormatRect As RectangleF
        Dim StrFormat As StringFormat
        ' Printable area is the paper size less the margins, taken from the same settings print
        ' and preview assigned to pdoc.
        With pdoc.DefaultPageSettings
            pageHeight = .PaperSize.Height - .Margins.Top - .Margins.Bottom
            pageWidth = .PaperSize.Width - .Margins.Left - .Margins.Right
            leftMargin = .Margins.Left
            topMargin = .Margins.Top
        End With
        ' In landscape the usable width and height trade places, so they are swapped before
        ' fitting text.
        If pdoc.DefaultPageSettings.Landscape Then
            Dim dummy As Integer
            dummy = pageHeight
            pageHeight = pageWidth
            pageWidth = dummy
        End If

        ' Calculate the number of lines per page.
        linesPerPage = CInt(pageHeight / font.Height)
        FormatRect = New RectangleF(leftMargin, topMargin, pageWidth, pageHeight)
        StrFormat = New StringFormat(System.Drawing.StringFormatFlags.LineLimit)

        ' With LineLimit only whole lines are fitted, and count receives how many characters fit
        ' on this page. Mid is 1-based, hence p + 1.
        e.Graphics.MeasureString(Mid(Me.txtStoredProc.Text, p + 1), font, New SizeF(pageWidth, pageHeight), StrFormat, count, length)


        e.Graphics.DrawString(Mid(txtStoredProc.Text, p + 1), font, Brushes.Black, FormatRect, StrFormat)
        ' For a 5000-character script where 3000 fit on page one, p becomes 3000 and another page
        ' is requested; page two starts at character 3001, and if the remaining 2000 fit, p
        ' reaches 5000 and printing stops.
        p = p + count
        ' If more lines exist, print another page.
        If p < Me.txtStoredProc.Text.Length Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            ' Reset after the last page so the next print or preview starts again at the beginning
            ' of the script.
            p = 0
        End If
        font.Dispose()
        StrFormat.Dispose()


    End Sub
    ''' <summary>
    ''' Appends the lines every generated script starts with; callers add parameters straight after
    ''' the CREATE PROCEDURE line this leaves last.
    ''' </summary>
    Private Sub storeProcHeader(ByVal ProcName As String, ByRef prtLines As Collection)

        Dim strOutput As String

        ' Standard Stored Procedure Header information on MSDN
        strOutput = "if exists(select * from dbo.sysobjects where id = object_id(N'[" & Me.txtTableOwner.Text & "].[" & ProcName & "]') and OBJECTPROPERTY(id, N'IsProcedure') = 1)"

        ' Drops an existing procedure of the same name and owner first, so the script can be run
        ' again without failing on CREATE.
        prtLines.Add(strOutput)
        strOutput = vbTab & "drop procedure [" & Me.txtTableOwner.Text & "].[" & ProcName & "]"
        prtLines.Add(strOutput)

        ' GO ends the batch because CREATE PROCEDURE must be the first statement in its batch; the
        ' two SET options are switched on before the procedure is created.
        prtLines.Add("GO")
        prtLines.Add("SET QUOTED_IDENTIFIER ON" & vbNewLine & "GO")
        prtLines.Add("SET ANSI_NULLS ON" & vbNewLine & "GO")
        strOutput = "CREATE PROCEDURE [" & Me.txtTableOwner.Text & "].[" & ProcName & "]"
        prtLines.Add(strOutput)

    End Sub
    ''' <summary>
    ''' Enables save, copy, print, preview and page setup only while the text box holds a script;
    ''' Generate and Exit are left alone.
    ''' </summary>
    Private Sub ControlButtons()

        ' When stored procedure text is empty disable all buttons besides Generage and Close
        If Me.txtStoredProc.Text.Length = 0 Then
            Me.pbPrint.Enabled = False
            Me.pbPrintPreview.Enabled = False
            Me.pbPageSetup.Enabled = False
            Me.pbSave.Enabled = False
            Me.pbCopyToClipboard.Enabled = False
        Else
            Me.pbPrint.Enabled = True
            Me.pbPrintPreview.Enabled = True
            Me.pbPageSetup.Enabled = True
            Me.pbSave.Enabled = True
            Me.pbCopyToClipboard.Enabled = True
        End If

    End Sub

End Class
