' A stand-in for SQL Server, for the Stored Procedure Generator only: the catalog that the T-SQL
' scripts named at start describe (logins, databases, tables with their columns and constraints,
' views), read in the plainest form that covers them.

Public Class Column
    Public Name As String
    Public DataType As String
    Public MaxLength As Integer?
    Public Precision As Integer?
    Public Scale As Integer?
    Public DateTimePrecision As Integer?
    Public IsIdentity As Boolean
End Class

Public Class Constraint
    ''' <summary>PRIMARY KEY, UNIQUE, FOREIGN KEY or CHECK.</summary>
    Public Type As String
    Public Columns As New List(Of String)
End Class

Public Class Table
    Public Schema As String
    Public Name As String
    Public IsView As Boolean
    Public Columns As New List(Of Column)
    Public Constraints As New List(Of Constraint)
End Class

Public Class Database
    Public Name As String
    Public Tables As New List(Of Table)
End Class

Partial Public Class Catalog
    ''' <summary>Login name to password.</summary>
    Public Logins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Databases As New List(Of Database)

    Private Shared ReadOnly TokenPattern As New Regex("--[^\n]*|/\*.*?\*/|\s+|N?'(?:[^']|'')*'|\[(?:[^\]]|\]\])*\]|""[^""]*""|[\w@#$]+|.", RegexOptions.Singleline)

    ''' <summary>
    ''' The four system databases start with no tables or views here, whereas on SQL Server msdb,
    ''' for one, lists many base tables in its INFORMATION_SCHEMA.TABLES.
    ''' </summary>
    Sub New()
        For Each name In {"master", "tempdb", "model", "msdb"}
            Databases.Add(New Database With {.Name = name})
        Next
    End Sub

    Function FindDatabase(ByVal name As String) As Database
        Return Databases.FirstOrDefault(Function(d) Same(d.Name, name))
    End Function

    Shared Function Same(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Reads one script: CREATE LOGIN, CREATE DATABASE, USE, CREATE SCHEMA, CREATE TABLE and CREATE
    ''' VIEW, in batches separated by GO.
    ''' </summary>
    Sub Load(ByVal path As String)
        Dim current = FindDatabase("master")
        For Each batch In Regex.Split(File.ReadAllText(path), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Dim tokens = TokenPattern.Matches(batch).Cast(Of Match)().Select(Function(m) m.Value).
                Where(Function(t) Not (Char.IsWhiteSpace(t(0)) OrElse t.StartsWith("--") OrElse t.StartsWith("/*"))).ToList()
            Dim i = 0
            While i < tokens.Count
                Dim word = tokens(i).ToUpperInvariant()
                Dim what = If(i + 1 < tokens.Count, tokens(i + 1).ToUpperInvariant(), "")
                If word = ";" Then
                    i += 1
                    Continue While
                ElseIf word = "USE" Then
                    current = FindDatabase(Unquote(tokens(i + 1)))
                    If current Is Nothing Then Throw New InvalidDataException(path & ": no database " & tokens(i + 1))
                    i += 2
                ElseIf word = "CREATE" AndAlso what = "LOGIN" Then
                    ' CREATE LOGIN name WITH PASSWORD = 'secret'
                    Logins(Unquote(tokens(i + 2))) = Unquote(tokens(i + 6))
                    i += 7
                ElseIf word = "CREATE" AndAlso what = "DATABASE" Then
                    Databases.Add(New Database With {.Name = Unquote(tokens(i + 2))})
                    i += 3
                ElseIf word = "CREATE" AndAlso what = "SCHEMA" Then
                    ' Schemas are not kept: each table names its own.
                    i += 3
                ElseIf word = "CREATE" AndAlso what = "TABLE" Then
                    Dim table = NewTable(tokens, i + 2)
                    Dim open = tokens.IndexOf("(", i)
                    Dim close = GroupEnd(tokens, open)
                    For Each item In SplitItems(tokens, open + 1, close)
                        ReadItem(table, item)
                    Next
                    current.Tables.Add(table)
                    i = close + 1
                ElseIf word = "CREATE" AndAlso what = "VIEW" Then
                    ' A view stands alone in its batch: the rest is its definition.
                    Dim view = NewTable(tokens, i + 2)
                    ' A view gets no columns here, so INFORMATION_SCHEMA.COLUMNS shows none for
                    ' it, whereas SQL Server lists each column of the view's select list.
                    view.IsView = True
                    current.Tables.Add(view)
                    i = tokens.Count
                Else
                    ' Any other statement, such as INSERT, ALTER TABLE or CREATE INDEX, stops the
                    ' load with InvalidDataException, where SQL Server would run it.
                    Throw New InvalidDataException(path & ": not understood near " & tokens(i) & " " & what)
                End If
                ' Options such as CHECK_POLICY = OFF run on to the next statement.
                While i < tokens.Count AndAlso Not {";", "CREATE", "USE"}.Contains(tokens(i).ToUpperInvariant())
                    i += 1
                End While
            End While
        Next
    End Sub

    ''' <summary>
    ''' The schema is taken as written even when no CREATE SCHEMA made it, whereas SQL Server
    ''' refuses a table in a schema that does not exist.
    ''' </summary>
    Private Shared Function NewTable(ByVal tokens As List(Of String), ByVal at As Integer) As Table
        ' [schema].[name] or name, which is dbo's.
        If tokens(at + 1) = "." Then Return New Table With {.Schema = Unquote(tokens(at)), .Name = Unquote(tokens(at + 2))}
        Return New Table With {.Schema = "dbo", .Name = Unquote(tokens(at))}
    End Function

    ''' <summary>
    ''' One column definition with its inline constraints, or one table constraint.
    ''' </summary>
    Private Shared Sub ReadItem(ByVal table As Table, ByVal item As List(Of String))
        Dim column As Column = Nothing
        Dim i = 0
        If Not {"CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK"}.Contains(item(0).ToUpperInvariant()) Then
            column = New Column With {.Name = Unquote(item(0)), .DataType = Unquote(item(1)).ToLowerInvariant()}
            Dim args As New List(Of String)
            i = 2
            If i < item.Count AndAlso item(i) = "(" Then
                Dim close = GroupEnd(item, i)
                args = item.GetRange(i + 1, close - i - 1).Where(Function(t) t <> ",").ToList()
                i = close + 1
            End If
            SetSizes(column, args)
            table.Columns.Add(column)
        End If
        Dim foreignKey = False
        While i < item.Count
            Dim word = item(i).ToUpperInvariant()
            Dim type As String = Nothing
            Select Case word
                Case "IDENTITY"
                    column.IsIdentity = True
                Case "PRIMARY"
                    type = "PRIMARY KEY"
                Case "UNIQUE"
                    type = "UNIQUE"
                Case "FOREIGN"
                    type = "FOREIGN KEY"
                    foreignKey = True
                Case "REFERENCES"
                    If Not foreignKey Then type = "FOREIGN KEY"
                    ' The referenced table and its columns are not this table's.
                    While i + 1 < item.Count AndAlso item(i + 1) <> "(" AndAlso Not IsConstraintWord(item(i + 1))
                        i += 1
                    End While
                Case "CHECK"
                    type = "CHECK"
            End Select
            If type IsNot Nothing Then
                Dim constraint As New Constraint With {.Type = type}
                Dim j = i + 1
                While j < item.Count AndAlso {"KEY", "CLUSTERED", "NONCLUSTERED"}.Contains(item(j).ToUpperInvariant())
                    j += 1
                End While
                If type <> "CHECK" AndAlso word <> "REFERENCES" AndAlso j < item.Count AndAlso item(j) = "(" Then
                    Dim close = GroupEnd(item, j)
                    constraint.Columns.AddRange(item.GetRange(j + 1, close - j - 1).
                        Where(Function(t) Not {",", "ASC", "DESC"}.Contains(t.ToUpperInvariant())).Select(AddressOf Unquote))
                    j = close + 1
                ElseIf column IsNot Nothing Then
                    constraint.Columns.Add(column.Name)
                End If
                table.Constraints.Add(constraint)
                i = j - 1
            End If
            ' Skips IDENTITY (1, 1), DEFAULT (0), CHECK (...) and the referenced columns.
            If i + 1 < item.Count AndAlso item(i + 1) = "(" Then i = GroupEnd(item, i + 1)
            i += 1
        End While
    End Sub

    Private Shared Function IsConstraintWord(ByVal token As String) As Boolean
        Return {"CONSTRAINT", "PRIMARY", "UNIQUE", "CHECK", "NULL", "NOT", "DEFAULT", "ON"}.Contains(token.ToUpperInvariant())
    End Function

    ''' <summary>
    ''' The sizes INFORMATION_SCHEMA.COLUMNS gives for a type and its declared arguments.
    ''' </summary>
    Private Shared Sub SetSizes(ByVal column As Column, ByVal args As List(Of String))
        Dim first As Integer? = Nothing
        If args.Count > 0 Then first = If(Same(args(0), "max"), -1, CInt(args(0)))
        With column
            ' Types without a case here keep every size null, text and ntext among them, for which
            ' SQL Server's INFORMATION_SCHEMA.COLUMNS gives a CHARACTER_MAXIMUM_LENGTH of
            ' 2147483647 and 1073741823.
            Select Case .DataType
                Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary"
                    .MaxLength = If(first, 1)
                Case "tinyint", "smallint", "int", "bigint"
                    .Precision = {3, 5, 10, 19}({"tinyint", "smallint", "int", "bigint"}.ToList().IndexOf(.DataType))
                    .Scale = 0
                Case "decimal", "numeric"
                    .Precision = If(first, 18)
                    .Scale = If(args.Count > 1, CInt(args(1)), 0)
                Case "money"
                    .Precision = 19
                    .Scale = 4
                Case "smallmoney"
                    .Precision = 10
                    .Scale = 4
                ' The argument is ignored, so float(24) reports data type float and precision 53
                ' here, whereas SQL Server stores float(1) through float(24) as real, with
                ' precision 24.
                Case "float"
                    .Precision = 53
                Case "real"
                    .Precision = 24
                Case "datetime"
                    .DateTimePrecision = 3
                Case "smalldatetime", "date"
                    .DateTimePrecision = 0
                Case "time", "datetime2", "datetimeoffset"
                    .DateTimePrecision = If(first, 7)
            End Select
        End With
    End Sub

    Private Shared Function GroupEnd(ByVal tokens As List(Of String), ByVal open As Integer) As Integer
        Dim depth = 0
        For i = open To tokens.Count - 1
            If tokens(i) = "(" Then depth += 1
            If tokens(i) = ")" Then depth -= 1
            If depth = 0 Then Return i
        Next
        Throw New InvalidDataException("no closing parenthesis")
    End Function

    ''' <summary>The comma-separated items between two tokens, at the outer level.</summary>
    Private Shared Function SplitItems(ByVal tokens As List(Of String), ByVal first As Integer, ByVal last As Integer) As List(Of List(Of String))
        Dim items As New List(Of List(Of String)) From {New List(Of String)}
        Dim i = first
        While i < last
            If tokens(i) = "," Then
                items.Add(New List(Of String))
            ElseIf tokens(i) = "(" Then
                Dim close = GroupEnd(tokens, i)
                items.Last().AddRange(tokens.GetRange(i, close - i + 1))
                i = close
            Else
                items.Last().Add(tokens(i))
            End If
            i += 1
        End While
        Return items.Where(Function(item) item.Count > 0).ToList()
    End Function

    ''' <summary>A name or string as written, without its brackets or quotes.</summary>
    Shared Function Unquote(ByVal token As String) As String
        If token.StartsWith("[") Then Return token.Substring(1, token.Length - 2).Replace("]]", "]")
        If token.StartsWith("""") Then Return token.Substring(1, token.Length - 2)
        If token.StartsWith("N'") Then token = token.Substring(1)
        If token.StartsWith("'") Then Return token.Substring(1, token.Length - 2).Replace("''", "'")
        Return token
    End Function
End Class
