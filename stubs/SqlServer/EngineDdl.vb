' Stand-in for Microsoft SQL Server: DDL (tables, views, indexes, functions, procedures, databases)
' turned into PostgreSQL DDL; procedures are kept as T-SQL text in _tsql_procedures.
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql

Partial Public Class TSqlSession

    Friend Sub RunDdl(ByVal sql As String)
        BeginStatement()
        RunNonQuery(sql)
        SchemaChanged()
    End Sub

    Private Function Exists(ByVal sql As String) As Boolean
        BeginStatement()
        Dim v = RunScalar(sql)
        Return Not IsDBNull(v) AndAlso v IsNot Nothing
    End Function

    Private Sub RunDdlStatement(ByVal s As TSqlStatement, ByVal sink As IResultSink)
        Select Case True
            Case TypeOf s Is CreateTableStatement
                Dim c = DirectCast(s, CreateTableStatement)
                Dim name = Translator.TableName(c.SchemaObjectName)
                ' A name starting with ## also becomes a session-only TEMP table here, whereas SQL
                ' Server makes ## tables visible to every session.
                Dim temp = c.SchemaObjectName.BaseIdentifier.Value.StartsWith("#")
                RunDdl("CREATE " & If(temp, "TEMP ", "") & "TABLE " & name & " (" & TableBody(c.Definition, name) & ")")
                If temp AndAlso Not CurFrame.KeepTemp Then CurFrame.TableVars.Add(name)
            Case TypeOf s Is AlterTableAddTableElementStatement
                Dim a = DirectCast(s, AlterTableAddTableElementStatement)
                Dim name = Translator.TableName(a.SchemaObjectName)
                Dim parts As New List(Of String)
                Dim tr = BeginStatement()
                For Each cd In a.Definition.ColumnDefinitions
                    parts.Add("ADD COLUMN " & ColumnDef(cd, tr))
                Next
                For Each tc In a.Definition.TableConstraints
                    parts.Add(If(TypeOf tc Is DefaultConstraintDefinition, DefaultFor(DirectCast(tc, DefaultConstraintDefinition), tr), "ADD " & TableConstraint(tc, tr)))
                Next
                RunDdl("ALTER TABLE " & name & " " & String.Join(", ", parts))
            Case TypeOf s Is AlterTableDropTableElementStatement
                Dim a = DirectCast(s, AlterTableDropTableElementStatement)
                Dim parts As New List(Of String)
                For Each el In a.AlterTableDropTableElements
                    Dim kind = If(el.TableElementType = TableElementType.Column, "COLUMN ", "CONSTRAINT ")
                    parts.Add("DROP " & kind & If(el.IsIfExists, "IF EXISTS ", "") & Translator.Q(el.Name.Value))
                Next
                RunDdl("ALTER TABLE " & Translator.TableName(a.SchemaObjectName) & " " & String.Join(", ", parts))
            Case TypeOf s Is AlterTableAlterColumnStatement
                Dim a = DirectCast(s, AlterTableAlterColumnStatement)
                Dim tn = Translator.TableName(a.SchemaObjectName)
                Dim col = Translator.Q(a.ColumnIdentifier.Value)
                If a.DataType IsNot Nothing Then
                    RunDdl("ALTER TABLE " & tn & " ALTER COLUMN " & col & " TYPE " & Translator.PgType(a.DataType) & " USING " & col & "::" & Translator.PgType(a.DataType))
                End If
                If a.AlterTableAlterColumnOption = AlterTableAlterColumnOption.Null Then RunDdl("ALTER TABLE " & tn & " ALTER COLUMN " & col & " DROP NOT NULL")
                If a.AlterTableAlterColumnOption = AlterTableAlterColumnOption.NotNull Then RunDdl("ALTER TABLE " & tn & " ALTER COLUMN " & col & " SET NOT NULL")
            ' NOCHECK CONSTRAINT changes nothing here, so constraints stay enforced, whereas SQL
            ' Server stops checking them.
            Case TypeOf s Is AlterTableConstraintModificationStatement, TypeOf s Is AlterTableSetStatement
                ' NOCHECK/CHECK CONSTRAINT and table options: nothing to do
            Case TypeOf s Is DropTableStatement
                Dim d = DirectCast(s, DropTableStatement)
                For Each o In d.Objects
                    Dim n = Translator.TableName(o)
                    If Not d.IsIfExists AndAlso Not Exists("to_regclass(" & Translator.Lit(n) & ")") Then
                        Throw New SqlServerException(3701, "Cannot drop the table '" & o.BaseIdentifier.Value & "', because it does not exist or you do not have permission.")
                    End If
                    ' CASCADE drops the foreign keys and views that depend on the table. SQL
                    ' Server instead refuses to drop a table that a foreign key references.
                    RunDdl("DROP TABLE IF EXISTS " & n & " CASCADE")
                Next
            Case TypeOf s Is CreateViewStatement, TypeOf s Is AlterViewStatement, TypeOf s Is CreateOrAlterViewStatement
                Dim v = DirectCast(s, ViewStatementBody)
                Dim n = Translator.TableName(v.SchemaObjectName)
                Dim tr = BeginStatement()
                tr.FunctionMode = True
                Dim body = tr.QueryExpr(v.SelectStatement.QueryExpression, False)
                Dim cols = If(v.Columns IsNot Nothing AndAlso v.Columns.Count > 0, " (" & String.Join(", ", v.Columns.Select(Function(c) Translator.Q(c.Value))) & ")", "")
                ' ALTER VIEW on a view that does not exist succeeds here, whereas SQL Server
                ' raises an invalid object name error.
                If Not TypeOf s Is CreateViewStatement Then RunDdl("DROP VIEW IF EXISTS " & n)
                RunDdl("CREATE VIEW " & n & cols & " AS " & body)
            Case TypeOf s Is DropViewStatement
                Dim d = DirectCast(s, DropViewStatement)
                For Each o In d.Objects
                    ' CASCADE also drops views built on this view, whereas SQL Server drops only
                    ' the named view.
                    RunDdl("DROP VIEW " & If(d.IsIfExists, "IF EXISTS ", "") & Translator.TableName(o) & " CASCADE")
                Next
            Case TypeOf s Is CreateIndexStatement
                Dim c = DirectCast(s, CreateIndexStatement)
                Dim tn = c.OnName.BaseIdentifier.Value
                Dim cols = c.Columns.Select(Function(x) Translator.Q(x.Column.MultiPartIdentifier.Identifiers.Last().Value) & If(x.SortOrder = SortOrder.Descending, " DESC", ""))
                ' Only the key columns are used. The schema of the table name, INCLUDE columns and
                ' a filter are ignored, so a filtered UNIQUE index here covers every row, unlike
                ' SQL Server.
                RunDdl("CREATE " & If(c.Unique, "UNIQUE ", "") & "INDEX " & Translator.Q(tn & "_" & c.Name.Value) & " ON " & Translator.Q(tn) & " (" & String.Join(", ", cols) & ")")
            Case TypeOf s Is DropIndexStatement
                For Each cl In DirectCast(s, DropIndexStatement).DropIndexClauses
                    Dim c = TryCast(cl, DropIndexClause)
                    If c IsNot Nothing Then RunDdl("DROP INDEX IF EXISTS " & Translator.Q(c.Object.BaseIdentifier.Value & "_" & c.Index.Value))
                Next
            Case TypeOf s Is ProcedureStatementBody AndAlso Not TypeOf s Is CreateFunctionStatement AndAlso Not TypeOf s Is AlterFunctionStatement AndAlso Not TypeOf s Is CreateOrAlterFunctionStatement
                StoreProcedure(DirectCast(s, ProcedureStatementBody))
            Case TypeOf s Is DropProcedureStatement
                Dim d = DirectCast(s, DropProcedureStatement)
                For Each o In d.Objects
                    Dim n = o.BaseIdentifier.Value.ToLowerInvariant()
                    BeginStatement()
                    Dim cnt = RunNonQuery("DELETE FROM _tsql_procedures WHERE name = " & Translator.Lit(n))
                    If cnt = 0 AndAlso Not d.IsIfExists Then Throw New SqlServerException(3701, "Cannot drop the procedure '" & n & "', because it does not exist or you do not have permission.")
                Next
            Case TypeOf s Is FunctionStatementBody
                CreateFunction(DirectCast(s, FunctionStatementBody))
            Case TypeOf s Is DropFunctionStatement
                Dim d = DirectCast(s, DropFunctionStatement)
                For Each o In d.Objects
                    RunDdl("DROP FUNCTION " & If(d.IsIfExists, "IF EXISTS ", "") & Translator.TableName(o) & " CASCADE")
                Next
            Case TypeOf s Is CreateDatabaseStatement
                RunDdl("CREATE DATABASE " & Translator.Q(DirectCast(s, CreateDatabaseStatement).DatabaseName.Value))
            Case TypeOf s Is DropDatabaseStatement
                Dim d = DirectCast(s, DropDatabaseStatement)
                For Each db In d.Databases
                    ' WITH (FORCE) ends other sessions on the database, whereas SQL Server refuses
                    ' to drop a database that is in use.
                    RunDdl("DROP DATABASE " & If(d.IsIfExists, "IF EXISTS ", "") & Translator.Q(db.Value) & " WITH (FORCE)")
                Next
                ' the pooled connections to a dropped database are dead: later logins must not get them
                NpgsqlConnection.ClearAllPools()
            ' GRANT, REVOKE and DENY have no effect here, and CREATE SCHEMA creates no schema,
            ' unlike SQL Server.
            Case TypeOf s Is CreateSchemaStatement, TypeOf s Is GrantStatement, TypeOf s Is RevokeStatement, TypeOf s Is DenyStatement,
                 TypeOf s Is CreateStatisticsStatement, TypeOf s Is UpdateStatisticsStatement, TypeOf s Is CheckpointStatement
                ' nothing to do here
            Case Else
                Throw New SqlServerException(102, "Statement not supported by this server: " & s.GetType().Name)
        End Select
    End Sub

    ' ---------------------------------------------------------------- tables
    Friend Function TableBody(ByVal def As TableDefinition, ByVal tableName As String) As String
        Dim tr = BeginStatement()
        tr.FunctionMode = True
        Dim parts As New List(Of String)
        For Each cd In def.ColumnDefinitions
            parts.Add(ColumnDef(cd, tr))
        Next
        Dim defaults As New List(Of String)
        For Each tc In def.TableConstraints
            If TypeOf tc Is DefaultConstraintDefinition Then Continue For
            parts.Add(TableConstraint(tc, tr))
        Next
        If def.Indexes IsNot Nothing Then
            For Each ix In def.Indexes
                ' Non-unique indexes declared inside CREATE TABLE are not created here, whereas
                ' SQL Server creates them.
                If ix.Unique Then parts.Add("UNIQUE (" & String.Join(", ", ix.Columns.Select(Function(c) Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value))) & ")")
            Next
        End If
        Return String.Join(", ", parts)
    End Function

    Private Function ColumnDef(ByVal cd As ColumnDefinition, ByVal tr As Translator) As String
        Dim sb As New StringBuilder(Translator.Q(cd.ColumnIdentifier.Value))
        If cd.ComputedColumnExpression IsNot Nothing Then
            ' SQL Server supports computed columns; this stub rejects them.
            Throw New SqlServerException(102, "Computed columns are not supported by this server (" & cd.ColumnIdentifier.Value & ").")
        End If
        sb.Append(" ").Append(Translator.PgType(cd.DataType))
        ' character columns compare case-insensitively, as under SQL Server's default collation
        If IsStringType(TypeNameOf(cd.DataType)) Then sb.Append(" COLLATE ts_ci")
        If cd.IdentityOptions IsNot Nothing Then
            Dim seed = If(cd.IdentityOptions.IdentitySeed Is Nothing, "1", tr.Expr(cd.IdentityOptions.IdentitySeed))
            Dim inc = If(cd.IdentityOptions.IdentityIncrement Is Nothing, "1", tr.Expr(cd.IdentityOptions.IdentityIncrement))
            sb.Append(" GENERATED BY DEFAULT AS IDENTITY (START WITH ").Append(seed).Append(" INCREMENT BY ").Append(inc).Append(")")
        End If
        If cd.DefaultConstraint IsNot Nothing Then sb.Append(" DEFAULT ").Append(tr.Expr(cd.DefaultConstraint.Expression))
        For Each c In cd.Constraints
            Select Case True
                Case TypeOf c Is NullableConstraintDefinition
                    If cd.IdentityOptions IsNot Nothing Then Continue For
                    sb.Append(If(DirectCast(c, NullableConstraintDefinition).Nullable, " NULL", " NOT NULL"))
                Case TypeOf c Is UniqueConstraintDefinition
                    sb.Append(ConstraintName(c)).Append(If(DirectCast(c, UniqueConstraintDefinition).IsPrimaryKey, " PRIMARY KEY", " UNIQUE"))
                Case TypeOf c Is ForeignKeyConstraintDefinition
                    Dim fk = DirectCast(c, ForeignKeyConstraintDefinition)
                    sb.Append(ConstraintName(c)).Append(" REFERENCES ").Append(Translator.TableName(fk.ReferenceTableName))
                    If fk.ReferencedTableColumns.Count > 0 Then sb.Append(" (").Append(String.Join(", ", fk.ReferencedTableColumns.Select(Function(x) Translator.Q(x.Value)))).Append(")")
                    sb.Append(FkActions(fk))
                Case TypeOf c Is CheckConstraintDefinition
                    sb.Append(ConstraintName(c)).Append(" CHECK (").Append(tr.Pred(DirectCast(c, CheckConstraintDefinition).CheckCondition)).Append(")")
                Case TypeOf c Is DefaultConstraintDefinition
                    sb.Append(" DEFAULT ").Append(tr.Expr(DirectCast(c, DefaultConstraintDefinition).Expression))
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Shared Function ConstraintName(ByVal c As ConstraintDefinition) As String
        If c.ConstraintIdentifier Is Nothing Then Return ""
        Return " CONSTRAINT " & Translator.Q(c.ConstraintIdentifier.Value)
    End Function

    ''' <summary>
    ''' ON DELETE SET DEFAULT, ON UPDATE SET NULL and ON UPDATE SET DEFAULT are ignored, which
    ''' leaves PostgreSQL's NO ACTION, whereas SQL Server applies them.
    ''' </summary>
    Private Shared Function FkActions(ByVal fk As ForeignKeyConstraintDefinition) As String
        Dim s = ""
        If fk.DeleteAction = DeleteUpdateAction.Cascade Then s &= " ON DELETE CASCADE"
        If fk.DeleteAction = DeleteUpdateAction.SetNull Then s &= " ON DELETE SET NULL"
        If fk.UpdateAction = DeleteUpdateAction.Cascade Then s &= " ON UPDATE CASCADE"
        Return s
    End Function

    Private Function TableConstraint(ByVal tc As ConstraintDefinition, ByVal tr As Translator) As String
        Dim name = ConstraintName(tc).TrimStart()
        If name <> "" Then name &= " "
        Select Case True
            Case TypeOf tc Is UniqueConstraintDefinition
                Dim u = DirectCast(tc, UniqueConstraintDefinition)
                Return name & If(u.IsPrimaryKey, "PRIMARY KEY", "UNIQUE") & " (" & String.Join(", ", u.Columns.Select(Function(c) Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value))) & ")"
            Case TypeOf tc Is ForeignKeyConstraintDefinition
                Dim fk = DirectCast(tc, ForeignKeyConstraintDefinition)
                Dim s = name & "FOREIGN KEY (" & String.Join(", ", fk.Columns.Select(Function(c) Translator.Q(c.Value))) & ") REFERENCES " & Translator.TableName(fk.ReferenceTableName)
                If fk.ReferencedTableColumns.Count > 0 Then s &= " (" & String.Join(", ", fk.ReferencedTableColumns.Select(Function(x) Translator.Q(x.Value))) & ")"
                Return s & FkActions(fk)
            Case TypeOf tc Is CheckConstraintDefinition
                Return name & "CHECK (" & tr.Pred(DirectCast(tc, CheckConstraintDefinition).CheckCondition) & ")"
        End Select
        Throw New SqlServerException(102, "Unsupported constraint: " & tc.GetType().Name)
    End Function

    Private Function DefaultFor(ByVal d As DefaultConstraintDefinition, ByVal tr As Translator) As String
        Return "ALTER COLUMN " & Translator.Q(d.Column.Value) & " SET DEFAULT " & tr.Expr(d.Expression)
    End Function

    ' ---------------------------------------------------------------- procedures
    Private Sub StoreProcedure(ByVal p As ProcedureStatementBody)
        Dim pr = If(TypeOf p Is CreateProcedureStatement, DirectCast(p, CreateProcedureStatement).ProcedureReference,
                 If(TypeOf p Is AlterProcedureStatement, DirectCast(p, AlterProcedureStatement).ProcedureReference,
                    DirectCast(p, CreateOrAlterProcedureStatement).ProcedureReference))
        ' A procedure is keyed by its lower-cased name without a schema, so dbo.p and other.p
        ' share one entry, whereas SQL Server keeps procedures per schema.
        Dim n = pr.Name.BaseIdentifier.Value.ToLowerInvariant()
        Dim text = FragmentText(p)
        Dim sql As String
        If TypeOf p Is CreateProcedureStatement Then
            If Exists("(SELECT 1 FROM _tsql_procedures WHERE name = " & Translator.Lit(n) & ")") Then
                Throw New SqlServerException(2714, "There is already an object named '" & n & "' in the database.")
            End If
            sql = "INSERT INTO _tsql_procedures (name, definition) VALUES ($1, $2)"
        ElseIf TypeOf p Is AlterProcedureStatement Then
            sql = "UPDATE _tsql_procedures SET definition = $2 WHERE name = $1"
        Else
            sql = "INSERT INTO _tsql_procedures (name, definition) VALUES ($1, $2) ON CONFLICT (name) DO UPDATE SET definition = excluded.definition"
        End If
        BeginStatement()
        curParams.Add(New NpgsqlParameter With {.Value = n})
        curParams.Add(New NpgsqlParameter With {.Value = text})
        If RunNonQuery(sql) = 0 Then Throw New SqlServerException(208, "Invalid object name '" & n & "'.")
    End Sub

    Friend Function LoadProcedure(ByVal name As String) As ProcedureStatementBody
        BeginStatement()
        curParams.Add(New NpgsqlParameter With {.Value = name.ToLowerInvariant()})
        Dim v = RunQuery("SELECT definition FROM _tsql_procedures WHERE name = $1")
        If v.Rows.Count = 0 Then Return Nothing
        Dim frag = DirectCast(Parse(CStr(v.Rows(0)(0))), TSqlScript)
        Return DirectCast(frag.Batches(0).Statements(0), ProcedureStatementBody)
    End Function

    ' ---------------------------------------------------------------- functions
    Private Sub CreateFunction(ByVal f As FunctionStatementBody)
        Dim n = Translator.TableName(f.Name)
        Dim tr = BeginStatement()
        tr.FunctionMode = True
        Dim ps As New List(Of String)
        Dim probe As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each p In f.Parameters
            Dim s = Translator.Q(p.VariableName.Value) & " " & Translator.PgType(p.DataType)
            If p.Value IsNot Nothing Then s &= " DEFAULT " & tr.Expr(p.Value)
            ps.Add(s)
            probe(p.VariableName.Value) = "(NULL::" & Translator.PgType(p.DataType) & ")"
        Next
        Dim head = "CREATE OR REPLACE FUNCTION " & n & "(" & String.Join(", ", ps) & ")"
        If TypeOf f.ReturnType Is SelectFunctionReturnType Then
            ' inline table-valued: a SQL function returning TABLE; column types from a probe view
            Dim q = DirectCast(f.ReturnType, SelectFunctionReturnType).SelectStatement.QueryExpression
            Dim body = tr.QueryExpr(q, False)
            Dim pt = BeginStatement()
            pt.FunctionMode = True
            pt.Substitutes = probe
            Dim probeSql = pt.QueryExpr(q, False)
            RawExec("DROP VIEW IF EXISTS pg_temp.ts_probe")
            BeginStatement()
            RunNonQuery("CREATE TEMP VIEW ts_probe AS " & probeSql)
            BeginStatement()
            Dim cols = RunQuery("SELECT attname::text, format_type(atttypid, atttypmod) FROM pg_attribute WHERE attrelid = 'pg_temp.ts_probe'::regclass AND attnum > 0 ORDER BY attnum")
            RawExec("DROP VIEW IF EXISTS pg_temp.ts_probe")
            Dim colDefs = cols.Rows.Select(Function(r) Translator.Q(CStr(r(0))) & " " & If(CStr(r(1)) = "unknown", "text", CStr(r(1))))
            RunDdl(head & " RETURNS TABLE (" & String.Join(", ", colDefs) & ") LANGUAGE sql STABLE AS $ts_fn$ " & body & " $ts_fn$")
            Return
        End If
        Dim decls As New List(Of String)
        If TypeOf f.ReturnType Is TableValuedFunctionReturnType Then
            ' multi-statement table-valued: PL/pgSQL returning TABLE; INSERT INTO @t becomes RETURN QUERY
            Dim body = DirectCast(f.ReturnType, TableValuedFunctionReturnType).DeclareTableVariableBody
            plTableVar = body.VariableName.Value
            plTableCols = body.Definition.ColumnDefinitions.Select(Function(c) New KeyValuePair(Of String, String)(Translator.Q(c.ColumnIdentifier.Value), Translator.PgType(c.DataType))).ToList()
            Try
                Dim tcode = PlBlock(f.StatementList.Statements, tr, decls, 1)
                RunDdl(head & " RETURNS TABLE (" & String.Join(", ", plTableCols.Select(Function(c) c.Key & " " & c.Value)) & ") LANGUAGE plpgsql AS $ts_fn$" & vbLf &
                       "#variable_conflict use_column" & vbLf &
                       If(decls.Count > 0, "DECLARE " & String.Join(" ", decls) & vbLf, "") &
                       "BEGIN" & vbLf & tcode & "RETURN;" & vbLf & "END $ts_fn$")
            Finally
                plTableVar = Nothing
            End Try
            Return
        End If
        Dim rt = Translator.PgType(DirectCast(f.ReturnType, ScalarFunctionReturnType).DataType)
        Dim code = PlBlock(f.StatementList.Statements, tr, decls, 1)
        RunDdl(head & " RETURNS " & rt & " LANGUAGE plpgsql AS $ts_fn$" & vbLf &
               If(decls.Count > 0, "DECLARE " & String.Join(" ", decls) & vbLf, "") &
               "BEGIN" & vbLf & code & "END $ts_fn$")
    End Sub

    Private plTableVar As String
    Private plTableCols As List(Of KeyValuePair(Of String, String))

    ''' <summary>A scalar function body as PL/pgSQL: DECLARE, SET, SELECT @v =, IF, WHILE, RETURN.</summary>
    Private Function PlBlock(ByVal stmts As IEnumerable(Of TSqlStatement), ByVal tr As Translator, ByVal decls As List(Of String), ByVal depth As Integer) As String
        Dim sb As New StringBuilder
        Dim ind = New String(" "c, depth * 2)
        For Each s In stmts
            Select Case True
                Case TypeOf s Is BeginEndBlockStatement
                    sb.Append(PlBlock(DirectCast(s, BeginEndBlockStatement).StatementList.Statements, tr, decls, depth))
                Case TypeOf s Is DeclareVariableStatement
                    For Each d In DirectCast(s, DeclareVariableStatement).Declarations
                        decls.Add(Translator.Q(d.VariableName.Value) & " " & Translator.PgType(d.DataType) & ";")
                        If d.Value IsNot Nothing Then sb.Append(ind).Append(Translator.Q(d.VariableName.Value)).Append(" := ").Append(tr.Expr(d.Value)).Append(";" & vbLf)
                    Next
                Case TypeOf s Is SetVariableStatement
                    Dim sv = DirectCast(s, SetVariableStatement)
                    Dim nm = Translator.Q(sv.Variable.Name)
                    Dim v = tr.Expr(sv.Expression)
                    Select Case sv.AssignmentKind
                        Case AssignmentKind.AddEquals : v = nm & If(tr.IsStringExpr(sv.Expression), " || ", " + ") & v
                        Case AssignmentKind.SubtractEquals : v = nm & " - " & v
                    End Select
                    sb.Append(ind).Append(nm).Append(" := ").Append(v).Append(";" & vbLf)
                Case TypeOf s Is SelectStatement
                    Dim q = DirectCast(s, SelectStatement).QueryExpression
                    Dim spec = TryCast(q, QuerySpecification)
                    If spec Is Nothing OrElse Not spec.SelectElements.All(Function(x) TypeOf x Is SelectSetVariable) Then
                        Throw New SqlServerException(444, "Select statements included within a function cannot return data to a client.")
                    End If
                    Dim targets = spec.SelectElements.Select(Function(x) Translator.Q(DirectCast(x, SelectSetVariable).Variable.Name)).ToList()
                    ' the last row's values go into the variables; no rows leaves them as they were
                    tr.AliasSetVars = True
                    Dim sql = tr.QueryExpr(q, False)
                    tr.AliasSetVars = False
                    If Not decls.Contains("ts_r record;") Then decls.Add("ts_r record;")
                    sb.Append(ind).Append("FOR ts_r IN " & sql & " LOOP ")
                    For i = 0 To targets.Count - 1
                        sb.Append(targets(i)).Append(" := ts_r.""f").Append(i).Append("""; ")
                    Next
                    sb.Append("END LOOP;" & vbLf)
                Case TypeOf s Is IfStatement
                    Dim i = DirectCast(s, IfStatement)
                    sb.Append(ind).Append("IF ").Append(tr.Pred(i.Predicate)).Append(" THEN" & vbLf)
                    sb.Append(PlBlock({i.ThenStatement}, tr, decls, depth + 1))
                    If i.ElseStatement IsNot Nothing Then
                        sb.Append(ind).Append("ELSE" & vbLf).Append(PlBlock({i.ElseStatement}, tr, decls, depth + 1))
                    End If
                    sb.Append(ind).Append("END IF;" & vbLf)
                Case TypeOf s Is WhileStatement
                    Dim w = DirectCast(s, WhileStatement)
                    sb.Append(ind).Append("WHILE ").Append(tr.Pred(w.Predicate)).Append(" LOOP" & vbLf)
                    sb.Append(PlBlock({w.Statement}, tr, decls, depth + 1))
                    sb.Append(ind).Append("END LOOP;" & vbLf)
                Case TypeOf s Is BreakStatement
                    sb.Append(ind).Append("EXIT;" & vbLf)
                Case TypeOf s Is ContinueStatement
                    sb.Append(ind).Append("CONTINUE;" & vbLf)
                Case TypeOf s Is ReturnStatement
                    Dim r = DirectCast(s, ReturnStatement)
                    If plTableVar IsNot Nothing Then
                        sb.Append(ind).Append("RETURN;" & vbLf)
                    Else
                        sb.Append(ind).Append("RETURN ").Append(If(r.Expression Is Nothing, "NULL", tr.Expr(r.Expression))).Append(";" & vbLf)
                    End If
                Case TypeOf s Is InsertStatement AndAlso plTableVar IsNot Nothing AndAlso
                     TypeOf DirectCast(s, InsertStatement).InsertSpecification.Target Is VariableTableReference AndAlso
                     String.Equals(DirectCast(DirectCast(s, InsertStatement).InsertSpecification.Target, VariableTableReference).Variable.Name, plTableVar, StringComparison.OrdinalIgnoreCase)
                    Dim spec = DirectCast(s, InsertStatement).InsertSpecification
                    Dim src As String
                    If TypeOf spec.InsertSource Is SelectInsertSource Then
                        src = tr.QueryExpr(DirectCast(spec.InsertSource, SelectInsertSource).Select, False)
                    Else
                        Dim vs = DirectCast(spec.InsertSource, ValuesInsertSource)
                        src = "VALUES " & String.Join(", ", vs.RowValues.Select(Function(rv) "(" & String.Join(", ", rv.ColumnValues.Select(Function(x) tr.Expr(x))) & ")"))
                    End If
                    Dim listed = If(spec.Columns.Count > 0, spec.Columns.Select(Function(c) Translator.Q(c.MultiPartIdentifier.Identifiers.Last().Value)).ToList(), plTableCols.Select(Function(c) c.Key).ToList())
                    Dim outCols = plTableCols.Select(Function(c) If(listed.Contains(c.Key), "ts_q." & c.Key, "NULL") & "::" & c.Value)
                    sb.Append(ind).Append("RETURN QUERY SELECT " & String.Join(", ", outCols) & " FROM (" & src & ") AS ts_q(" & String.Join(", ", listed) & ");" & vbLf)
                Case TypeOf s Is PredicateSetStatement, TypeOf s Is SetCommandStatement
                Case Else
                    Throw New SqlServerException(102, "Statement not supported in a function by this server: " & s.GetType().Name)
            End Select
        Next
        Return sb.ToString()
    End Function

End Class
