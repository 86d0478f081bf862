' A stand-in for SQL Server, for the Stored Procedure Generator only: answers the program's three
' catalog queries (sysdatabases, INFORMATION_SCHEMA.TABLES, INFORMATION_SCHEMA.COLUMNS) from the
' catalog and from what the query text says. Anything else is an error.

Public Class QueryException
    Inherits Exception
    Public ReadOnly Number As Integer

    Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

''' <summary>A result set: column names, which of them are text (the others are int), rows.</summary>
Public Class Result
    Public Names As New List(Of String)
    Public IsText As New List(Of Boolean)
    Public Rows As New List(Of Object())
End Class

Partial Public Class Catalog
    Private Const Options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Const Literal As String = "N?'((?:[^']|'')*)'"
    Private Shared ReadOnly TextFields As String() = {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME", "DATA_TYPE"}

    Function Answer(ByVal sql As String, ByVal database As Database) As Result
        Dim m = Regex.Match(sql, "^\s*SELECT\s+name\s+FROM\s+sysdatabases(?:\s+WHERE\s+CHARINDEX\s*\(\s*name\s*,\s*" & Literal & "\s*\)\s*=\s*0)?(\s+ORDER\s+BY\s+name(\s+DESC)?)?\s*;?\s*$", Options)
        If m.Success Then
            Dim hidden = Unescape(m.Groups(1).Value)
            Dim names = Databases.Select(Function(d) d.Name).Where(Function(n) Not m.Groups(1).Success OrElse hidden.IndexOf(n, StringComparison.OrdinalIgnoreCase) < 0).ToList()
            If m.Groups(2).Success Then names.Sort(StringComparer.OrdinalIgnoreCase)
            If m.Groups(3).Success Then names.Reverse()
            Return NewResult({"name"}, names.Select(Function(n) New Object() {n}))
        End If

        m = Regex.Match(sql, "^\s*SELECT\s+TABLE_SCHEMA\s*,\s*TABLE_NAME\s+FROM\s+INFORMATION_SCHEMA\.TABLES\s+tb\s+WHERE\s+TABLE_TYPE\s*=\s*" & Literal &
            "(\s+AND\s+EXISTS\s*\(\s*SELECT\s+\*\s+FROM\s+INFORMATION_SCHEMA\.TABLE_CONSTRAINTS\s+cs\s+WHERE\s*\(\s*cs\.TABLE_CATALOG\s*=\s*tb\.TABLE_CATALOG\s*\)\s+AND\s+cs\.CONSTRAINT_SCHEMA\s*=\s*tb\.TABLE_SCHEMA\s+AND\s+cs\.TABLE_NAME\s*=\s*tb\.TABLE_NAME\s*\))?\s*;?\s*$", Options)
        If m.Success Then
            Dim type = Unescape(m.Groups(1).Value)
            Return NewResult({"TABLE_SCHEMA", "TABLE_NAME"},
                From t In database.Tables
                Where Same(If(t.IsView, "VIEW", "BASE TABLE"), type) AndAlso (Not m.Groups(2).Success OrElse t.Constraints.Count > 0)
                Select New Object() {t.Schema, t.Name})
        End If

        ' The select list is greedy, so the subquery's FROM stays inside it.
        m = Regex.Match(sql, "^\s*SELECT\s+(?:TOP\s+(\d+)\s+)?(.*)\s+FROM\s+INFORMATION_SCHEMA\.COLUMNS\s+WHERE\s+(.*?)\s*;?\s*$", Options)
        If m.Success Then Return Columns(m, database)
        ' Every statement outside the three shapes above fails with error 102, the number SQL
        ' Server gives for incorrect syntax, even valid T-SQL that SQL Server would run.
        Throw New QueryException(102, "The SQL Server stand-in does not answer this statement.")
    End Function

    Private Shared Function NewResult(ByVal names As String(), ByVal rows As IEnumerable(Of Object())) As Result
        Dim result As New Result
        result.Names.AddRange(names)
        result.IsText.AddRange(names.Select(Function(n) True))
        result.Rows.AddRange(rows)
        Return result
    End Function

    ''' <summary>
    ''' INFORMATION_SCHEMA.COLUMNS with the columns and aliases that the select list names, in each
    ''' table's column order, filtered by the WHERE conditions joined by AND.
    ''' </summary>
    Private Function Columns(ByVal m As Match, ByVal database As Database) As Result
        Dim result As New Result
        Dim expressions As New List(Of String)
        For Each item In SplitTop(m.Groups(2).Value, ",")
            Dim aliased = Regex.Match(item, "^(.+?)\s+(?:AS\s+)?(\[[^\]]+\]|\w+)$", Options)
            Dim expression = If(aliased.Success, aliased.Groups(1).Value, item)
            expressions.Add(expression)
            result.Names.Add(Unquote(If(aliased.Success, aliased.Groups(2).Value, item)))
            result.IsText.Add(TextFields.Contains(Unquote(expression).ToUpperInvariant()))
        Next
        Dim conditions = SplitTop(m.Groups(3).Value, "\s+AND\s+")
        For Each table In database.Tables
            For Each column In table.Columns
                If conditions.All(Function(c) Holds(c, database, table, column)) Then
                    result.Rows.Add(expressions.Select(Function(e) Evaluate(e, database, table, column)).ToArray())
                End If
            Next
        Next
        If m.Groups(1).Success Then result.Rows = result.Rows.Take(CInt(m.Groups(1).Value)).ToList()
        Return result
    End Function

    Private Shared Function Holds(ByVal condition As String, ByVal database As Database, ByVal table As Table, ByVal column As Column) As Boolean
        Dim m = Regex.Match(condition, "^(\[?\w+\]?)\s*=\s*" & Literal & "$", Options)
        If m.Success Then Return Same(CStr(Field(m.Groups(1).Value, database, table, column)), Unescape(m.Groups(2).Value))
        m = Regex.Match(condition, "^(\[?\w+\]?)\s+(NOT\s+)?IN\s*\((.*)\)$", Options)
        If m.Success Then
            Dim value = CStr(Field(m.Groups(1).Value, database, table, column))
            Dim found = Regex.Matches(m.Groups(3).Value, Literal).Cast(Of Match)().Any(Function(l) Same(Unescape(l.Groups(1).Value), value))
            ' A NULL field with NOT IN counts as not found and keeps the row, whereas in SQL
            ' Server NULL NOT IN (...) is unknown and drops it.
            Return found <> m.Groups(2).Success
        End If
        ' Only = and IN against string literals are read here; LIKE, <>, IS NULL, OR and every
        ' other condition fail with error 102, though SQL Server accepts them.
        Throw New QueryException(102, "The SQL Server stand-in does not answer the condition " & condition)
    End Function

    Private Shared Function Evaluate(ByVal expression As String, ByVal database As Database, ByVal table As Table, ByVal column As Column) As Object
        If Regex.IsMatch(expression, "^\[?\w+\]?$") Then Return Field(expression, database, table, column)
        Dim m = Regex.Match(expression, "^ISNULL\s*\(\s*(\[?\w+\]?)\s*,\s*(-?\d+)\s*\)$", Options)
        If m.Success Then Return If(Field(m.Groups(1).Value, database, table, column), CInt(m.Groups(2).Value))
        m = Regex.Match(expression, "^COLUMNPROPERTY\s*\(\s*OBJECT_ID\s*\((.*)\)\s*,\s*COLUMN_NAME\s*,\s*'IsIdentity'\s*\)$", Options)
        If m.Success Then
            ' OBJECT_ID takes schema.name, each part plain or in brackets. A one-part name is looked
            ' for in the default schema, dbo: elsewhere it is NULL.
            Dim parts = Regex.Matches(StringValue(m.Groups(1).Value, database, table, column), "\[(?:[^\]]|\]\])*\]|[^.\[\]]+").
                Cast(Of Match)().Select(Function(p) Unquote(p.Value)).ToList()
            If parts.Count = 1 Then parts.Insert(0, "dbo")
            Dim owner = database.Tables.FirstOrDefault(Function(t) Same(t.Schema, parts(0)) AndAlso Same(t.Name, parts(1)))
            Dim found = owner?.Columns.FirstOrDefault(Function(c) Same(c.Name, column.Name))
            If found Is Nothing Then Return Nothing
            Return If(found.IsIdentity, 1, 0)
        End If
        m = Regex.Match(expression, "^CASE\s+WHEN\s+EXISTS\s*\(.*\bCONSTRAINT_TYPE\s*=\s*" & Literal & "\s*\)\s*THEN\s+(\d+)\s+ELSE\s+(\d+)\s+END$", Options)
        If m.Success Then
            Dim type = Unescape(m.Groups(1).Value)
            Dim used = table.Constraints.Any(Function(k) Same(k.Type, type) AndAlso k.Columns.Any(Function(n) Same(n, column.Name)))
            Return CInt(m.Groups(If(used, 2, 3)).Value)
        End If
        Throw New QueryException(102, "The SQL Server stand-in does not answer the expression " & expression)
    End Function

    ''' <summary>A string expression: literals, fields and QUOTENAME of them, joined by +.</summary>
    Private Shared Function StringValue(ByVal expression As String, ByVal database As Database, ByVal table As Table, ByVal column As Column) As String
        Dim value = ""
        For Each part In SplitTop(expression, "\+")
            Dim literalPart = Regex.Match(part, "^" & Literal & "$", Options)
            Dim quotedPart = Regex.Match(part, "^QUOTENAME\s*\((.*)\)$", Options)
            If literalPart.Success Then
                value &= Unescape(literalPart.Groups(1).Value)
            ElseIf quotedPart.Success Then
                ' The value is bracketed whatever its length, whereas SQL Server's QUOTENAME gives
                ' NULL for input over 128 characters.
                value &= "[" & StringValue(quotedPart.Groups(1).Value, database, table, column).Replace("]", "]]") & "]"
            Else
                ' A NULL field adds an empty string here, whereas SQL Server, with
                ' CONCAT_NULL_YIELDS_NULL on by default, makes the whole expression NULL.
                value &= CStr(Field(part, database, table, column))
            End If
        Next
        Return value
    End Function

    Private Shared Function Field(ByVal name As String, ByVal database As Database, ByVal table As Table, ByVal column As Column) As Object
        ' Only these nine fields are known; others that SQL Server's INFORMATION_SCHEMA.COLUMNS
        ' has, such as ORDINAL_POSITION, IS_NULLABLE or COLUMN_DEFAULT, end in error 207 here.
        Select Case Unquote(name).ToUpperInvariant()
            Case "TABLE_CATALOG" : Return database.Name
            Case "TABLE_SCHEMA" : Return table.Schema
            Case "TABLE_NAME" : Return table.Name
            Case "COLUMN_NAME" : Return column.Name
            Case "DATA_TYPE" : Return column.DataType
            Case "CHARACTER_MAXIMUM_LENGTH" : Return column.MaxLength
            Case "NUMERIC_PRECISION" : Return column.Precision
            Case "NUMERIC_SCALE" : Return column.Scale
            Case "DATETIME_PRECISION" : Return column.DateTimePrecision
        End Select
        Throw New QueryException(207, "Invalid column name '" & Unquote(name) & "'.")
    End Function

    Private Shared Function Unescape(ByVal text As String) As String
        Return text.Replace("''", "'")
    End Function

    ''' <summary>Splits at a separator that stands outside parentheses and string literals.</summary>
    Private Shared Function SplitTop(ByVal text As String, ByVal separator As String) As List(Of String)
        Dim pattern As New Regex("\G(?:" & separator & ")", RegexOptions.IgnoreCase)
        Dim parts As New List(Of String)
        Dim depth = 0
        Dim quoted = False
        Dim start = 0
        Dim i = 0
        While i < text.Length
            Dim c = text(i)
            If c = "'"c Then quoted = Not quoted
            If Not quoted AndAlso c = "("c Then depth += 1
            If Not quoted AndAlso c = ")"c Then depth -= 1
            Dim found = If(quoted OrElse depth > 0, Nothing, pattern.Match(text, i))
            If found IsNot Nothing AndAlso found.Success Then
                parts.Add(text.Substring(start, i - start).Trim())
                i += found.Length
                start = i
            Else
                i += 1
            End If
        End While
        parts.Add(text.Substring(start).Trim())
        Return parts
    End Function
End Class
