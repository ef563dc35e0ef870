' Stand-in for Microsoft SQL Server: turns T-SQL expressions and predicates (a ScriptDom tree) into
' PostgreSQL SQL text; T-SQL variables become parameters ($n) through the session.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Friend Class Translator
    Friend ReadOnly Sess As TSqlSession
    ''' <summary>Inside a PostgreSQL function body: variables are emitted as "@name" identifiers.</summary>
    Friend FunctionMode As Boolean
    ''' <summary>UPDATE/DELETE … FROM: unqualified columns of the target table get its name in FROM.</summary>
    Private qualifyCols As HashSet(Of String)
    Private qualifyAlias As String
    ''' <summary>SELECT @v = … inside a function: the values are named "f0", "f1" …</summary>
    Friend AliasSetVars As Boolean
    ''' <summary>Variables replaced by fixed SQL (typed NULLs when probing a function's result columns).</summary>
    Friend Substitutes As Dictionary(Of String, String)
    Private noNameCount As Integer

    Friend Sub New(ByVal session As TSqlSession)
        Sess = session
    End Sub

    Friend Shared Function Q(ByVal name As String) As String
        Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    Friend Shared Function QKeep(ByVal name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Friend Shared Function Lit(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Friend Function NoName() As String
        noNameCount += 1
        Return """" & TSqlSession.NoNamePrefix & noNameCount & """"
    End Function

    ' ---------------------------------------------------------------- names
    Friend Shared Function TableName(ByVal n As SchemaObjectName) As String
        ' Only the last part of the name is kept, lowercased, so dbo.T, other.T and db.other.T all
        ' reach table t through PostgreSQL's search path. SQL Server resolves the schema and
        ' database parts.
        Return Q(n.BaseIdentifier.Value)
    End Function

    Friend Function Var(ByVal name As String) As String
        If Substitutes IsNot Nothing AndAlso Substitutes.ContainsKey(name) Then Return Substitutes(name)
        If FunctionMode Then Return Q(name)
        Return Sess.VarParam(name)
    End Function

    ' ---------------------------------------------------------------- scalar expressions
    Friend Function Expr(ByVal e As ScalarExpression) As String
        Select Case True
            Case TypeOf e Is ColumnReferenceExpression
                Return ColumnRef(DirectCast(e, ColumnReferenceExpression))
            Case TypeOf e Is IntegerLiteral
                Return DirectCast(e, IntegerLiteral).Value
            Case TypeOf e Is NumericLiteral
                Return DirectCast(e, NumericLiteral).Value
            Case TypeOf e Is RealLiteral
                Return "(" & DirectCast(e, RealLiteral).Value & ")::float8"
            Case TypeOf e Is MoneyLiteral
                Return DirectCast(e, MoneyLiteral).Value.TrimStart("$"c)
            Case TypeOf e Is StringLiteral
                Return Lit(DirectCast(e, StringLiteral).Value)
            Case TypeOf e Is NullLiteral
                Return "NULL"
            Case TypeOf e Is BinaryLiteral
                Dim v = DirectCast(e, BinaryLiteral).Value
                Return "'\x" & v.Substring(2) & "'::bytea"
            Case TypeOf e Is VariableReference
                Return Var(DirectCast(e, VariableReference).Name)
            Case TypeOf e Is GlobalVariableExpression
                Return Sess.GlobalVar(DirectCast(e, GlobalVariableExpression).Name)
            Case TypeOf e Is ParenthesisExpression
                Return "(" & Expr(DirectCast(e, ParenthesisExpression).Expression) & ")"
            Case TypeOf e Is UnaryExpression
                Dim u = DirectCast(e, UnaryExpression)
                Dim op = If(u.UnaryExpressionType = UnaryExpressionType.Negative, "-", If(u.UnaryExpressionType = UnaryExpressionType.BitwiseNot, "~", "+"))
                Return "(" & op & Expr(u.Expression) & ")"
            Case TypeOf e Is BinaryExpression
                Return Binary(DirectCast(e, BinaryExpression))
            Case TypeOf e Is FunctionCall
                Return FuncCall(DirectCast(e, FunctionCall))
            Case TypeOf e Is LeftFunctionCall
                Dim p = DirectCast(e, LeftFunctionCall).Parameters
                Return "left((" & Expr(p(0)) & ")::text, " & Expr(p(1)) & ")"
            Case TypeOf e Is RightFunctionCall
                Dim p = DirectCast(e, RightFunctionCall).Parameters
                Return "right((" & Expr(p(0)) & ")::text, " & Expr(p(1)) & ")"
            Case TypeOf e Is CastCall
                Dim c = DirectCast(e, CastCall)
                Return Convert(c.DataType, c.Parameter, Nothing)
            Case TypeOf e Is ConvertCall
                Dim c = DirectCast(e, ConvertCall)
                Return Convert(c.DataType, c.Parameter, c.Style)
            Case TypeOf e Is TryCastCall
                Dim c = DirectCast(e, TryCastCall)
                Return Convert(c.DataType, c.Parameter, Nothing)
            Case TypeOf e Is TryConvertCall
                Dim c = DirectCast(e, TryConvertCall)
                Return Convert(c.DataType, c.Parameter, c.Style)
            Case TypeOf e Is SearchedCaseExpression
                Dim c = DirectCast(e, SearchedCaseExpression)
                Dim sb As New StringBuilder("CASE")
                For Each w In c.WhenClauses
                    sb.Append(" WHEN ").Append(Pred(w.WhenExpression)).Append(" THEN ").Append(Expr(w.ThenExpression))
                Next
                If c.ElseExpression IsNot Nothing Then sb.Append(" ELSE ").Append(Expr(c.ElseExpression))
                Return sb.Append(" END").ToString()
            Case TypeOf e Is SimpleCaseExpression
                Dim c = DirectCast(e, SimpleCaseExpression)
                Dim sb As New StringBuilder("CASE " & Expr(c.InputExpression))
                For Each w In c.WhenClauses
                    sb.Append(" WHEN ").Append(Expr(w.WhenExpression)).Append(" THEN ").Append(Expr(w.ThenExpression))
                Next
                If c.ElseExpression IsNot Nothing Then sb.Append(" ELSE ").Append(Expr(c.ElseExpression))
                Return sb.Append(" END").ToString()
            Case TypeOf e Is CoalesceExpression
                Return "coalesce(" & String.Join(", ", DirectCast(e, CoalesceExpression).Expressions.Select(Function(x) Expr(x))) & ")"
            Case TypeOf e Is NullIfExpression
                Dim n = DirectCast(e, NullIfExpression)
                Return "nullif(" & Expr(n.FirstExpression) & ", " & Expr(n.SecondExpression) & ")"
            Case TypeOf e Is IIfCall
                Dim i = DirectCast(e, IIfCall)
                Return "CASE WHEN " & Pred(i.Predicate) & " THEN " & Expr(i.ThenExpression) & " ELSE " & Expr(i.ElseExpression) & " END"
            Case TypeOf e Is ScalarSubquery
                Return "(" & QueryExpr(DirectCast(e, ScalarSubquery).QueryExpression, False) & ")"
            Case TypeOf e Is ParameterlessCall
                Dim p = DirectCast(e, ParameterlessCall)
                If p.ParameterlessCallType = ParameterlessCallType.CurrentTimestamp Then Return "localtimestamp(3)"
                ' Every other parameterless call (CURRENT_USER, SESSION_USER, SYSTEM_USER, USER)
                ' yields the fixed text 'dbo', whereas SQL Server returns the actual user or login
                ' name.
                Return "'dbo'"
        End Select
        Throw New SqlServerException(102, "Unsupported expression: " & e.GetType().Name)
    End Function

    Private Function ColumnRef(ByVal c As ColumnReferenceExpression) As String
        If c.ColumnType = ColumnType.Wildcard Then
            If c.MultiPartIdentifier Is Nothing Then Return "*"
            Return Q(c.MultiPartIdentifier.Identifiers.Last().Value) & ".*"
        End If
        If c.ColumnType = ColumnType.IdentityCol OrElse c.ColumnType = ColumnType.RowGuidCol Then
            ' $IDENTITY and $ROWGUID are refused with error 207, whereas SQL Server resolves them
            ' to the table's identity or rowguid column.
            Throw New SqlServerException(207, "Invalid column name '$IDENTITY'.")
        End If
        Dim ids = c.MultiPartIdentifier.Identifiers
        If ids.Count = 1 Then
            If qualifyCols IsNot Nothing AndAlso qualifyCols.Contains(ids(0).Value) Then Return qualifyAlias & "." & Q(ids(0).Value)
            Return Q(ids(0).Value)
        End If
        ' strip database/owner: keep table.column
        Return Q(ids(ids.Count - 2).Value) & "." & Q(ids(ids.Count - 1).Value)
    End Function

    Friend Function IsStringExpr(ByVal e As ScalarExpression) As Boolean
        Select Case True
            Case TypeOf e Is StringLiteral : Return True
            Case TypeOf e Is VariableReference : Return Sess.VarIsString(DirectCast(e, VariableReference).Name)
            Case TypeOf e Is ParenthesisExpression : Return IsStringExpr(DirectCast(e, ParenthesisExpression).Expression)
            Case TypeOf e Is LeftFunctionCall, TypeOf e Is RightFunctionCall : Return True
            Case TypeOf e Is CastCall : Return IsCharType(DirectCast(e, CastCall).DataType)
            Case TypeOf e Is ConvertCall : Return IsCharType(DirectCast(e, ConvertCall).DataType)
            Case TypeOf e Is BinaryExpression
                Dim b = DirectCast(e, BinaryExpression)
                Return b.BinaryExpressionType = BinaryExpressionType.Add AndAlso (IsStringExpr(b.FirstExpression) OrElse IsStringExpr(b.SecondExpression))
            Case TypeOf e Is CoalesceExpression : Return DirectCast(e, CoalesceExpression).Expressions.Any(Function(x) IsStringExpr(x))
            Case TypeOf e Is SearchedCaseExpression
                Return DirectCast(e, SearchedCaseExpression).WhenClauses.Any(Function(w) IsStringExpr(w.ThenExpression))
            Case TypeOf e Is SimpleCaseExpression
                Return DirectCast(e, SimpleCaseExpression).WhenClauses.Any(Function(w) IsStringExpr(w.ThenExpression))
            Case TypeOf e Is FunctionCall
                Dim f = DirectCast(e, FunctionCall)
                Select Case f.FunctionName.Value.ToLowerInvariant()
                    Case "substring", "ltrim", "rtrim", "trim", "upper", "lower", "replace", "replicate", "space", "str",
                         "datename", "char", "nchar", "reverse", "stuff", "quotename", "db_name", "user_name", "suser_sname",
                         "concat", "newid", "error_message"
                        Return True
                    Case "isnull", "min", "max"
                        Return f.Parameters.Count > 0 AndAlso IsStringExpr(f.Parameters(0))
                End Select
        End Select
        Return False
    End Function

    Friend Function IsNumericExpr(ByVal e As ScalarExpression) As Boolean
        Select Case True
            Case TypeOf e Is IntegerLiteral, TypeOf e Is NumericLiteral, TypeOf e Is MoneyLiteral, TypeOf e Is RealLiteral : Return True
            Case TypeOf e Is VariableReference
                Dim t = Sess.VarTypeName(DirectCast(e, VariableReference).Name)
                Return t IsNot Nothing AndAlso Not TSqlSession.IsStringType(t) AndAlso t <> "datetime" AndAlso t <> "smalldatetime" AndAlso t <> "date"
            Case TypeOf e Is ParenthesisExpression : Return IsNumericExpr(DirectCast(e, ParenthesisExpression).Expression)
            Case TypeOf e Is UnaryExpression : Return IsNumericExpr(DirectCast(e, UnaryExpression).Expression)
            Case TypeOf e Is BinaryExpression
                Dim b = DirectCast(e, BinaryExpression)
                Return IsNumericExpr(b.FirstExpression) OrElse IsNumericExpr(b.SecondExpression)
            Case TypeOf e Is CastCall : Return IsNumType(DirectCast(e, CastCall).DataType)
            Case TypeOf e Is ConvertCall : Return IsNumType(DirectCast(e, ConvertCall).DataType)
            Case TypeOf e Is FunctionCall
                Select Case DirectCast(e, FunctionCall).FunctionName.Value.ToLowerInvariant()
                    Case "count", "sum", "avg", "len", "datediff", "datepart", "charindex", "year", "month", "day", "abs", "round", "floor", "ceiling", "isnumeric", "isdate"
                        Return True
                End Select
        End Select
        Return False
    End Function

    Private Shared Function IsNumType(ByVal t As DataTypeReference) As Boolean
        Select Case TSqlSession.TypeNameOf(t)
            Case "int", "bigint", "smallint", "tinyint", "decimal", "numeric", "money", "smallmoney", "float", "real", "bit"
                Return True
        End Select
        Return False
    End Function

    Private Shared Function IsCharType(ByVal t As DataTypeReference) As Boolean
        Dim n = TSqlSession.TypeNameOf(t)
        Return n = "varchar" OrElse n = "nvarchar" OrElse n = "char" OrElse n = "nchar" OrElse n = "text" OrElse n = "ntext"
    End Function

    Private Function Binary(ByVal b As BinaryExpression) As String
        Dim l = Expr(b.FirstExpression), r = Expr(b.SecondExpression)
        Select Case b.BinaryExpressionType
            Case BinaryExpressionType.Add
                ' string + string concatenates; a number on either side makes it arithmetic, as in T-SQL
                Dim ls = IsStringExpr(b.FirstExpression), rs = IsStringExpr(b.SecondExpression)
                If (ls AndAlso rs) OrElse ((ls OrElse rs) AndAlso Not IsNumericExpr(b.FirstExpression) AndAlso Not IsNumericExpr(b.SecondExpression)) Then
                    Return "(" & l & " || " & r & ")"
                End If
                Return "(" & l & " + " & r & ")"
            Case BinaryExpressionType.Subtract : Return "(" & l & " - " & r & ")"
            Case BinaryExpressionType.Multiply : Return "(" & l & " * " & r & ")"
            Case BinaryExpressionType.Divide : Return "(" & l & " / " & r & ")"
            Case BinaryExpressionType.Modulo : Return "(" & l & " % " & r & ")"
            Case BinaryExpressionType.BitwiseAnd : Return "(" & l & " & " & r & ")"
            Case BinaryExpressionType.BitwiseOr : Return "(" & l & " | " & r & ")"
            Case BinaryExpressionType.BitwiseXor : Return "(" & l & " # " & r & ")"
        End Select
        Throw New SqlServerException(102, "Unsupported operator " & b.BinaryExpressionType.ToString())
    End Function

    Private Function Args(ByVal ps As IList(Of ScalarExpression)) As String
        Return String.Join(", ", ps.Select(Function(x) Expr(x)))
    End Function

    Private Function UnitName(ByVal e As ScalarExpression) As String
        ' datediff(day, …): ScriptDom gives the unit as a column reference
        If TypeOf e Is ColumnReferenceExpression Then
            Return Lit(DirectCast(e, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value.ToLowerInvariant())
        End If
        If TypeOf e Is StringLiteral Then Return Lit(DirectCast(e, StringLiteral).Value.ToLowerInvariant())
        If TypeOf e Is IdentifierLiteral Then Return Lit(DirectCast(e, IdentifierLiteral).Value.ToLowerInvariant())
        Return Expr(e)
    End Function

    Private Function FuncCall(ByVal f As FunctionCall) As String
        Dim name = f.FunctionName.Value.ToLowerInvariant()
        Dim p = f.Parameters
        If f.CallTarget IsNot Nothing Then
            ' dbo.fn(...): a user function
            Return Q(name) & "(" & Args(p) & ")"
        End If
        Dim over = ""
        If f.OverClause IsNot Nothing Then over = " " & OverClause(f.OverClause)
        Dim distinct = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")
        Select Case name
            Case "isnull"
                ' isnull(x, 'text'): the text converts to x's type, as T-SQL does ('' is 0 or 1900-01-01)
                If TypeOf p(1) Is StringLiteral Then Return "ts_isnull(" & Args(p) & ")"
                Return "coalesce(" & Args(p) & ")"
            ' Sysdatetime gives milliseconds here, like getdate, while SQL Server returns it as
            ' datetime2 with seven fractional digits. The same holds for sysutcdatetime on the
            ' next line.
            Case "getdate", "sysdatetime", "current_timestamp" : Return "localtimestamp(3)"
            Case "getutcdate", "sysutcdatetime" : Return "(now() AT TIME ZONE 'utc')::timestamp(3)"
            Case "len" : Return "ts_len((" & Expr(p(0)) & ")::text)"
            ' Counts the bytes of the PostgreSQL text form, so an int 12345 gives 5 rather than 4.
            ' An nvarchar N'ab' gives 2 in a UTF-8 database rather than SQL Server's 4.
            Case "datalength" : Return "octet_length((" & Expr(p(0)) & ")::text)"
            Case "charindex"
                Return "ts_charindex((" & Expr(p(0)) & ")::text, (" & Expr(p(1)) & ")::text" & If(p.Count > 2, ", " & Expr(p(2)), "") & ")"
            Case "substring" : Return "substring((" & Expr(p(0)) & ")::text, " & Expr(p(1)) & ", " & Expr(p(2)) & ")"
            Case "ltrim", "rtrim", "upper", "lower", "reverse" : Return name & "((" & Expr(p(0)) & ")::text)"
            Case "trim" : Return "btrim((" & Expr(p(0)) & ")::text)"
            Case "replace" : Return "replace((" & Expr(p(0)) & ")::text COLLATE ""default"", " & Expr(p(1)) & ", " & Expr(p(2)) & ")"
            Case "replicate" : Return "repeat((" & Expr(p(0)) & ")::text, " & Expr(p(1)) & ")"
            Case "space" : Return "repeat(' ', " & Expr(p(0)) & ")"
            Case "str" : Return "ts_str(" & Args(p) & ")"
            Case "round" : Return "ts_round(" & Args(p) & ")"
            Case "ceiling" : Return "ceiling(" & Expr(p(0)) & ")"
            Case "isnumeric" : Return "ts_isnumeric((" & Expr(p(0)) & ")::text)"
            Case "isdate" : Return "ts_isdate((" & Expr(p(0)) & ")::text)"
            Case "newid" : Return "gen_random_uuid()"
            ' db_name(id) ignores its argument and always names the current database, whereas SQL
            ' Server returns the name of the database with that id.
            Case "db_name" : Return "current_database()"
            Case "user_name", "suser_sname", "suser_name", "system_user", "current_user", "session_user" : Return "current_user::text"
            ' SQL Server returns the client's workstation and application names sent at login,
            ' while here both are an empty string.
            Case "host_name", "app_name" : Return "''"
            Case "datediff" : Return "ts_datediff(" & UnitName(p(0)) & ", " & Expr(p(1)) & ", " & Expr(p(2)) & ")"
            Case "dateadd" : Return "ts_dateadd(" & UnitName(p(0)) & ", " & Expr(p(1)) & ", " & Expr(p(2)) & ")"
            Case "datepart" : Return "ts_datepart(" & UnitName(p(0)) & ", " & Expr(p(1)) & ", " & Sess.DateFirst & ")"
            Case "datename" : Return "ts_datename(" & UnitName(p(0)) & ", " & Expr(p(1)) & ", " & Sess.DateFirst & ")"
            Case "year", "month", "day" : Return "ts_datepart('" & name & "', " & Expr(p(0)) & ")"
            Case "count", "count_big"
                Dim inner = If(p.Count = 0, "*", distinct & Args(p))
                If TypeOf p(0) Is ColumnReferenceExpression AndAlso DirectCast(p(0), ColumnReferenceExpression).ColumnType = ColumnType.Wildcard Then inner = "*"
                Return "(count(" & inner & ")" & over & ")" & If(name = "count", "::int", "")
            Case "sum", "avg", "min", "max", "stdev", "var"
                Dim pgName = If(name = "stdev", "stddev", If(name = "var", "variance", If(name = "avg" AndAlso over = "", "ts_avg", name)))
                Return pgName & "(" & distinct & Args(p) & ")" & over
            Case "row_number", "rank", "dense_rank" : Return name & "()" & over
            Case "object_id" : Return "ts_object_id(" & Expr(p(0)) & ")"
            ' Both return the session's last identity: ident_current's table argument is not used
            ' and scope_identity is not limited to the current scope. SQL Server's ident_current
            ' reports the named table's last identity from any session, and its scope_identity
            ' reports only the current scope's.
            Case "scope_identity", "ident_current" : Return Sess.GlobalVar("@@IDENTITY")
            Case "error_message" : Return Lit(If(Sess.LastError Is Nothing, "", Sess.LastError.Message))
            Case "error_number" : Return If(Sess.LastError Is Nothing, "NULL", Sess.LastError.Number.ToString())
            Case "error_severity" : Return If(Sess.LastError Is Nothing, "NULL", Sess.LastError.Severity.ToString())
            ' SQL Server reports the caught error's real state and line, while here both are 1
            ' whenever an error was caught.
            Case "error_state" : Return If(Sess.LastError Is Nothing, "NULL", "1")
            Case "error_line" : Return If(Sess.LastError Is Nothing, "NULL", "1")
            Case "error_procedure" : Return If(Sess.LastError Is Nothing, "NULL", Lit(Sess.LastError.ProcName))
            Case "char", "nchar" : Return "chr(" & Expr(p(0)) & ")"
            Case "ascii", "unicode" : Return "ascii(" & Expr(p(0)) & ")"
            Case "concat" : Return "concat(" & Args(p) & ")"
            ' A ']' inside the name is not doubled and no length limit applies, so
            ' quotename('a]b') gives [a]b] here. SQL Server gives [a]]b], and NULL for input over
            ' 128 characters.
            Case "quotename" : Return "('[' || (" & Expr(p(0)) & ") || ']')"
            Case "stuff"
                Return "overlay((" & Expr(p(0)) & ")::text placing " & Expr(p(3)) & " from " & Expr(p(1)) & " for " & Expr(p(2)) & ")"
            Case "patindex"
                ' Only % signs are dropped and the rest is searched as plain text, so _ and [ ]
                ' match literally and a pattern without a leading % still matches anywhere. SQL
                ' Server treats these characters as wildcards and anchors the pattern.
                Return "coalesce(nullif(strpos((" & Expr(p(1)) & ")::text COLLATE ""default"", replace(" & Expr(p(0)) & ", '%', '')), 0), 0)"
            Case "abs", "floor", "sign", "power", "sqrt", "exp", "log", "log10", "pi", "rand", "square", "coalesce", "nullif"
                ' rand(seed) drops its seed here, whereas SQL Server seeds its generator with it.
                If name = "rand" Then Return "random()"
                If name = "square" Then Return "power(" & Expr(p(0)) & ", 2)"
                Return name & "(" & Args(p) & ")"
        End Select
        ' a user-defined function called without its owner
        Return Q(name) & "(" & Args(p) & ")"
    End Function

    Private Function OverClause(ByVal o As OverClause) As String
        Dim parts As New List(Of String)
        If o.Partitions IsNot Nothing AndAlso o.Partitions.Count > 0 Then
            parts.Add("PARTITION BY " & Args(o.Partitions))
        End If
        If o.OrderByClause IsNot Nothing Then parts.Add(OrderBy(o.OrderByClause, Nothing))
        Return "OVER (" & String.Join(" ", parts) & ")"
    End Function

    ''' <summary>PostgreSQL type for a T-SQL data type (DDL, variables in functions, casts).</summary>
    Friend Shared Function PgType(ByVal t As DataTypeReference) As String
        Dim n = TSqlSession.TypeNameOf(t)
        Dim ps As IList(Of Literal) = Nothing
        If TypeOf t Is ParameterizedDataTypeReference Then ps = DirectCast(t, ParameterizedDataTypeReference).Parameters
        Dim p0 = If(ps IsNot Nothing AndAlso ps.Count > 0, ps(0), Nothing)
        Dim isMax = p0 IsNot Nothing AndAlso TypeOf p0 Is MaxLiteral
        Select Case n
            Case "int", "integer" : Return "int4"
            Case "bigint" : Return "int8"
            ' Tinyint and bit become int2 with no range rule, so a bit column keeps 5 and a
            ' tinyint keeps -1. SQL Server turns nonzero bit values into 1 and rejects tinyint
            ' values outside 0 to 255.
            Case "smallint", "tinyint", "bit" : Return "int2"
            Case "decimal", "numeric", "dec"
                If p0 Is Nothing Then Return "numeric(18,0)"
                Return "numeric(" & p0.Value & "," & If(ps.Count > 1, ps(1).Value, "0") & ")"
            Case "money" : Return "numeric(19,4)"
            Case "smallmoney" : Return "numeric(10,4)"
            Case "float" : Return "float8"
            Case "real" : Return "float4"
            Case "char", "nchar"
                Return "char(" & If(p0 Is Nothing, "1", p0.Value) & ")"
            Case "varchar", "nvarchar", "sysname"
                If isMax Then Return "text"
                Return "varchar(" & If(p0 Is Nothing, If(n = "sysname", "128", "1"), p0.Value) & ")"
            ' xml becomes plain text, so stored values are not checked for well-formed XML as SQL
            ' Server checks them.
            Case "text", "ntext", "xml" : Return "text"
            ' All these types land in timestamp(3), cutting datetime2's seven fractional digits to
            ' three. Datetimeoffset also loses its offset, which SQL Server keeps.
            Case "datetime", "smalldatetime", "date", "datetime2", "datetimeoffset" : Return "timestamp(3)"
            Case "time" : Return "time"
            Case "uniqueidentifier" : Return "uuid"
            Case "varbinary", "binary", "image", "timestamp", "rowversion" : Return "bytea"
        End Select
        Throw New SqlServerException(2715, "Column, parameter, or variable: Cannot find data type " & n & ".")
    End Function

    Private Function Convert(ByVal t As DataTypeReference, ByVal v As ScalarExpression, ByVal style As ScalarExpression) As String
        Dim n = TSqlSession.TypeNameOf(t)
        Dim x = Expr(v)
        Dim st = If(style Is Nothing, "0", Expr(style))
        Select Case n
            Case "char", "nchar", "varchar", "nvarchar", "text", "ntext", "sysname"
                Dim ps As IList(Of Literal) = Nothing
                If TypeOf t Is ParameterizedDataTypeReference Then ps = DirectCast(t, ParameterizedDataTypeReference).Parameters
                Dim target As String
                If ps Is Nothing OrElse ps.Count = 0 Then
                    target = If(n = "text" OrElse n = "ntext", "text", If(n.EndsWith("char") AndAlso Not n.Contains("var"), "char(30)", "varchar(30)"))
                ElseIf TypeOf ps(0) Is MaxLiteral Then
                    target = "text"
                Else
                    target = If(n.Contains("var") OrElse n = "sysname", "varchar(", "char(") & ps(0).Value & ")"
                End If
                Return "(ts_tostr(" & x & ", " & st & ")::" & target & ")"
            Case "datetime", "smalldatetime", "datetime2"
                Return "ts_todt(" & x & ", " & st & ")"
            Case "date"
                Return "date_trunc('day', ts_todt(" & x & ", " & st & "))"
            Case "int", "bigint", "smallint", "tinyint"
                Return "(ts_trunc(" & x & ")::" & PgType(t) & ")"
            Case "bit"
                Return "(CASE WHEN (" & x & ")::text IN ('0', 'false', 'False') THEN 0 WHEN (" & x & ") IS NULL THEN NULL ELSE 1 END)::int2"
        End Select
        Return "(" & x & ")::" & PgType(t)
    End Function

    ' ---------------------------------------------------------------- predicates
    Friend Function Pred(ByVal b As BooleanExpression) As String
        Select Case True
            Case TypeOf b Is BooleanBinaryExpression
                Dim x = DirectCast(b, BooleanBinaryExpression)
                Dim op = If(x.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ")
                Return "(" & Pred(x.FirstExpression) & op & Pred(x.SecondExpression) & ")"
            Case TypeOf b Is BooleanParenthesisExpression
                Return "(" & Pred(DirectCast(b, BooleanParenthesisExpression).Expression) & ")"
            Case TypeOf b Is BooleanNotExpression
                Return "(NOT " & Pred(DirectCast(b, BooleanNotExpression).Expression) & ")"
            Case TypeOf b Is BooleanComparisonExpression
                Dim c = DirectCast(b, BooleanComparisonExpression)
                Dim op As String
                Select Case c.ComparisonType
                    Case BooleanComparisonType.Equals, BooleanComparisonType.LeftOuterJoin, BooleanComparisonType.RightOuterJoin : op = "="
                    Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : op = "<>"
                    Case BooleanComparisonType.GreaterThan : op = ">"
                    Case BooleanComparisonType.LessThan : op = "<"
                    Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : op = ">="
                    Case BooleanComparisonType.LessThanOrEqualTo, BooleanComparisonType.NotGreaterThan : op = "<="
                    Case Else : op = "="
                End Select
                If (op = "=" OrElse op = "<>") AndAlso (IsStringExpr(c.FirstExpression) OrElse IsStringExpr(c.SecondExpression)) Then
                    Return "(" & NoTrail(c.FirstExpression) & " " & op & " " & NoTrail(c.SecondExpression) & ")"
                End If
                Return "(" & Expr(c.FirstExpression) & " " & op & " " & Expr(c.SecondExpression) & ")"
            Case TypeOf b Is BooleanIsNullExpression
                Dim n = DirectCast(b, BooleanIsNullExpression)
                Dim x = Expr(n.Expression)
                If TypeOf n.Expression Is VariableReference AndAlso Not FunctionMode Then x = x & "::text"
                Return "(" & x & If(n.IsNot, " IS NOT NULL)", " IS NULL)")
            Case TypeOf b Is InPredicate
                Dim i = DirectCast(b, InPredicate)
                Dim inner As String
                If i.Subquery IsNot Nothing Then
                    inner = QueryExpr(i.Subquery.QueryExpression, False)
                Else
                    If i.Values.Count = 0 Then Throw New SqlServerException(102, "Incorrect syntax near ')'.")
                    If IsStringExpr(i.Expression) OrElse i.Values.Any(Function(v) IsStringExpr(v)) Then
                        Return "(" & NoTrail(i.Expression) & If(i.NotDefined, " NOT IN (", " IN (") & String.Join(", ", i.Values.Select(Function(v) NoTrail(v))) & "))"
                    End If
                    inner = Args(i.Values)
                End If
                Return "(" & Expr(i.Expression) & If(i.NotDefined, " NOT IN (", " IN (") & inner & "))"
            Case TypeOf b Is LikePredicate
                Dim l = DirectCast(b, LikePredicate)
                Dim pat = If(TypeOf l.SecondExpression Is StringLiteral, Lit(LikePattern(DirectCast(l.SecondExpression, StringLiteral).Value)), Expr(l.SecondExpression))
                Dim esc = If(l.EscapeExpression IsNot Nothing, " ESCAPE " & Expr(l.EscapeExpression), "")
                Return "((" & Expr(l.FirstExpression) & ")::text COLLATE ""default""" & If(l.NotDefined, " NOT ILIKE ", " ILIKE ") & pat & esc & ")"
            Case TypeOf b Is BooleanTernaryExpression
                Dim t = DirectCast(b, BooleanTernaryExpression)
                Dim nt = If(t.TernaryExpressionType = BooleanTernaryExpressionType.NotBetween, " NOT", "")
                Return "(" & Expr(t.FirstExpression) & nt & " BETWEEN " & Expr(t.SecondExpression) & " AND " & Expr(t.ThirdExpression) & ")"
            Case TypeOf b Is ExistsPredicate
                Return "(EXISTS (" & QueryExpr(DirectCast(b, ExistsPredicate).Subquery.QueryExpression, False) & "))"
            Case TypeOf b Is SubqueryComparisonPredicate
                Dim s = DirectCast(b, SubqueryComparisonPredicate)
                Dim op = "="
                Select Case s.ComparisonType
                    Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : op = "<>"
                    Case BooleanComparisonType.GreaterThan : op = ">"
                    Case BooleanComparisonType.LessThan : op = "<"
                    Case BooleanComparisonType.GreaterThanOrEqualTo : op = ">="
                    Case BooleanComparisonType.LessThanOrEqualTo : op = "<="
                End Select
                Dim q = If(s.SubqueryComparisonPredicateType = SubqueryComparisonPredicateType.All, "ALL", "ANY")
                Return "(" & Expr(s.Expression) & " " & op & " " & q & " (" & QueryExpr(s.Subquery.QueryExpression, False) & "))"
        End Select
        Throw New SqlServerException(102, "Unsupported predicate: " & b.GetType().Name)
    End Function

    ''' <summary>A side of =, &lt;&gt; or IN with a string: SQL Server ignores trailing blanks there (LIKE keeps them).</summary>
    Private Function NoTrail(ByVal e As ScalarExpression) As String
        If TypeOf e Is StringLiteral Then Return Lit(DirectCast(e, StringLiteral).Value.TrimEnd(" "c))
        Return "ts_rt(" & Expr(e) & ")"
    End Function

    ''' <summary>T-SQL [x] one-character classes used as escapes become backslash escapes.</summary>
    Private Shared Function LikePattern(ByVal p As String) As String
        Dim sb As New StringBuilder
        Dim i = 0
        While i < p.Length
            Dim ch = p(i)
            If ch = "["c AndAlso i + 2 < p.Length AndAlso p(i + 2) = "]"c AndAlso (p(i + 1) = "_"c OrElse p(i + 1) = "%"c OrElse p(i + 1) = "["c) Then
                sb.Append("\"c).Append(p(i + 1))
                i += 3
                Continue While
            End If
            If ch = "\"c Then sb.Append("\\") Else sb.Append(ch)
            i += 1
        End While
        Return sb.ToString()
    End Function
End Class
