' Stand-in for Microsoft SQL Server: the T-SQL interpreter (control flow, variables, EXEC, dynamic
' SQL, transactions, errors) and the data statements it hands to PostgreSQL.
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql

''' <summary>BREAK, CONTINUE and RETURN unwinding the interpreter.</summary>
Friend Class ControlSignal
    Inherits Exception
    Public Kind As String
    Public Sub New(ByVal kind As String)
        Me.Kind = kind
    End Sub
End Class

''' <summary>An argument of a procedure call.</summary>
Friend Class CallArg
    Public Name As String
    Public Value As Object
    Public IsOutput As Boolean
    Public OutValue As Object = DBNull.Value
    Public Client As SqlParam
    Public OutVar As String
End Class

''' <summary>Collects result sets (INSERT … EXEC).</summary>
Friend Class CaptureSink
    Implements IResultSink
    Public Sets As New List(Of SqlResultSet)
    Public Sub SendResultSet(ByVal rs As SqlResultSet) Implements IResultSink.SendResultSet
        Sets.Add(rs)
    End Sub
    Public Sub SendRowCount(ByVal count As Long) Implements IResultSink.SendRowCount
    End Sub
    Public Sub SendInfo(ByVal message As String) Implements IResultSink.SendInfo
    End Sub
End Class

Partial Public Class TSqlSession

    Friend Sub RunList(ByVal stmts As IEnumerable(Of TSqlStatement), ByVal sink As IResultSink)
        For Each s In stmts
            RunStatement(s, sink)
        Next
    End Sub

    Private Sub RunStatement(ByVal s As TSqlStatement, ByVal sink As IResultSink)
        Select Case True
            ' ---------------------------------------------------------- control flow
            Case TypeOf s Is BeginEndBlockStatement
                RunList(DirectCast(s, BeginEndBlockStatement).StatementList.Statements, sink)
            Case TypeOf s Is IfStatement
                Dim i = DirectCast(s, IfStatement)
                If EvalPred(i.Predicate) Then
                    RunStatement(i.ThenStatement, sink)
                ElseIf i.ElseStatement IsNot Nothing Then
                    RunStatement(i.ElseStatement, sink)
                End If
            Case TypeOf s Is WhileStatement
                Dim w = DirectCast(s, WhileStatement)
                While EvalPred(w.Predicate)
                    Try
                        RunStatement(w.Statement, sink)
                    Catch sig As ControlSignal When sig.Kind = "break"
                        Exit While
                    Catch sig As ControlSignal When sig.Kind = "continue"
                    End Try
                End While
            Case TypeOf s Is BreakStatement
                Throw New ControlSignal("break")
            Case TypeOf s Is ContinueStatement
                Throw New ControlSignal("continue")
            Case TypeOf s Is ReturnStatement
                Dim r = DirectCast(s, ReturnStatement)
                If r.Expression IsNot Nothing Then
                    Dim v = EvalExpr(r.Expression)
                    CurFrame.ReturnValue = If(IsDBNull(v), 0, CInt(Coerce(v, New TVar With {.TypeName = "int"})))
                End If
                Throw New ControlSignal("return")
            Case TypeOf s Is TryCatchStatement
                Dim t = DirectCast(s, TryCatchStatement)
                Try
                    RunList(t.TryStatements.Statements, sink)
                Catch ex As SqlServerException
                    LastError = ex
                    RunList(t.CatchStatements.Statements, sink)
                End Try
            Case TypeOf s Is PrintStatement
                Dim v = EvalExpr(DirectCast(s, PrintStatement).Expression)
                sink.SendInfo(If(IsDBNull(v), "", ToText(v)))
            Case TypeOf s Is RaiseErrorStatement
                RaiseError(DirectCast(s, RaiseErrorStatement), sink)
            Case TypeOf s Is ThrowStatement
                Dim t = DirectCast(s, ThrowStatement)
                If t.ErrorNumber Is Nothing Then
                    If LastError IsNot Nothing Then Throw LastError
                    Throw New SqlServerException(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.")
                End If
                Throw New SqlServerException(CInt(EvalExpr(t.ErrorNumber)), ToText(EvalExpr(t.Message))) With {.ProcName = CurFrame.ProcName}
            Case TypeOf s Is GoToStatement, TypeOf s Is LabelStatement
                ' SQL Server runs GOTO and labels, but this stub raises error 102 on either one,
                ' even on a label that no GOTO targets.
                Throw New SqlServerException(102, "GOTO is not supported by this server.")

            ' ---------------------------------------------------------- variables
            Case TypeOf s Is DeclareVariableStatement
                For Each d In DirectCast(s, DeclareVariableStatement).Declarations
                    Dim v = NewVar(d.VariableName.Value, d.DataType)
                    If d.Value IsNot Nothing Then v.Value = Coerce(EvalExpr(d.Value), v)
                    CurFrame.Vars(v.Name) = v
                Next
            Case TypeOf s Is DeclareTableVariableStatement
                Dim body = DirectCast(s, DeclareTableVariableStatement).Body
                Dim v As New TVar With {.Name = body.VariableName.Value, .TypeName = "table"}
                v.TableName = Translator.Q(v.Name & "#" & CurFrame.Id)
                CurFrame.Vars(v.Name) = v
                RawExec("DROP TABLE IF EXISTS " & v.TableName)
                RunDdl("CREATE TEMP TABLE " & v.TableName & " (" & TableBody(body.Definition, v.TableName) & ")")
                CurFrame.TableVars.Add(v.TableName)
            Case TypeOf s Is SetVariableStatement
                Dim sv = DirectCast(s, SetVariableStatement)
                Dim v = GetVar(sv.Variable.Name)
                Dim value = EvalExpr(sv.Expression)
                v.Value = Coerce(Compound(v, sv.AssignmentKind, value), v)
                RowCount = 1

            ' ---------------------------------------------------------- session options
            Case TypeOf s Is PredicateSetStatement
                Dim p = DirectCast(s, PredicateSetStatement)
                ' Only SET NOCOUNT is honoured. Other options that reach this branch, such as
                ' ANSI_NULLS or QUOTED_IDENTIFIER, are dropped silently in this stub, while SQL
                ' Server applies them.
                If (p.Options And SetOptions.NoCount) = SetOptions.NoCount Then NoCount = p.IsOn
            Case TypeOf s Is SetCommandStatement
                For Each c In DirectCast(s, SetCommandStatement).Commands
                    If TypeOf c Is GeneralSetCommand AndAlso DirectCast(c, GeneralSetCommand).CommandType = GeneralSetCommandType.DateFirst Then
                        DateFirst = CInt(EvalExpr(DirectCast(c, GeneralSetCommand).Parameter))
                    End If
                Next
            Case TypeOf s Is SetIdentityInsertStatement
                Dim si = DirectCast(s, SetIdentityInsertStatement)
                ' SET IDENTITY_INSERT ON has no effect here. OFF only reseeds the sequence behind
                ' the identity column to one past the current maximum, so later inserts don't
                ' collide with explicit values.
                If Not si.IsOn Then SyncIdentity(Translator.TableName(si.Table))
            ' SQL Server applies these options: SET ROWCOUNT caps the rows a statement touches,
            ' and the isolation level and ON/OFF options change behaviour. This stub ignores them
            ' all, so every statement runs as if none were set.
            Case TypeOf s Is SetStatisticsStatement, TypeOf s Is SetTransactionIsolationLevelStatement, TypeOf s Is SetRowCountStatement,
                 TypeOf s Is SetErrorLevelStatement, TypeOf s Is SetOnOffStatement, TypeOf s Is UseStatement, TypeOf s Is SetTextSizeStatement
                ' options without effect here

            ' ---------------------------------------------------------- transactions
            Case TypeOf s Is BeginTransactionStatement
                If TranCount = 0 Then RawExec("BEGIN")
                TranCount += 1
            Case TypeOf s Is CommitTransactionStatement
                If TranCount = 0 Then Throw New SqlServerException(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                TranCount -= 1
                If TranCount = 0 Then RawExec("COMMIT")
            Case TypeOf s Is RollbackTransactionStatement
                If TranCount = 0 Then Throw New SqlServerException(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                ' Any ROLLBACK undoes the whole PostgreSQL transaction and resets the count to
                ' zero, even when it names a savepoint. SQL Server rolls back only to that
                ' savepoint and leaves @@TRANCOUNT unchanged.
                RawExec("ROLLBACK")
                TranCount = 0
            ' SAVE TRANSACTION does nothing in this stub. So no savepoint exists for a later
            ' ROLLBACK to return to, unlike SQL Server.
            Case TypeOf s Is SaveTransactionStatement
                ' savepoints of the client are not kept apart

            ' ---------------------------------------------------------- EXEC
            Case TypeOf s Is ExecuteStatement
                RunExecute(DirectCast(s, ExecuteStatement).ExecuteSpecification, sink)

            ' ---------------------------------------------------------- data
            Case TypeOf s Is SelectStatement
                RunSelect(DirectCast(s, SelectStatement), sink)
            Case TypeOf s Is InsertStatement
                RunInsert(DirectCast(s, InsertStatement).InsertSpecification, DirectCast(s, InsertStatement).WithCtesAndXmlNamespaces, sink)
            Case TypeOf s Is UpdateStatement
                Dim tr = BeginStatement()
                Dim spec = DirectCast(s, UpdateStatement).UpdateSpecification
                ' SQL Server accepts UPDATE TOP (n) and DELETE TOP (n). This stub rejects both
                ' with error 102 before any SQL is sent.
                If spec.TopRowFilter IsNot Nothing Then Throw New SqlServerException(102, "UPDATE TOP is not supported by this server.")
                Dim w = tr.With(DirectCast(s, UpdateStatement).WithCtesAndXmlNamespaces)
                DmlDone(RunNonQuery(w & tr.Update(spec)), sink)
            Case TypeOf s Is DeleteStatement
                Dim tr = BeginStatement()
                Dim spec = DirectCast(s, DeleteStatement).DeleteSpecification
                If spec.TopRowFilter IsNot Nothing Then Throw New SqlServerException(102, "DELETE TOP is not supported by this server.")
                Dim w = tr.With(DirectCast(s, DeleteStatement).WithCtesAndXmlNamespaces)
                DmlDone(RunNonQuery(w & tr.Delete(spec)), sink)
            ' ---------------------------------------------------------- cursors (read-only, forward)
            Case TypeOf s Is DeclareCursorStatement
                Dim d = DirectCast(s, DeclareCursorStatement)
                ' This stub ignores the cursor's options (SCROLL, STATIC, KEYSET, GLOBAL/LOCAL),
                ' and its names are kept for the session. OPEN takes a one-time snapshot of the
                ' rows, so later changes to the tables are not seen.
                cursors(d.Name.Value) = New CursorState With {.Query = d.CursorDefinition.Select}
            Case TypeOf s Is OpenCursorStatement
                Dim c = GetCursor(DirectCast(s, OpenCursorStatement).Cursor)
                Dim tr = BeginStatement()
                c.Rows = RunQuery(tr.QueryExpr(c.Query.QueryExpression, False)).Rows
                c.Position = -1
            Case TypeOf s Is FetchCursorStatement
                Dim f = DirectCast(s, FetchCursorStatement)
                Dim c = GetCursor(f.Cursor)
                If c.Rows Is Nothing Then Throw New SqlServerException(16917, "Cursor is not open.")
                ' The FETCH orientation is never read, so FETCH PRIOR, FIRST, LAST, ABSOLUTE and
                ' RELATIVE all act as FETCH NEXT here. SQL Server moves the cursor as asked. Past
                ' the last row, @@FETCH_STATUS becomes -1 and the variables keep their old values.
                c.Position += 1
                If c.Position >= c.Rows.Count Then
                    FetchStatus = -1
                Else
                    FetchStatus = 0
                    Dim row = c.Rows(c.Position)
                    For i = 0 To f.IntoVariables.Count - 1
                        Dim v = GetVar(f.IntoVariables(i).Name)
                        v.Value = Coerce(row(i), v)
                    Next
                End If
            Case TypeOf s Is CloseCursorStatement
                GetCursor(DirectCast(s, CloseCursorStatement).Cursor).Rows = Nothing
            Case TypeOf s Is DeallocateCursorStatement
                cursors.Remove(DirectCast(s, DeallocateCursorStatement).Cursor.Name.Value)
            Case TypeOf s Is TruncateTableStatement
                RunDdl("TRUNCATE TABLE " & Translator.TableName(DirectCast(s, TruncateTableStatement).TableName))

            Case Else
                RunDdlStatement(s, sink)
        End Select
    End Sub

    Private Class CursorState
        Public Query As SelectStatement
        Public Rows As List(Of Object())
        Public Position As Integer
    End Class

    Private ReadOnly cursors As New Dictionary(Of String, CursorState)(StringComparer.OrdinalIgnoreCase)
    Friend FetchStatus As Integer = -1

    Private Function GetCursor(ByVal id As CursorId) As CursorState
        Dim c As CursorState = Nothing
        If Not cursors.TryGetValue(id.Name.Value, c) Then Throw New SqlServerException(16916, "A cursor with the name '" & id.Name.Value & "' does not exist.")
        Return c
    End Function

    Private Function Compound(ByVal v As TVar, ByVal kind As AssignmentKind, ByVal value As Object) As Object
        If kind = AssignmentKind.Equals Then Return value
        If IsDBNull(v.Value) OrElse IsDBNull(value) Then Return DBNull.Value
        If IsStringType(v.TypeName) AndAlso kind = AssignmentKind.AddEquals Then Return ToText(v.Value) & ToText(value)
        Dim a = System.Convert.ToDecimal(v.Value), b = System.Convert.ToDecimal(value)
        Select Case kind
            Case AssignmentKind.AddEquals : Return a + b
            Case AssignmentKind.SubtractEquals : Return a - b
            Case AssignmentKind.MultiplyEquals : Return a * b
            Case AssignmentKind.DivideEquals : Return a / b
        End Select
        Return value
    End Function

    Private Sub DmlDone(ByVal n As Long, ByVal sink As IResultSink)
        RowCount = n
        If Not NoCount Then sink.SendRowCount(n)
    End Sub

    ' ================================================================ expressions
    Friend Function EvalExpr(ByVal e As ScalarExpression) As Object
        ' literals and plain variables need no round trip
        If TypeOf e Is StringLiteral Then Return DirectCast(e, StringLiteral).Value
        If TypeOf e Is IntegerLiteral Then
            Dim l As Long = Long.Parse(DirectCast(e, IntegerLiteral).Value)
            If l >= Integer.MinValue AndAlso l <= Integer.MaxValue Then Return CInt(l)
            Return l
        End If
        If TypeOf e Is NullLiteral Then Return DBNull.Value
        If TypeOf e Is VariableReference Then Return GetVar(DirectCast(e, VariableReference).Name).Value
        If TypeOf e Is UnaryExpression AndAlso DirectCast(e, UnaryExpression).UnaryExpressionType = UnaryExpressionType.Negative AndAlso
           TypeOf DirectCast(e, UnaryExpression).Expression Is IntegerLiteral Then
            Return -CInt(DirectCast(DirectCast(e, UnaryExpression).Expression, IntegerLiteral).Value)
        End If
        Dim tr = BeginStatement()
        Return RunScalar(tr.Expr(e))
    End Function

    Friend Function EvalPred(ByVal b As BooleanExpression) As Boolean
        Dim tr = BeginStatement()
        Dim v = RunScalar("CASE WHEN " & tr.Pred(b) & " THEN 1 ELSE 0 END")
        Return CInt(v) = 1
    End Function

    Private Sub RaiseError(ByVal r As RaiseErrorStatement, ByVal sink As IResultSink)
        Dim first = EvalExpr(r.FirstParameter)
        Dim sev = CInt(Coerce(EvalExpr(r.SecondParameter), New TVar With {.TypeName = "int"}))
        Dim num = 50000
        Dim msg As String
        If TypeOf first Is String Then
            msg = CStr(first)
            Dim args = r.OptionalParameters.Select(Function(p) EvalExpr(p)).ToList()
            Dim sb As New StringBuilder
            Dim ai = 0
            Dim i = 0
            While i < msg.Length
                If msg(i) = "%"c AndAlso i + 1 < msg.Length Then
                    Dim j = i + 1
                    While j < msg.Length AndAlso Not Char.IsLetter(msg(j)) AndAlso msg(j) <> "%"c
                        j += 1
                    End While
                    If j < msg.Length AndAlso msg(j) = "%"c Then
                        sb.Append("%"c)
                    ElseIf j < msg.Length Then
                        ' Flags, width and precision between % and the type letter are skipped,
                        ' and each argument is printed with ToText whatever the type letter. SQL
                        ' Server pads and formats by these (for example %5d). A NULL argument
                        ' prints as (null), and a specifier with no argument left prints nothing.
                        sb.Append(If(ai < args.Count, If(IsDBNull(args(ai)), "(null)", ToText(args(ai))), ""))
                        ai += 1
                    End If
                    i = j + 1
                    Continue While
                End If
                sb.Append(msg(i))
                i += 1
            End While
            msg = sb.ToString()
        Else
            num = CInt(first)
            ' With a number instead of text, SQL Server takes the message text from sys.messages.
            ' This stub never looks the number up and gives the text "Error " plus the number, for
            ' example "Error 50001".
            msg = "Error " & num
        End If
        If sev <= 10 Then
            sink.SendInfo(msg)
            Return
        End If
        Throw New SqlServerException(num, msg, CByte(Math.Min(sev, 25))) With {.ProcName = CurFrame.ProcName}
    End Sub

    ' ================================================================ SELECT / INSERT
    Private Sub RunSelect(ByVal s As SelectStatement, ByVal sink As IResultSink)
        Dim tr = BeginStatement()
        Dim spec = TryCast(s.QueryExpression, QuerySpecification)
        Dim with_ = tr.With(s.WithCtesAndXmlNamespaces)
        If spec IsNot Nothing AndAlso spec.SelectElements.Any(Function(x) TypeOf x Is SelectSetVariable) Then
            ' SELECT @v = … : the last row's values go into the variables
            Dim rs = RunQuery(with_ & tr.QueryExpr(s.QueryExpression, False))
            RowCount = rs.Rows.Count
            If rs.Rows.Count = 0 Then Return
            Dim row = rs.Rows(rs.Rows.Count - 1)
            For i = 0 To spec.SelectElements.Count - 1
                Dim sv = DirectCast(spec.SelectElements(i), SelectSetVariable)
                Dim v = GetVar(sv.Variable.Name)
                v.Value = Coerce(Compound(v, sv.AssignmentKind, row(i)), v)
            Next
            Return
        End If
        If s.Into IsNot Nothing Then
            Dim name = Translator.TableName(s.Into)
            Dim temp = s.Into.BaseIdentifier.Value.StartsWith("#")
            ' SELECT … INTO becomes CREATE TABLE … AS. A #name becomes a PostgreSQL temp table,
            ' and it is registered for dropping when the frame ends unless the frame keeps its
            ' temp tables.
            Dim sql = "CREATE " & If(temp, "TEMP ", "") & "TABLE " & name & " AS " & with_ & tr.QueryExpr(s.QueryExpression, False)
            SchemaChanged()
            RunNonQuery(sql)
            If temp AndAlso Not CurFrame.KeepTemp Then CurFrame.TableVars.Add(name)
            BeginStatement()
            DmlDone(System.Convert.ToInt64(RunScalar("count(*) FROM " & name)), sink)
            Return
        End If
        Dim result = RunQuery(with_ & tr.QueryExpr(s.QueryExpression, True))
        RowCount = result.Rows.Count
        sink.SendResultSet(result)
    End Sub

    Private Sub RunInsert(ByVal spec As InsertSpecification, ByVal ctes As WithCtesAndXmlNamespaces, ByVal sink As IResultSink)
        Dim tr = BeginStatement()
        Dim with_ = tr.With(ctes)
        Dim target = tr.InsertTarget(spec.Target)
        Dim info = TableColumns(target)
        Dim identCol = info.Where(Function(c) c.Value).Select(Function(c) c.Key).FirstOrDefault()
        Dim cols As List(Of String)
        If spec.Columns IsNot Nothing AndAlso spec.Columns.Count > 0 Then
            cols = spec.Columns.Select(Function(c) Translator.Q(c.MultiPartIdentifier.Identifiers.Last().Value)).ToList()
        Else
            cols = info.Where(Function(c) Not c.Value).Select(Function(c) Translator.QKeep(c.Key)).ToList()
        End If
        Dim colList = If(cols.Count > 0, " (" & String.Join(", ", cols) & ")", "")
        Dim src As String
        Select Case True
            Case TypeOf spec.InsertSource Is ValuesInsertSource
                Dim vs = DirectCast(spec.InsertSource, ValuesInsertSource)
                If vs.IsDefaultValues Then
                    src = " DEFAULT VALUES"
                    colList = ""
                Else
                    src = " VALUES " & String.Join(", ", vs.RowValues.Select(Function(rv) "(" & String.Join(", ", rv.ColumnValues.Select(Function(x) tr.Expr(x))) & ")"))
                End If
            Case TypeOf spec.InsertSource Is SelectInsertSource
                src = " " & tr.QueryExpr(DirectCast(spec.InsertSource, SelectInsertSource).Select, False)
            Case TypeOf spec.InsertSource Is ExecuteInsertSource
                Dim cap As New CaptureSink
                RunExecute(DirectCast(spec.InsertSource, ExecuteInsertSource).Execute, cap)
                Dim total = 0L
                For Each rs In cap.Sets
                    For Each row In rs.Rows
                        BeginStatement()
                        Dim ph = row.Select(Function(v, i) "$" & (i + 1)).ToList()
                        Dim ps = row.Select(Function(v) New NpgsqlParameter With {.Value = v}).ToList()
                        curParams.AddRange(ps)
                        ' Each captured row is inserted with its own statement and positional
                        ' parameters ($1, $2, …). The row count sent is the sum of those inserts,
                        ' and LastIdentity is left as it was, unlike the VALUES and SELECT paths.
                        total += RunNonQuery("INSERT INTO " & target & colList & " VALUES (" & String.Join(", ", ph) & ")")
                    Next
                Next
                DmlDone(total, sink)
                Return
            Case Else
                Throw New SqlServerException(102, "Unsupported INSERT source.")
        End Select
        Dim sql = with_ & "INSERT INTO " & target & colList & src
        If identCol Is Nothing Then
            DmlDone(RunNonQuery(sql), sink)
            LastIdentity = DBNull.Value
            Return
        End If
        Dim res = RunQuery(sql & " RETURNING " & Translator.QKeep(identCol))
        If res.Rows.Count > 0 Then LastIdentity = System.Convert.ToDecimal(res.Rows(res.Rows.Count - 1)(0))
        DmlDone(res.Rows.Count, sink)
    End Sub

    Private Sub SyncIdentity(ByVal table As String)
        Dim ident = TableColumns(table).Where(Function(c) c.Value).Select(Function(c) c.Key).FirstOrDefault()
        If ident Is Nothing Then Return
        BeginStatement()
        RunNonQuery("SELECT setval(pg_get_serial_sequence(" & Translator.Lit(table) & ", " & Translator.Lit(ident) & "), coalesce((SELECT max(" &
                    Translator.QKeep(ident) & ") FROM " & table & "), 0) + 1, false)")
    End Sub

    ' ================================================================ EXEC
    Private Sub RunExecute(ByVal spec As ExecuteSpecification, ByVal sink As IResultSink)
        Dim ent = spec.ExecutableEntity
        If TypeOf ent Is ExecutableStringList Then
            ' EXEC('text' + @sql): dynamic SQL in its own scope
            Dim sb As New StringBuilder
            For Each part In DirectCast(ent, ExecutableStringList).Strings
                Dim v = EvalExpr(part)
                If Not IsDBNull(v) Then sb.Append(ToText(v))
            Next
            RunText(sb.ToString(), NewFrame(CurFrame.ProcName), sink)
            Return
        End If
        Dim pr = DirectCast(ent, ExecutableProcedureReference)
        Dim name As String
        If pr.ProcedureReference.ProcedureVariable IsNot Nothing Then
            name = BareName(ToText(GetVar(pr.ProcedureReference.ProcedureVariable.Name).Value))
        Else
            name = pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value.ToLowerInvariant()
        End If
        Dim args As New List(Of CallArg)
        For Each p In pr.Parameters
            Dim a As New CallArg With {.IsOutput = p.IsOutput}
            If p.Variable IsNot Nothing Then a.Name = p.Variable.Name
            If TypeOf p.ParameterValue Is ColumnReferenceExpression Then
                ' EXEC p @a = default / bare word
                Dim w = DirectCast(p.ParameterValue, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value
                a.Value = If(w.Equals("default", StringComparison.OrdinalIgnoreCase), Nothing, CObj(w))
            Else
                a.Value = EvalExpr(p.ParameterValue)
            End If
            If p.IsOutput AndAlso TypeOf p.ParameterValue Is VariableReference Then a.OutVar = DirectCast(p.ParameterValue, VariableReference).Name
            args.Add(a)
        Next
        Dim rc As Integer
        If name = "sp_executesql" Then
            Dim f = NewFrame(CurFrame.ProcName)
            ' Parameters are declared from the text in the second argument. Named arguments bind
            ' by name and the rest by position after the first two. Only OUTPUT arguments copy
            ' their value back after the batch runs.
            Dim declared = If(args.Count > 1, ParseParamDecl(ToText(args(1).Value)), New List(Of TVar))
            For Each d In declared
                f.Vars(d.Name) = d
            Next
            For i = 2 To args.Count - 1
                Dim target As TVar = Nothing
                If args(i).Name IsNot Nothing Then f.Vars.TryGetValue(args(i).Name, target)
                If target Is Nothing AndAlso i - 2 < declared.Count Then target = declared(i - 2)
                If target IsNot Nothing Then
                    target.Value = Coerce(args(i).Value, target)
                    args(i).OutVar = If(args(i).IsOutput, args(i).OutVar, Nothing)
                    args(i).Name = target.Name
                End If
            Next
            RunText(ToText(args(0).Value), f, sink)
            For i = 2 To args.Count - 1
                If args(i).OutVar IsNot Nothing AndAlso f.Vars.ContainsKey(args(i).Name) Then
                    Dim ov = GetVar(args(i).OutVar)
                    ov.Value = Coerce(f.Vars(args(i).Name).Value, ov)
                End If
            Next
            rc = 0
        Else
            rc = CallProcedure(name, args, sink)
            For Each a In args
                If a.OutVar IsNot Nothing Then
                    Dim ov = GetVar(a.OutVar)
                    ov.Value = Coerce(a.OutValue, ov)
                End If
            Next
        End If
        If spec.Variable IsNot Nothing Then
            Dim rv = GetVar(spec.Variable.Name)
            rv.Value = Coerce(rc, rv)
        End If
    End Sub

    ''' <summary>Runs a stored procedure: binds arguments by name or position, applies defaults,
    ''' runs the body in a new frame and hands back outputs and the return status.</summary>
    Friend Function CallProcedure(ByVal name As String, ByVal args As List(Of CallArg), ByVal sink As IResultSink) As Integer
        Dim proc = LoadProcedure(name)
        If proc Is Nothing Then
            If name = "sp_reset_connection" Then Return 0
            Throw New SqlServerException(2812, "Could not find stored procedure '" & name & "'.")
        End If
        Dim f = NewFrame(name)
        Dim bound As New Dictionary(Of String, CallArg)(StringComparer.OrdinalIgnoreCase)
        Dim pos = 0
        For Each a In args
            If a.Name IsNot Nothing Then
                ' Names compare as sysname values do, trailing blanks ignored ("@locCoe " binds @locCoe).
                Dim n = If(a.Name.StartsWith("@"), a.Name, "@" & a.Name).TrimEnd(" "c)
                Dim p = proc.Parameters.FirstOrDefault(Function(x) String.Equals(x.VariableName.Value, n, StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then
                    If a.Client IsNot Nothing AndAlso a.Client.Name IsNot Nothing AndAlso a.Client.Name.Equals("Return Value", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Throw New SqlServerException(8145, n & " is not a parameter for procedure " & name & ".") With {.ProcName = name}
                End If
                bound(p.VariableName.Value) = a
            Else
                If pos >= proc.Parameters.Count Then Throw New SqlServerException(8144, "Procedure or function " & name & " has too many arguments specified.") With {.ProcName = name}
                bound(proc.Parameters(pos).VariableName.Value) = a
                pos += 1
            End If
        Next
        frames.Push(f)
        Try
            For Each p In proc.Parameters
                Dim v = NewVar(p.VariableName.Value, p.DataType)
                Dim a As CallArg = Nothing
                If bound.TryGetValue(v.Name, a) AndAlso a.Value IsNot Nothing Then
                    v.Value = Coerce(a.Value, v)
                ElseIf p.Value IsNot Nothing Then
                    v.Value = Coerce(EvalExpr(p.Value), v)
                ElseIf a Is Nothing OrElse p.Modifier <> ParameterModifier.Output Then
                    ' Only a parameter that got no argument and has no default raises error 201.
                    ' If the caller passes DEFAULT to a parameter with no default, the stub gives
                    ' no error and the parameter stays NULL, while SQL Server raises 201.
                    If a Is Nothing Then Throw New SqlServerException(201, "Procedure or function '" & name & "' expects parameter '" & v.Name & "', which was not supplied.") With {.ProcName = name}
                End If
                f.Vars(v.Name) = v
            Next
        Catch
            EndFrame()
            Throw
        End Try
        Try
            RunList(proc.StatementList.Statements, sink)
        Catch sig As ControlSignal
            ' RETURN (a stray BREAK/CONTINUE ends the procedure too)
        Catch ex As SqlServerException
            If ex.ProcName = "" Then ex.ProcName = name
            EndFrame()
            Throw
        Catch ex As Exception
            EndFrame()
            Throw New SqlServerException(50000, ex.Message) With {.ProcName = name}
        End Try
        For Each kv In bound
            If kv.Value.IsOutput Then kv.Value.OutValue = f.Vars(kv.Key).Value
        Next
        EndFrame()
        Return f.ReturnValue
    End Function
End Class
