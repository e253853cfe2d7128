' Part of a stand-in for SQL Server used to run the application here (it is not SQL Server).
' SqlRewriter splits T-SQL into statements and rewrites the T-SQL that SQLite lacks (only what the
' application sends): TOP, GETDATE, CONVERT, DATEPART, LEFT/RIGHT, '+' on strings, N'..', COLLATE,
' date literals, CLUSTERED / ON [PRIMARY], ALTER VIEW / ALTER TABLE, [dbo]. and INFORMATION_SCHEMA.

Public Enum TokKind
    Word
    Ident       ' [bracketed] or "quoted"
    Str         ' 'literal' (an N prefix is dropped) or x'blob'
    Num
    Param       ' @name or @@name
    Punct
End Enum

Public Class Tok
    Public ReadOnly Kind As TokKind
    Public ReadOnly Text As String
    Public ReadOnly Up As String

    Public Sub New(kind As TokKind, text As String)
        Me.Kind = kind : Me.Text = text : Up = text.ToUpperInvariant()
    End Sub

    ''' <summary>True when this is a word or punctuation equal (ignoring case) to one of texts.</summary>
    Public Function Eq(ParamArray texts As String()) As Boolean
        If Kind <> TokKind.Word AndAlso Kind <> TokKind.Punct Then Return False
        Return texts.Any(Function(x) String.Equals(x, Text, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The name without [ ] or " ", upper case.</summary>
    Public ReadOnly Property Bare As String
        Get
            If Kind = TokKind.Ident Then Return Up.Substring(1, Up.Length - 2)
            Return Up
        End Get
    End Property
End Class

Public Class Rewritten
    Public Verb As String = ""
    Public Statements As New List(Of String)
End Class

Public Module SqlRewriter
    Private ReadOnly StrictDate As New Regex("^(\d{4})[-/](\d{1,2})[-/](\d{1,2})(?: (\d{1,2}):(\d{2})(?::(\d{2})(?:\.\d{1,7})?)?)?$")

    Private ReadOnly TokenRx As New Regex(
        "\s+|--[^\n]*|/\*.*?(?:\*/|$)" &                                  ' white space and comments (dropped)
        "|(?<s>[NnXx]?'(?:[^']|'')*'?)" &                                   ' 'string', N'string', x'blob'
        "|(?<i>\[(?:[^\]]|\]\])*\]?|""[^""]*""?)" &                          ' [name], "name"
        "|(?<p>@@?[\w#$@]*)" &                                              ' @param, @@VERSION
        "|(?<n>0[xX][0-9A-Fa-f]*|(?:\d+\.?\d*|\.\d+)(?:[eE][+-]?\d+)?)" &       ' numbers
        "|(?<w>[\p{L}\p{Nl}_#][\w\p{Nl}\p{No}#$]*)" &                          ' words
        "|(?<o><=|>=|<>|!=|\|\||!<|!>|.)", RegexOptions.Singleline)

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        For Each m As Match In TokenRx.Matches(sql)
            Dim v = m.Value
            If m.Groups("s").Success Then
                ' The N prefix is dropped, so N'..' and '..' are the same here, whereas SQL Server
                ' keeps the first as Unicode and the second in the collation's code page.
                toks.Add(New Tok(TokKind.Str, If(v(0) = "N"c OrElse v(0) = "n"c, v.Substring(1), v)))
            ElseIf m.Groups("i").Success Then
                toks.Add(New Tok(TokKind.Ident, If(v(0) = """"c, "[" & v.Trim(""""c) & "]", v)))
            ElseIf m.Groups("p").Success Then
                toks.Add(New Tok(TokKind.Param, v))
            ElseIf m.Groups("n").Success Then
                toks.Add(New Tok(TokKind.Num, v))
            ElseIf m.Groups("w").Success Then
                toks.Add(New Tok(TokKind.Word, v))
            ElseIf m.Groups("o").Success Then
                toks.Add(New Tok(TokKind.Punct, v))
            End If
        Next
        Return toks
    End Function

    ''' <summary>Statements of a batch, split at ';' (comments dropped).</summary>
    Public Function SplitStatements(sql As String) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        For Each t In Tokenize(sql)
            If t.Eq(";") Then
                If cur.Count > 0 Then result.Add(cur)
                cur = New List(Of Tok)
            Else
                cur.Add(t)
            End If
        Next
        If cur.Count > 0 Then result.Add(cur)
        Return result
    End Function

    Public Function Join(toks As IEnumerable(Of Tok)) As String
        Return String.Join(" ", toks.Select(Function(t) t.Text))
    End Function

    Public Function Rewrite(toks As List(Of Tok), dbName As String) As Rewritten
        Return New StatementRewriter(toks, dbName).Run()
    End Function

    ''' <summary>A date literal ('yyyy/MM/dd', 'yyyy-MM-dd', optionally with a time) in the stored form.</summary>
    Public Function DateLiteral(lit As String) As String
        If Not lit.StartsWith("'") OrElse lit.Length > 40 Then Return lit
        Dim m = StrictDate.Match(lit.Substring(1, lit.Length - 2))
        If Not m.Success Then Return lit
        Dim d = SqlEngine.ParseDate(m.Value, False)
        Return If(d.HasValue, "'" & SqlEngine.FormatDate(d.Value) & "'", lit)
    End Function
End Module

''' <summary>A piece of rewritten SQL; Textual when it is known to be a string (so '+' means ||).</summary>
Friend Class Frag
    Public Text As String
    Public Textual As Boolean
    Public IsPlus As Boolean
    Public IsName As Boolean    ' a word that may be followed by an argument list
    Public Sub New(text As String, Optional textual As Boolean = False)
        Me.Text = text : Me.Textual = textual
    End Sub
End Class

Friend Class StatementRewriter
    Private ReadOnly t As List(Of Tok)
    Private ReadOnly db As String
    Private ddl As Boolean

    ''' <summary>
    ''' This is the process's local clock as text to the second, where SQL Server's GETDATE also
    ''' carries milliseconds.
    ''' </summary>
    Private Shared ReadOnly Now As String = "datetime('now','localtime')"
    Private Shared ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "IN", "VALUES", "EXISTS", "AS", "ON", "AND", "OR", "NOT", "WHERE", "FROM", "JOIN", "SELECT", "THEN",
        "ELSE", "WHEN", "KEY", "OVER", "INTO", "BY", "SET", "CASE", "END", "UNION", "ALL", "IS", "LIKE"}
    Private Shared ReadOnly TextFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "UPPER", "LOWER", "LTRIM", "RTRIM", "TRIM", "REPLACE", "SUBSTR", "SUBSTRING", "LEFT", "RIGHT", "STR"}
    Private Shared ReadOnly TypeNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT", "FLOAT", "REAL", "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY",
        "DATETIME", "SMALLDATETIME", "DATE", "DATETIME2", "TIME", "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT",
        "NTEXT", "BINARY", "VARBINARY", "IMAGE", "UNIQUEIDENTIFIER", "XML", "SYSNAME"}
    Private Shared ReadOnly DateParts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"YEAR", "%Y"}, {"YY", "%Y"}, {"YYYY", "%Y"}, {"MONTH", "%m"}, {"MM", "%m"}, {"M", "%m"},
        {"DAY", "%d"}, {"DD", "%d"}, {"D", "%d"}, {"HOUR", "%H"}, {"HH", "%H"}, {"MINUTE", "%M"}, {"MI", "%M"},
        {"N", "%M"}, {"SECOND", "%S"}, {"SS", "%S"}, {"S", "%S"}, {"DAYOFYEAR", "%j"}, {"DY", "%j"}, {"Y", "%j"},
        {"WEEKDAY", "%w"}, {"DW", "%w"}}

    Public Sub New(toks As List(Of Tok), dbName As String)
        t = toks : db = dbName
    End Sub

    Public Function Run() As Rewritten
        Dim res As New Rewritten
        Dim n = t.Count
        If n = 0 Then Return res
        res.Verb = If(t(0).Kind = TokKind.Word, t(0).Up, "")
        ddl = {"CREATE", "ALTER", "DROP"}.Contains(res.Verb)
        Select Case res.Verb
            ' SET, USE and PRINT are accepted and do nothing: USE does not switch database, and
            ' PRINT sends no message.
            Case "SET", "USE", "PRINT", "GO"
                Return res                                         ' session settings: nothing to do
            Case "TRUNCATE"
                res.Statements.Add("DELETE FROM " & Expr(2, n).Text) : Return res
            Case "DROP"
                If n > 3 AndAlso t(1).Eq("INDEX") Then
                    Dim onAt = Find(2, n, "ON")
                    If onAt > 0 Then res.Statements.Add("DROP INDEX IF EXISTS " & Expr(2, onAt).Text) : Return res
                End If
            Case "EXEC", "EXECUTE"
                ' GetSchema("Columns") of SqlClient calls sp_columns_managed @Catalog, @Owner, @Table, @Column, 0
                Dim first = Enumerable.Range(1, n - 1).FirstOrDefault(Function(j) t(j).Kind <> TokKind.Word AndAlso Not t(j).Eq("."))
                If first > 0 AndAlso t(first - 1).Bare = "SP_COLUMNS_MANAGED" Then
                    Dim where As New List(Of String)
                    Dim names = {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME"}
                    Dim args = Me.Args(first, n)
                    For j = 0 To Math.Min(3, args.Count - 1)
                        Dim v = Expr(args(j)(0), args(j)(1)).Text
                        where.Add("(" & names(j) & "=" & v & " COLLATE NOCASE OR " & v & " IS NULL)")
                    Next
                    res.Statements.Add("SELECT c.*,0 AS IS_SPARSE,0 AS IS_COLUMN_SET,0 AS IS_FILESTREAM FROM (" & InfoSchema("COLUMNS") &
                                       ") c WHERE " & If(where.Count > 0, String.Join(" AND ", where), "1") & " ORDER BY TABLE_NAME,ORDINAL_POSITION")
                    Return res
                End If
            Case "ALTER"
                If n > 2 AndAlso t(1).Eq("VIEW") Then
                    Dim asAt = Find(2, n, "AS")
                    res.Statements.Add("DROP VIEW IF EXISTS " & Expr(2, asAt).Text)
                    res.Statements.Add("CREATE VIEW " & Expr(2, n).Text)
                    Return res
                End If
                If n > 3 AndAlso t(1).Eq("TABLE") AndAlso AlterTable(res) Then Return res
        End Select
        res.Statements.Add(Expr(0, n).Text)
        Return res
    End Function

    ''' <summary>ALTER TABLE forms SQLite lacks. Returns False to pass the statement on unchanged.</summary>
    Private Function AlterTable(res As Rewritten) As Boolean
        Dim n = t.Count
        Dim act = 2
        While act < n AndAlso Not t(act).Eq("ADD", "DROP", "ALTER") : act += 1 : End While
        If act >= n - 1 Then Return False
        Dim table = Expr(2, act).Text
        Dim what = t(act).Up
        ' ALTER COLUMN is dropped as a whole, so a change to NOT NULL or to the type there has no
        ' effect.
        If what = "ALTER" Then Return True                         ' ALTER COLUMN: SQLite columns take any type
        If t(act + 1).Eq("CONSTRAINT") Then
            If what = "DROP" Then res.Statements.Add("DROP INDEX IF EXISTS " & t(act + 2).Text) : Return True
            Dim kindAt = act + 3
            Dim unique = kindAt < n AndAlso t(kindAt).Eq("PRIMARY", "UNIQUE")
            Dim open = Find(kindAt, n, "(")
            ' A primary key added this way becomes only a unique index, so its columns still
            ' accept NULL, unlike a SQL Server primary key.
            If unique AndAlso open > 0 Then                        ' a key becomes a unique index
                res.Statements.Add("CREATE UNIQUE INDEX IF NOT EXISTS " & t(act + 2).Text & " ON " & table &
                                   " (" & Expr(open + 1, Close(open)).Text & ")")
            End If
            Return True                                            ' DEFAULT / CHECK / FOREIGN KEY: ignored
        End If
        Dim first = act + 1
        If t(first).Eq("COLUMN") Then first += 1
        For Each a In Args(first, n)                               ' several columns, one statement each
            res.Statements.Add("ALTER TABLE " & table & " " & what & " COLUMN " & Expr(a(0), a(1)).Text)
        Next
        Return True
    End Function

    ''' <summary>Rewrites tokens a..b-1 (one nesting level; groups recurse).</summary>
    Private Function Expr(a As Integer, b As Integer) As Frag
        Dim pieces As New List(Of Frag)
        Dim limit As String = Nothing
        Dim i = a
        While i < b
            Dim k = t(i)
            Dim nx = If(i + 1 < b, t(i + 1), Nothing)
            If k.Kind = TokKind.Word Then
                If k.Up = "SELECT" Then
                    Add(pieces, New Frag(k.Text)) : i += 1
                    If i < b AndAlso t(i).Eq("DISTINCT", "ALL") Then Add(pieces, New Frag(t(i).Text)) : i += 1
                    If i + 1 < b AndAlso t(i).Eq("TOP") Then
                        If t(i + 1).Eq("(") Then
                            Dim c = Close(i + 1)
                            limit = "(" & Expr(i + 2, c).Text & ")" : i = c + 1
                        Else
                            limit = t(i + 1).Text : i += 2
                        End If
                        ' PERCENT and WITH TIES are dropped, so TOP 10 PERCENT returns at most 10
                        ' rows, and tied rows past the limit are not added.
                        If i < b AndAlso t(i).Eq("PERCENT") Then i += 1
                        If i + 1 < b AndAlso t(i).Eq("WITH") AndAlso t(i + 1).Eq("TIES") Then i += 2
                    End If
                    Continue While
                End If
                If nx IsNot Nothing AndAlso nx.Eq("(") Then
                    Dim c = Close(i + 1)
                    Dim f = CallFrag(k, i + 2, c)
                    If f IsNot Nothing Then
                        If f.Text <> "" Then Add(pieces, f)
                        i = c + 1 : Continue While
                    End If
                    If ddl AndAlso k.Up = "WITH" Then i = c + 1 : Continue While ' index options
                End If
                Select Case k.Up
                    Case "CLUSTERED", "NONCLUSTERED"
                        i += 1 : Continue While
                    Case "ON", "TEXTIMAGE_ON"
                        If nx IsNot Nothing AndAlso nx.Bare = "PRIMARY" AndAlso
                           (nx.Kind = TokKind.Ident OrElse i + 2 >= b OrElse Not t(i + 2).Eq("KEY")) Then i += 2 : Continue While
                    Case "COLLATE"
                        ' Every collation becomes NOCASE, which folds case only for ASCII letters,
                        ' so accented and full-width letters still compare case-sensitively.
                        Add(pieces, New Frag("COLLATE NOCASE")) : i += 2 : Continue While
                    Case "CURRENT_TIMESTAMP"
                        Add(pieces, New Frag("(" & Now & ")")) : i += 1 : Continue While
                    Case "INFORMATION_SCHEMA"
                        If nx IsNot Nothing AndAlso nx.Eq(".") AndAlso i + 2 < b Then
                            Dim view = InfoSchema(t(i + 2).Bare)
                            If view IsNot Nothing Then Add(pieces, New Frag("(" & view & ")")) : i += 3 : Continue While
                        End If
                End Select
            End If
            If (k.Kind = TokKind.Word OrElse k.Kind = TokKind.Ident) AndAlso k.Bare = "DBO" AndAlso nx IsNot Nothing AndAlso nx.Eq(".") Then
                i += 2 : Continue While                            ' [dbo].name -> name
            End If
            If k.Kind = TokKind.Str Then
                Add(pieces, New Frag(DateLiteral(k.Text), True))
            ElseIf ddl AndAlso k.Kind = TokKind.Ident AndAlso TypeNames.Contains(k.Bare) AndAlso i > 0 AndAlso
                   (t(i - 1).Kind = TokKind.Ident OrElse t(i - 1).Kind = TokKind.Word) Then
                Add(pieces, New Frag(k.Bare))                      ' [col] [nvarchar](10): SQLite wants the type bare
            ElseIf k.Kind = TokKind.Param AndAlso k.Text.StartsWith("@@") Then
                Add(pieces, New Frag(GlobalVariable(k.Up)))
            ElseIf k.Eq("(") Then
                Dim c = Close(i)
                If Not (c = i + 2 AndAlso t(i + 1).Eq("MAX")) Then ' nvarchar(max) -> nvarchar
                    Dim inner = Expr(i + 1, c)
                    Add(pieces, New Frag("(" & inner.Text & ")", inner.Textual))
                End If
                i = c
            ElseIf k.Eq("+") Then
                pieces.Add(New Frag("+") With {.IsPlus = True})
            Else
                Add(pieces, New Frag(k.Text) With {.IsName = k.Kind = TokKind.Word AndAlso Not Keywords.Contains(k.Text)})
            End If
            i += 1
        End While
        Dim textual = MarkConcatenation(pieces)
        Dim sb As New StringBuilder()
        For Each p In pieces
            If sb.Length > 0 AndAlso Not p.Text.StartsWith(",") AndAlso Not p.Text.StartsWith(")") Then sb.Append(" "c)
            sb.Append(p.Text)
        Next
        If limit IsNot Nothing Then sb.Append(" LIMIT ").Append(limit)
        Return New Frag(sb.ToString(), textual OrElse (pieces.Count = 1 AndAlso pieces(0).Textual))
    End Function

    ''' <summary>Appends a piece, gluing a.b names together and a name to its argument list.</summary>
    Private Shared Sub Add(pieces As List(Of Frag), f As Frag)
        If pieces.Count > 0 Then
            Dim last = pieces(pieces.Count - 1)
            If Not last.IsPlus AndAlso (f.Text = "." OrElse (last.Text.EndsWith(".") AndAlso Not last.Textual) OrElse
                                        (last.IsName AndAlso f.Text.StartsWith("("))) Then
                last.Text &= f.Text
                last.Textual = last.Textual OrElse f.Textual
                last.IsName = f.Text = "." OrElse (last.IsName AndAlso Not f.Text.StartsWith("(") AndAlso f.IsName)
                Return
            End If
        End If
        pieces.Add(f)
    End Sub

    ''' <summary>In each chain a + b + c with a textual operand, '+' becomes '||'.</summary>
    Private Shared Function MarkConcatenation(pieces As List(Of Frag)) As Boolean
        Dim any = False, s = 0
        While s < pieces.Count
            Dim e = s
            While e + 2 < pieces.Count AndAlso pieces(e + 1).IsPlus AndAlso Not pieces(e + 2).IsPlus : e += 2 : End While
            If e > s AndAlso Not pieces(s).IsPlus Then
                Dim textual = False
                For j = s To e Step 2 : textual = textual OrElse pieces(j).Textual : Next
                If textual Then
                    ' A chain with no operand known to be text, such as two string columns, keeps
                    ' '+', which SQLite treats as numeric addition where SQL Server would
                    ' concatenate.
                    For j = s + 1 To e Step 2 : pieces(j).Text = "||" : Next
                    any = True
                End If
            End If
            s = e + 1
        End While
        Return any
    End Function

    ''' <summary>A T-SQL function call name(args) at tokens a..c-1, or Nothing when it needs no rewrite.</summary>
    Private Function CallFrag(k As Tok, a As Integer, c As Integer) As Frag
        Dim args = Me.Args(a, c)
        Dim x = Function(j As Integer) Expr(args(j)(0), args(j)(1)).Text
        Select Case k.Up
            Case "GETDATE", "SYSDATETIME", "GETUTCDATE"
                Return New Frag(If(k.Up = "GETUTCDATE", "datetime('now')", Now))
            Case "CONVERT"
                If args.Count < 2 Then Return Nothing
                Dim ty = t(args(0)(0)).Bare
                Dim lenAt = Find(args(0)(0), args(0)(1), "(")
                Dim len = If(lenAt > 0 AndAlso t(lenAt + 1).Kind = TokKind.Num, t(lenAt + 1).Text, Nothing)
                Return Converted(ty, x(1), If(args.Count > 2, x(2), Nothing), len)
            Case "CAST"
                Dim asAt = LastTop(a, c, "AS")
                If asAt < 0 Then Return Nothing
                Dim ty = t(asAt + 1).Bare
                ' Casts to types other than dates go to SQLite unchanged. There, CAST(x AS
                ' VARCHAR(10)) does not cut the value to 10 characters as SQL Server does.
                If Not ty.StartsWith("DATE") AndAlso ty <> "SMALLDATETIME" Then Return Nothing
                Return Converted(ty, Expr(a, asAt).Text, Nothing, Nothing)
            Case "LEFT"
                If args.Count <> 2 Then Return Nothing
                Return New Frag("substr(" & x(0) & ",1," & x(1) & ")", True)
            Case "RIGHT"
                If args.Count <> 2 Then Return Nothing
                Return New Frag("substr(" & x(0) & ",max(length(" & x(0) & ")-(" & x(1) & ")+1,1))", True)
            Case "SUBSTRING"
                Return New Frag("substr(" & String.Join(",", Enumerable.Range(0, args.Count).Select(x)) & ")", True)
            Case "LEN"
                Return New Frag("length(rtrim(" & x(0) & "))")
            Case "ISNULL"
                Return New Frag("ifnull(" & x(0) & "," & x(1) & ")", Expr(args(0)(0), args(0)(1)).Textual)
            Case "CHARINDEX"
                ' A third argument, the start position, is ignored.
                Return New Frag("instr(" & x(1) & "," & x(0) & ")")
            Case "DATEPART", "YEAR", "MONTH", "DAY"
                Dim part = If(k.Up = "DATEPART", t(args(0)(0)).Bare, k.Up)
                Dim value = x(If(k.Up = "DATEPART", 1, 0))
                If Not DateParts.ContainsKey(part) Then Return Nothing
                Dim e = "CAST(strftime('" & DateParts(part) & "',todatetime(" & value & ")) AS INTEGER)"
                ' The day of the week runs from 1 on Sunday to 7 on Saturday, as with SQL Server's
                ' default DATEFIRST of 7. Other DATEFIRST settings are not followed.
                Return New Frag(If(DateParts(part) = "%w", "(" & e & "+1)", e))
            Case "DB_NAME"
                Return New Frag(Quote(db), True)
            Case "SCOPE_IDENTITY"
                Return New Frag("last_insert_rowid()")
            Case "NEWID"
                ' This gives 32 lower-case hex digits without hyphens, not the 36-character form
                ' that SQL Server's NEWID gives.
                Return New Frag("lower(hex(randomblob(16)))", True)
            Case "USER_NAME", "SUSER_SNAME", "SUSER_NAME", "CURRENT_USER"
                Return New Frag("'dbo'", True)
            Case "SERVERPROPERTY"
                Dim prop = x(0).Trim("'"c).ToUpperInvariant()
                Dim v As String = "NULL"
                Select Case prop
                    Case "PRODUCTVERSION" : v = Quote(TdsSession.ProductVersion)
                    Case "PRODUCTLEVEL" : v = "'RTM'"
                    Case "EDITION" : v = "'Express Edition (stand-in on SQLite ' || sqlite_version() || ')'"
                    Case "ENGINEEDITION" : v = "4"
                    Case "MACHINENAME", "SERVERNAME" : v = Quote(Environment.MachineName)
                    Case "COLLATION" : v = "'Japanese_CI_AS'"
                    Case "ISINTEGRATEDSECURITYONLY", "ISCLUSTERED", "ISFULLTEXTINSTALLED" : v = "0"
                End Select
                Return New Frag(v)
            Case "IDENTITY"
                If ddl Then Return New Frag("")                    ' IDENTITY(1,1) in a column definition
        End Select
        If TextFunctions.Contains(k.Up) Then
            Return New Frag(k.Text & "(" & String.Join(",", Enumerable.Range(0, args.Count).Select(x)) & ")", True)
        End If
        Return Nothing
    End Function

    ''' <summary>CONVERT(type, value[, style]) / CAST(value AS date type) in SQLite terms.</summary>
    Private Function Converted(ty As String, value As String, style As String, len As String) As Frag
        Select Case ty
            Case "INT", "INTEGER", "BIGINT", "SMALLINT", "TINYINT", "BIT"
                Return New Frag("CAST(" & value & " AS INTEGER)")
            Case "FLOAT", "REAL", "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY"
                Return New Frag("CAST(" & value & " AS REAL)")
            Case "DATETIME", "SMALLDATETIME", "DATETIME2", "DATETIMEOFFSET"
                Return New Frag("todatetime(" & value & ")")
            Case "DATE"
                ' This gives midnight of that day as datetime text, not a date-only value.
                Return New Frag("datetime(todatetime(" & value & "),'start of day')")
            Case "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "TEXT", "NTEXT", "SYSNAME"
                Dim e = If(style Is Nothing, "CAST(" & value & " AS TEXT)", "datestyle(" & value & "," & style & ")")
                ' Without a length nothing is cut, where SQL Server's CONVERT to varchar without a
                ' length stops at 30 characters.
                If len IsNot Nothing Then e = "substr(" & e & ",1," & len & ")"
                Return New Frag(e, True)
        End Select
        Return New Frag("CAST(" & value & " AS " & ty & ")")
    End Function

    ''' <summary>A derived table standing for an INFORMATION_SCHEMA view, built from sqlite_master.</summary>
    Private Function InfoSchema(view As String) As String
        Dim head = "SELECT " & Quote(db) & " AS TABLE_CATALOG,'dbo' AS TABLE_SCHEMA,m.name AS TABLE_NAME"
        Dim src = " FROM sqlite_master m WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite!_%' ESCAPE '!'"
        Select Case view
            Case "TABLES"
                Return head & ",CASE m.type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE" & src
            Case "VIEWS"
                Return head & ",m.sql AS VIEW_DEFINITION,'NONE' AS CHECK_OPTION,'NO' AS IS_UPDATABLE" & src.Replace("('table','view')", "('view')")
            Case "COLUMNS"
                Dim sb As New StringBuilder(head)
                sb.Append(",p.name AS COLUMN_NAME,p.cid+1 AS ORDINAL_POSITION,p.dflt_value AS COLUMN_DEFAULT")
                sb.Append(",CASE WHEN p.""notnull""=1 OR p.pk>0 THEN 'NO' ELSE 'YES' END AS IS_NULLABLE")
                For Each col In {"DATA_TYPE", "CHARACTER_MAXIMUM_LENGTH", "CHARACTER_OCTET_LENGTH", "NUMERIC_PRECISION",
                                 "NUMERIC_PRECISION_RADIX", "NUMERIC_SCALE", "DATETIME_PRECISION", "CHARACTER_SET_CATALOG",
                                 "CHARACTER_SET_SCHEMA", "CHARACTER_SET_NAME", "COLLATION_CATALOG", "COLLATION_SCHEMA",
                                 "COLLATION_NAME", "DOMAIN_CATALOG", "DOMAIN_SCHEMA", "DOMAIN_NAME"}
                    sb.Append(",colinfo(p.type,'").Append(col).Append("') AS ").Append(col)
                Next
                Return sb.ToString() & src.Replace(" WHERE", " JOIN pragma_table_info(m.name) p WHERE")
        End Select
        Return Nothing
    End Function

    Private Function GlobalVariable(name As String) As String
        Select Case name
            Case "@@VERSION" : Return "('Microsoft SQL Server stand-in " & TdsSession.ProductVersion & " on SQLite ' || sqlite_version())"
            Case "@@IDENTITY" : Return "last_insert_rowid()"
            ' changes() counts only the rows changed by the last INSERT, UPDATE or DELETE, so
            ' after a SELECT it does not give the number of rows selected.
            Case "@@ROWCOUNT" : Return "changes()"
            Case "@@SERVERNAME" : Return Quote(Environment.MachineName)
            Case "@@LANGUAGE" : Return "'us_english'"
            ' These are always 0, whatever transactions are open or errors have occurred.
            Case "@@TRANCOUNT", "@@ERROR" : Return "0"
        End Select
        Return name
    End Function

    Private Shared Function Quote(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    ' ---- token helpers --------------------------------------------------------------------------

    Private Function Close(open As Integer) As Integer
        Dim depth = 0
        For i = open To t.Count - 1
            If t(i).Eq("(") Then depth += 1
            If t(i).Eq(")") Then depth -= 1 : If depth = 0 Then Return i
        Next
        Throw New FormatException("unbalanced parentheses in: " & Join(t))
    End Function

    ''' <summary>Index of the first word/punctuation w at depth 0 in a..b-1, or -1.</summary>
    Private Function Find(a As Integer, b As Integer, w As String) As Integer
        Dim i = a
        While i < b
            If t(i).Eq(w) Then Return i
            If t(i).Eq("(") Then i = Close(i)
            i += 1
        End While
        Return -1
    End Function

    Private Function LastTop(a As Integer, b As Integer, w As String) As Integer
        Dim found = -1, i = a
        While i < b
            If t(i).Eq(w) Then found = i
            If t(i).Eq("(") Then i = Close(i)
            i += 1
        End While
        Return found
    End Function

    ''' <summary>The comma-separated ranges {start, end} at depth 0 in a..b-1.</summary>
    Private Function Args(a As Integer, b As Integer) As List(Of Integer())
        Dim res As New List(Of Integer())
        Dim s = a, i = a
        While i < b
            If t(i).Eq("(") Then
                i = Close(i)
            ElseIf t(i).Eq(",") Then
                res.Add({s, i}) : s = i + 1
            End If
            i += 1
        End While
        If b > a Then res.Add({s, b})
        Return res
    End Function
End Class
