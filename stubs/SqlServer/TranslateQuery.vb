' Stand-in for Microsoft SQL Server: turns T-SQL queries and data statements (SELECT, INSERT, UPDATE,
' DELETE; old *= joins, PIVOT, TOP) into PostgreSQL SQL text.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Friend Class Translator
    Private setVarCount As Integer
    Private ReadOnly topSpecs As New HashSet(Of QuerySpecification)

    ''' <summary>A query expression (SELECT, UNION, parenthesised). topLevel: unnamed columns get generated names.</summary>
    Friend Function QueryExpr(ByVal q As QueryExpression, ByVal topLevel As Boolean) As String
        Dim sql As String
        Dim topFilter As TopRowFilter = Nothing
        Select Case True
            Case TypeOf q Is QuerySpecification
                Dim qs = DirectCast(q, QuerySpecification)
                topFilter = qs.TopRowFilter
                sql = QuerySpec(qs, topLevel)
            Case TypeOf q Is BinaryQueryExpression
                Dim b = DirectCast(q, BinaryQueryExpression)
                Dim op = If(b.BinaryQueryExpressionType = BinaryQueryExpressionType.Union, "UNION", If(b.BinaryQueryExpressionType = BinaryQueryExpressionType.Except, "EXCEPT", "INTERSECT"))
                If b.All Then op &= " ALL"
                sql = Branch(b.FirstQueryExpression, topLevel) & " " & op & " " & Branch(b.SecondQueryExpression, False)
            Case TypeOf q Is QueryParenthesisExpression
                sql = "(" & QueryExpr(DirectCast(q, QueryParenthesisExpression).QueryExpression, topLevel) & ")"
            Case Else
                Throw New SqlServerException(102, "Unsupported query: " & q.GetType().Name)
        End Select
        ' ORDER BY is passed through for derived tables, CTEs and subqueries even without TOP or
        ' OFFSET. SQL Server rejects that with error 1033, but this stub raises no error.
        If q.OrderByClause IsNot Nothing Then
            If TypeOf q Is QuerySpecification Then
                sql &= " " & OrderBy(q.OrderByClause, DirectCast(q, QuerySpecification))
            Else
                sql &= " " & UnionOrderBy(q.OrderByClause, FirstSpec(q))
            End If
        End If
        If topFilter IsNot Nothing Then
            If topFilter.Percent Then
                ' TOP n PERCENT: the share of the rows the query gives
                sql &= " LIMIT (SELECT ceil(count(*) * (" & Expr(topFilter.Expression) & ") / 100.0) FROM (" & sql & ") AS ""_pct"")"
            Else
                ' The WithTies flag of the TOP filter is never read, so TOP n WITH TIES becomes a
                ' plain LIMIT n. SQL Server also returns the further rows that tie with the last
                ' one on the ORDER BY keys.
                sql &= " LIMIT " & Expr(topFilter.Expression)
            End If
        End If
        If q.OffsetClause IsNot Nothing Then
            sql &= " OFFSET " & Expr(q.OffsetClause.OffsetExpression)
            If q.OffsetClause.FetchExpression IsNot Nothing Then sql &= " LIMIT " & Expr(q.OffsetClause.FetchExpression)
        End If
        Return sql
    End Function

    ''' <summary>WITH name (cols) AS (query), …; RECURSIVE when a CTE names itself.</summary>
    Friend Function [With](ByVal w As WithCtesAndXmlNamespaces) As String
        If w Is Nothing OrElse w.CommonTableExpressions.Count = 0 Then Return ""
        Dim recursive = False
        Dim parts As New List(Of String)
        For Each c In w.CommonTableExpressions
            Dim body = QueryExpr(c.QueryExpression, False)
            If body.Contains(Q(c.ExpressionName.Value)) Then recursive = True
            Dim cols = If(c.Columns IsNot Nothing AndAlso c.Columns.Count > 0, "(" & String.Join(", ", c.Columns.Select(Function(x) Q(x.Value))) & ")", "")
            parts.Add(Q(c.ExpressionName.Value) & cols & " AS (" & body & ")")
        Next
        Return "WITH " & If(recursive, "RECURSIVE ", "") & String.Join(", ", parts) & " "
    End Function

    Private Function Branch(ByVal q As QueryExpression, ByVal topLevel As Boolean) As String
        Dim s = QueryExpr(q, topLevel)
        ' a branch with its own ORDER BY/LIMIT must be parenthesised in PostgreSQL
        If TypeOf q Is QuerySpecification AndAlso (q.OrderByClause IsNot Nothing OrElse DirectCast(q, QuerySpecification).TopRowFilter IsNot Nothing) Then Return "(" & s & ")"
        Return s
    End Function

    Private Shared Function FirstSpec(ByVal q As QueryExpression) As QuerySpecification
        While q IsNot Nothing
            If TypeOf q Is QuerySpecification Then Return DirectCast(q, QuerySpecification)
            If TypeOf q Is BinaryQueryExpression Then
                q = DirectCast(q, BinaryQueryExpression).FirstQueryExpression
            ElseIf TypeOf q Is QueryParenthesisExpression Then
                q = DirectCast(q, QueryParenthesisExpression).QueryExpression
            Else
                Return Nothing
            End If
        End While
        Return Nothing
    End Function


    Friend Function OrderBy(ByVal o As OrderByClause, ByVal spec As QuerySpecification) As String
        Dim items As New List(Of String)
        For Each el In o.OrderByElements
            Dim s As String = Nothing
            ' ORDER BY an alias written in the select list keeps the alias's case
            If spec IsNot Nothing AndAlso TypeOf el.Expression Is ColumnReferenceExpression Then
                Dim c = DirectCast(el.Expression, ColumnReferenceExpression)
                If c.MultiPartIdentifier IsNot Nothing AndAlso c.MultiPartIdentifier.Identifiers.Count = 1 Then
                    Dim nm = c.MultiPartIdentifier.Identifiers(0).Value
                    For Each se In spec.SelectElements
                        If TypeOf se Is SelectScalarExpression Then
                            Dim ss = DirectCast(se, SelectScalarExpression)
                            If ss.ColumnName IsNot Nothing AndAlso String.Equals(ss.ColumnName.Value, nm, StringComparison.OrdinalIgnoreCase) Then
                                s = If(topSpecs.Contains(spec), QKeep(ss.ColumnName.Value), Q(ss.ColumnName.Value))
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            If s Is Nothing Then s = Expr(el.Expression)
            If el.SortOrder = SortOrder.Descending Then s &= " DESC NULLS LAST" Else s &= " NULLS FIRST"
            items.Add(s)
        Next
        Return "ORDER BY " & String.Join(", ", items)
    End Function

    ''' <summary>ORDER BY of a UNION: PostgreSQL takes only output columns, so items that name or
    ''' repeat a select-list entry of the first branch become its position.</summary>
    Private Function UnionOrderBy(ByVal o As OrderByClause, ByVal spec As QuerySpecification) As String
        If spec Is Nothing OrElse spec.SelectElements.Any(Function(x) Not TypeOf x Is SelectScalarExpression) Then Return OrderBy(o, spec)
        Dim items As New List(Of String)
        For Each el In o.OrderByElements
            Dim pos = -1
            Dim text = Norm(el.Expression)
            Dim nm As String = Nothing
            ' Only a bare name may stand for an output column; a table-qualified one names the table's column.
            If TypeOf el.Expression Is ColumnReferenceExpression AndAlso DirectCast(el.Expression, ColumnReferenceExpression).MultiPartIdentifier IsNot Nothing AndAlso
               DirectCast(el.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Count = 1 Then
                nm = DirectCast(el.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value
            End If
            For i = 0 To spec.SelectElements.Count - 1
                Dim ss = DirectCast(spec.SelectElements(i), SelectScalarExpression)
                If Norm(ss.Expression) = text Then pos = i : Exit For
            Next
            If pos < 0 AndAlso nm IsNot Nothing Then
                For i = 0 To spec.SelectElements.Count - 1
                    Dim ss = DirectCast(spec.SelectElements(i), SelectScalarExpression)
                    Dim outName = If(ss.ColumnName IsNot Nothing, ss.ColumnName.Value,
                                     If(TypeOf ss.Expression Is ColumnReferenceExpression, DirectCast(ss.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers.Last().Value, Nothing))
                    If outName IsNot Nothing AndAlso String.Equals(outName, nm, StringComparison.OrdinalIgnoreCase) Then pos = i : Exit For
                Next
            End If
            If pos < 0 Then Throw New SqlServerException(104, "ORDER BY items must appear in the select list if the statement contains a UNION, INTERSECT or EXCEPT operator.")
            Dim s = (pos + 1).ToString()
            If el.SortOrder = SortOrder.Descending Then s &= " DESC NULLS LAST" Else s &= " NULLS FIRST"
            items.Add(s)
        Next
        Return "ORDER BY " & String.Join(", ", items)
    End Function

    Private Shared Function Norm(ByVal f As TSqlFragment) As String
        Return System.Text.RegularExpressions.Regex.Replace(TSqlSession.FragmentText(f), "\s+", "").ToLowerInvariant()
    End Function

    Private Function QuerySpec(ByVal qs As QuerySpecification, ByVal topLevel As Boolean) As String
        Dim sb As New StringBuilder("SELECT ")
        setVarCount = 0
        If topLevel Then topSpecs.Add(qs)
        If qs.UniqueRowFilter = UniqueRowFilter.Distinct Then sb.Append("DISTINCT ")
        Dim cols As New List(Of String)
        For Each se In qs.SelectElements
            cols.Add(SelectElement(se, topLevel))
        Next
        sb.Append(String.Join(", ", cols))
        Dim where = If(qs.WhereClause IsNot Nothing AndAlso qs.WhereClause.SearchCondition IsNot Nothing, qs.WhereClause.SearchCondition, Nothing)
        If qs.FromClause IsNot Nothing Then
            Dim fromText As String = Nothing
            Dim whereText As String = Nothing
            FromAndWhere(qs.FromClause.TableReferences, where, fromText, whereText)
            sb.Append(" FROM ").Append(fromText)
            If whereText IsNot Nothing Then sb.Append(" WHERE ").Append(whereText)
        ElseIf where IsNot Nothing Then
            sb.Append(" WHERE ").Append(Pred(where))
        End If
        ' The GROUP BY ALL flag is not read, so it behaves as plain GROUP BY and groups removed by
        ' WHERE are missing. SQL Server still returns those groups, with NULL aggregate values.
        If qs.GroupByClause IsNot Nothing Then
            Dim g = qs.GroupByClause
            Dim items = g.GroupingSpecifications.Select(Function(x) GroupItem(x)).ToList()
            If g.GroupByOption = GroupByOption.Rollup Then
                sb.Append(" GROUP BY ROLLUP(").Append(String.Join(", ", items)).Append(")")
            ElseIf g.GroupByOption = GroupByOption.Cube Then
                sb.Append(" GROUP BY CUBE(").Append(String.Join(", ", items)).Append(")")
            Else
                sb.Append(" GROUP BY ").Append(String.Join(", ", items))
            End If
        End If
        If qs.HavingClause IsNot Nothing Then sb.Append(" HAVING ").Append(Pred(qs.HavingClause.SearchCondition))
        Return sb.ToString()
    End Function

    Private Function GroupItem(ByVal g As GroupingSpecification) As String
        If TypeOf g Is ExpressionGroupingSpecification Then Return Expr(DirectCast(g, ExpressionGroupingSpecification).Expression)
        If TypeOf g Is RollupGroupingSpecification Then
            Return "ROLLUP(" & String.Join(", ", DirectCast(g, RollupGroupingSpecification).Arguments.Select(Function(x) GroupItem(x))) & ")"
        End If
        If TypeOf g Is CompositeGroupingSpecification Then
            Return "(" & String.Join(", ", DirectCast(g, CompositeGroupingSpecification).Items.Select(Function(x) GroupItem(x))) & ")"
        End If
        Throw New SqlServerException(102, "Unsupported GROUP BY form.")
    End Function

    Private Function SelectElement(ByVal se As SelectElement, ByVal topLevel As Boolean) As String
        If TypeOf se Is SelectStarExpression Then
            Dim st = DirectCast(se, SelectStarExpression)
            If st.Qualifier Is Nothing Then Return "*"
            Return Q(st.Qualifier.Identifiers.Last().Value) & ".*"
        End If
        If TypeOf se Is SelectScalarExpression Then
            Dim ss = DirectCast(se, SelectScalarExpression)
            Dim x = Expr(ss.Expression)
            ' aliases keep their case only where the client sees them; inside, names are case-insensitive
            If ss.ColumnName IsNot Nothing Then Return x & " AS " & If(topLevel, QKeep(ss.ColumnName.Value), Q(ss.ColumnName.Value))
            ' a column in parentheses, (model_code), keeps the column's name as it does on SQL Server
            Dim inner As ScalarExpression = ss.Expression
            Do While TypeOf inner Is ParenthesisExpression
                inner = DirectCast(inner, ParenthesisExpression).Expression
            Loop
            If topLevel AndAlso Not TypeOf inner Is ColumnReferenceExpression Then Return x & " AS " & NoName()
            Return x
        End If
        ' Each variable assignment is translated on its own, with no check that the select list
        ' does not mix assignments with plain columns. SQL Server rejects that mix with error 141.
        If TypeOf se Is SelectSetVariable Then
            ' SELECT @v = expr: the caller reads the columns in order
            Dim x = Expr(DirectCast(se, SelectSetVariable).Expression)
            If AliasSetVars Then
                setVarCount += 1
                Return x & " AS ""f" & (setVarCount - 1) & """"
            End If
            Return x
        End If
        Throw New SqlServerException(102, "Unsupported select element.")
    End Function

    ' ---------------------------------------------------------------- FROM
    Friend Function TableRef(ByVal t As TableReference) As String
        Select Case True
            Case TypeOf t Is NamedTableReference
                Dim n = DirectCast(t, NamedTableReference)
                Dim s = TableName(n.SchemaObject)
                If n.Alias IsNot Nothing Then s &= " AS " & Q(n.Alias.Value)
                Return s
            Case TypeOf t Is VariableTableReference
                Dim v = DirectCast(t, VariableTableReference)
                Dim s = Sess.TableVarName(v.Variable.Name)
                If v.Alias IsNot Nothing Then s &= " AS " & Q(v.Alias.Value) Else s &= " AS " & Q(v.Variable.Name)
                Return s
            Case TypeOf t Is QueryDerivedTable
                Dim d = DirectCast(t, QueryDerivedTable)
                Dim s = "(" & QueryExpr(d.QueryExpression, False) & ") AS " & Q(If(d.Alias Is Nothing, "_dt", d.Alias.Value))
                If d.Columns IsNot Nothing AndAlso d.Columns.Count > 0 Then s &= "(" & String.Join(", ", d.Columns.Select(Function(c) Q(c.Value))) & ")"
                Return s
            Case TypeOf t Is QualifiedJoin
                Dim j = DirectCast(t, QualifiedJoin)
                Dim kind As String
                Select Case j.QualifiedJoinType
                    Case QualifiedJoinType.LeftOuter : kind = " LEFT JOIN "
                    Case QualifiedJoinType.RightOuter : kind = " RIGHT JOIN "
                    Case QualifiedJoinType.FullOuter : kind = " FULL JOIN "
                    Case Else : kind = " JOIN "
                End Select
                Return TableRef(j.FirstTableReference) & kind & TableRef(j.SecondTableReference) & " ON " & Pred(j.SearchCondition)
            Case TypeOf t Is UnqualifiedJoin
                Dim j = DirectCast(t, UnqualifiedJoin)
                Select Case j.UnqualifiedJoinType
                    Case UnqualifiedJoinType.CrossApply
                        Return TableRef(j.FirstTableReference) & " CROSS JOIN LATERAL " & TableRef(j.SecondTableReference)
                    Case UnqualifiedJoinType.OuterApply
                        Return TableRef(j.FirstTableReference) & " LEFT JOIN LATERAL " & TableRef(j.SecondTableReference) & " ON true"
                    Case Else
                        Return TableRef(j.FirstTableReference) & " CROSS JOIN " & TableRef(j.SecondTableReference)
                End Select
            Case TypeOf t Is JoinParenthesisTableReference
                Return "(" & TableRef(DirectCast(t, JoinParenthesisTableReference).Join) & ")"
            Case TypeOf t Is SchemaObjectFunctionTableReference
                Dim f = DirectCast(t, SchemaObjectFunctionTableReference)
                Dim s = TableName(f.SchemaObject) & "(" & Args(f.Parameters) & ")"
                If f.Alias IsNot Nothing Then s &= " AS " & Q(f.Alias.Value)
                Return s
            Case TypeOf t Is PivotedTableReference
                Return Pivot(DirectCast(t, PivotedTableReference))
        End Select
        Throw New SqlServerException(102, "Unsupported table source: " & t.GetType().Name)
    End Function

    ''' <summary>FROM list and WHERE; old-style *= / =* predicates become LEFT JOINs.</summary>
    Friend Sub FromAndWhere(ByVal refs As IList(Of TableReference), ByVal where As BooleanExpression, ByRef fromText As String, ByRef whereText As String)
        Dim conj As New List(Of BooleanExpression)
        If where IsNot Nothing Then Conjuncts(where, conj)
        Dim outer = conj.Where(Function(c) TypeOf c Is BooleanComparisonExpression AndAlso
            (DirectCast(c, BooleanComparisonExpression).ComparisonType = BooleanComparisonType.LeftOuterJoin OrElse
             DirectCast(c, BooleanComparisonExpression).ComparisonType = BooleanComparisonType.RightOuterJoin)).ToList()
        If outer.Count = 0 Then
            fromText = String.Join(", ", refs.Select(Function(r) TableRef(r)))
            whereText = If(where Is Nothing, Nothing, Pred(where))
            Return
        End If
        ' names (alias or table name) of each FROM item
        Dim names As New List(Of HashSet(Of String))
        For Each r In refs
            Dim hs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            CollectNames(r, hs)
            names.Add(hs)
        Next
        Dim optionalOn As New Dictionary(Of Integer, List(Of BooleanExpression))
        For Each c As BooleanComparisonExpression In outer
            Dim innerSide = If(c.ComparisonType = BooleanComparisonType.LeftOuterJoin, c.SecondExpression, c.FirstExpression)
            Dim idx = ItemOf(innerSide, names)
            If idx < 0 Then Throw New SqlServerException(102, "Cannot resolve the inner table of an outer join.")
            If Not optionalOn.ContainsKey(idx) Then optionalOn(idx) = New List(Of BooleanExpression)
            optionalOn(idx).Add(c)
            conj.Remove(c)
        Next
        ' other predicates that touch only one inner table move into its ON clause
        For Each c In conj.ToList()
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            CollectQualifiers(c, used)
            If used.Count = 0 Then Continue For
            Dim items = used.Select(Function(u) names.FindIndex(Function(h) h.Contains(u))).Distinct().ToList()
            If items.Count = 1 AndAlso items(0) >= 0 AndAlso optionalOn.ContainsKey(items(0)) Then
                optionalOn(items(0)).Add(c)
                conj.Remove(c)
            End If
        Next
        Dim sb As New StringBuilder
        Dim first = True
        For i = 0 To refs.Count - 1
            If optionalOn.ContainsKey(i) Then Continue For
            If Not first Then sb.Append(" CROSS JOIN ")
            sb.Append(TableRef(refs(i)))
            first = False
        Next
        For i = 0 To refs.Count - 1
            If Not optionalOn.ContainsKey(i) Then Continue For
            sb.Append(" LEFT JOIN ").Append(TableRef(refs(i))).Append(" ON ")
            sb.Append(String.Join(" AND ", optionalOn(i).Select(Function(p) Pred(p))))
        Next
        fromText = sb.ToString()
        whereText = If(conj.Count = 0, Nothing, String.Join(" AND ", conj.Select(Function(p) Pred(p))))
    End Sub

    Private Shared Sub Conjuncts(ByVal b As BooleanExpression, ByVal list As List(Of BooleanExpression))
        If TypeOf b Is BooleanBinaryExpression AndAlso DirectCast(b, BooleanBinaryExpression).BinaryExpressionType = BooleanBinaryExpressionType.And Then
            Conjuncts(DirectCast(b, BooleanBinaryExpression).FirstExpression, list)
            Conjuncts(DirectCast(b, BooleanBinaryExpression).SecondExpression, list)
        ElseIf TypeOf b Is BooleanParenthesisExpression AndAlso TypeOf DirectCast(b, BooleanParenthesisExpression).Expression Is BooleanBinaryExpression AndAlso
               DirectCast(DirectCast(b, BooleanParenthesisExpression).Expression, BooleanBinaryExpression).BinaryExpressionType = BooleanBinaryExpressionType.And Then
            Conjuncts(DirectCast(b, BooleanParenthesisExpression).Expression, list)
        Else
            list.Add(b)
        End If
    End Sub

    Private Shared Sub CollectNames(ByVal r As TableReference, ByVal hs As HashSet(Of String))
        If TypeOf r Is NamedTableReference Then
            Dim n = DirectCast(r, NamedTableReference)
            hs.Add(n.SchemaObject.BaseIdentifier.Value)
            If n.Alias IsNot Nothing Then hs.Add(n.Alias.Value)
        ElseIf TypeOf r Is TableReferenceWithAlias AndAlso DirectCast(r, TableReferenceWithAlias).Alias IsNot Nothing Then
            hs.Add(DirectCast(r, TableReferenceWithAlias).Alias.Value)
        ElseIf TypeOf r Is JoinTableReference Then
            CollectNames(DirectCast(r, JoinTableReference).FirstTableReference, hs)
            CollectNames(DirectCast(r, JoinTableReference).SecondTableReference, hs)
        ElseIf TypeOf r Is JoinParenthesisTableReference Then
            CollectNames(DirectCast(r, JoinParenthesisTableReference).Join, hs)
        End If
    End Sub

    Private Class QualifierVisitor
        Inherits TSqlFragmentVisitor
        Public Found As HashSet(Of String)
        Public Overrides Sub ExplicitVisit(ByVal node As ColumnReferenceExpression)
            If node.MultiPartIdentifier IsNot Nothing AndAlso node.MultiPartIdentifier.Identifiers.Count >= 2 Then
                Found.Add(node.MultiPartIdentifier.Identifiers(node.MultiPartIdentifier.Identifiers.Count - 2).Value)
            End If
        End Sub
        Public Overrides Sub ExplicitVisit(ByVal node As ScalarSubquery)
            ' a subquery's own tables do not count
        End Sub
    End Class

    Private Shared Sub CollectQualifiers(ByVal f As TSqlFragment, ByVal hs As HashSet(Of String))
        f.Accept(New QualifierVisitor With {.Found = hs})
    End Sub

    Private Shared Function ItemOf(ByVal e As ScalarExpression, ByVal names As List(Of HashSet(Of String))) As Integer
        Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        CollectQualifiers(e, used)
        For Each u In used
            Dim i = names.FindIndex(Function(h) h.Contains(u))
            If i >= 0 Then Return i
        Next
        If TypeOf e Is ColumnReferenceExpression AndAlso names.Count > 0 Then Return -1
        Return -1
    End Function

    ' ---------------------------------------------------------------- PIVOT → conditional aggregation
    Private Function Pivot(ByVal p As PivotedTableReference) As String
        Dim source = TableRef(p.TableReference)
        Dim pivotCol = p.PivotColumn.MultiPartIdentifier.Identifiers.Last().Value
        Dim valueCols = p.ValueColumns.Select(Function(v) v.MultiPartIdentifier.Identifiers.Last().Value).ToList()
        Dim agg = p.AggregateFunctionIdentifier.Identifiers.Last().Value.ToLowerInvariant()
        Dim srcCols = Sess.SourceColumns(source)
        Dim groupCols = srcCols.Where(Function(c) Not String.Equals(c, pivotCol, StringComparison.OrdinalIgnoreCase) AndAlso
                                          Not valueCols.Any(Function(v) String.Equals(v, c, StringComparison.OrdinalIgnoreCase))).ToList()
        Dim items As New List(Of String)
        For Each g In groupCols
            items.Add(Q(g))
        Next
        For Each ic In p.InColumns
            Dim cond = "CASE WHEN (" & Q(pivotCol) & ")::text = " & Lit(ic.Value) & " THEN " & Q(valueCols(0)) & " END"
            Dim a = If(agg = "count", "count(" & cond & ")::int", agg & "(" & cond & ")")
            items.Add(a & " AS " & Q(ic.Value))
        Next
        Dim sql = "(SELECT " & String.Join(", ", items) & " FROM " & source
        If groupCols.Count > 0 Then sql &= " GROUP BY " & String.Join(", ", groupCols.Select(Function(g) Q(g)))
        Return sql & ") AS " & Q(If(p.Alias Is Nothing, "_pvt", p.Alias.Value))
    End Function

    ' ---------------------------------------------------------------- DML
    Friend Function InsertTarget(ByVal t As TableReference) As String
        If TypeOf t Is NamedTableReference Then Return TableName(DirectCast(t, NamedTableReference).SchemaObject)
        If TypeOf t Is VariableTableReference Then Return Sess.TableVarName(DirectCast(t, VariableTableReference).Variable.Name)
        Throw New SqlServerException(102, "Unsupported INSERT target.")
    End Function

    Friend Function Update(ByVal u As UpdateSpecification) As String
        Dim where = If(u.WhereClause IsNot Nothing, u.WhereClause.SearchCondition, Nothing)
        If u.FromClause Is Nothing Then
            Dim sql = "UPDATE " & TableRef(u.Target) & " SET " & SetList(u)
            If where IsNot Nothing Then sql &= " WHERE " & Pred(where)
            Return sql
        End If
        Dim target = DmlTarget(u.Target, u.FromClause.TableReferences)
        Dim sets = SetList(u)
        Dim fromText As String = Nothing, whereText As String = Nothing
        FromAndWhere(u.FromClause.TableReferences, where, fromText, whereText)
        qualifyCols = Nothing
        If target.Value Is Nothing Then
            ' the target is not in FROM: PostgreSQL's own UPDATE … FROM
            Return "UPDATE " & target.Key & " SET " & sets & " FROM " & fromText & If(whereText Is Nothing, "", " WHERE " & whereText)
        End If
        ' the target row is found again in FROM by its ctid
        Dim w = """__t"".ctid = " & target.Value & ".ctid"
        If whereText IsNot Nothing Then w &= " AND (" & whereText & ")"
        Return "UPDATE " & target.Key & " AS ""__t"" SET " & sets & " FROM " & fromText & " WHERE " & w
    End Function

    Private Function SetList(ByVal u As UpdateSpecification) As String
        Dim sets As New List(Of String)
        For Each sc In u.SetClauses
            ' Set clauses that are not assignments, such as a column's .WRITE call, are skipped
            ' without error. SQL Server carries them out.
            If TypeOf sc Is AssignmentSetClause Then
                Dim a = DirectCast(sc, AssignmentSetClause)
                If a.Column Is Nothing Then Throw New SqlServerException(102, "SET @variable in UPDATE is not supported by this server.")
                Dim v = Expr(a.NewValue)
                Dim col = Q(a.Column.MultiPartIdentifier.Identifiers.Last().Value)
                Dim cur = If(qualifyCols IsNot Nothing, qualifyAlias & "." & col, col)
                ' Only +=, -=, *= and /= are expanded. The other compound forms (%=, &=, |=, ^=)
                ' fall through, so for example col %= 3 becomes col = 3. SQL Server applies the
                ' operator to the current value instead.
                Select Case a.AssignmentKind
                    Case AssignmentKind.AddEquals : v = cur & " + " & v
                    Case AssignmentKind.SubtractEquals : v = cur & " - " & v
                    Case AssignmentKind.MultiplyEquals : v = cur & " * " & v
                    Case AssignmentKind.DivideEquals : v = cur & " / " & v
                End Select
                sets.Add(col & " = " & v)
            End If
        Next
        Return String.Join(", ", sets)
    End Function

    Friend Function Delete(ByVal d As DeleteSpecification) As String
        Dim where = If(d.WhereClause IsNot Nothing, d.WhereClause.SearchCondition, Nothing)
        If d.FromClause Is Nothing Then
            Dim sql = "DELETE FROM " & TableRef(d.Target)
            If where IsNot Nothing Then sql &= " WHERE " & Pred(where)
            Return sql
        End If
        Dim target = DmlTarget(d.Target, d.FromClause.TableReferences)
        Dim fromText As String = Nothing, whereText As String = Nothing
        FromAndWhere(d.FromClause.TableReferences, where, fromText, whereText)
        qualifyCols = Nothing
        If target.Value Is Nothing Then
            Return "DELETE FROM " & target.Key & " USING " & fromText & If(whereText Is Nothing, "", " WHERE " & whereText)
        End If
        Dim w = """__t"".ctid = " & target.Value & ".ctid"
        If whereText IsNot Nothing Then w &= " AND (" & whereText & ")"
        Return "DELETE FROM " & target.Key & " AS ""__t"" USING " & fromText & " WHERE " & w
    End Function

    ''' <summary>UPDATE/DELETE x … FROM: the table x stands for and the name it has in FROM (Nothing
    ''' when x is not in FROM). x is an alias, or a table that FROM names once (aliased or not).
    ''' Unqualified columns of that table are then qualified, as "__t" repeats it.</summary>
    Private Function DmlTarget(ByVal t As TableReference, ByVal refs As IList(Of TableReference)) As KeyValuePair(Of String, String)
        Dim name As String
        If TypeOf t Is VariableTableReference Then
            name = DirectCast(t, VariableTableReference).Variable.Name
        Else
            name = DirectCast(t, NamedTableReference).SchemaObject.BaseIdentifier.Value
        End If
        Dim items As New List(Of KeyValuePair(Of String, String))
        For Each r In refs
            CollectTables(r, items)
        Next
        Dim hit = items.Where(Function(i) String.Equals(i.Value, name, StringComparison.OrdinalIgnoreCase)).ToList()
        If hit.Count = 0 Then
            Dim realName = If(TypeOf t Is VariableTableReference, Sess.TableVarName(name), Q(name))
            hit = items.Where(Function(i) i.Key = realName).ToList()
            If hit.Count <> 1 Then Return New KeyValuePair(Of String, String)(realName, Nothing)
        End If
        qualifyAlias = Q(hit(0).Value)
        qualifyCols = New HashSet(Of String)(Sess.TableColumns(hit(0).Key).Select(Function(c) c.Key), StringComparer.OrdinalIgnoreCase)
        Return New KeyValuePair(Of String, String)(hit(0).Key, qualifyAlias)
    End Function

    ''' <summary>(table, name in the query) of each table in a FROM item.</summary>
    Private Sub CollectTables(ByVal r As TableReference, ByVal items As List(Of KeyValuePair(Of String, String)))
        If TypeOf r Is NamedTableReference Then
            Dim n = DirectCast(r, NamedTableReference)
            items.Add(New KeyValuePair(Of String, String)(TableName(n.SchemaObject), If(n.Alias IsNot Nothing, n.Alias.Value, n.SchemaObject.BaseIdentifier.Value)))
        ElseIf TypeOf r Is VariableTableReference Then
            Dim v = DirectCast(r, VariableTableReference)
            items.Add(New KeyValuePair(Of String, String)(Sess.TableVarName(v.Variable.Name), If(v.Alias IsNot Nothing, v.Alias.Value, v.Variable.Name)))
        ElseIf TypeOf r Is JoinTableReference Then
            CollectTables(DirectCast(r, JoinTableReference).FirstTableReference, items)
            CollectTables(DirectCast(r, JoinTableReference).SecondTableReference, items)
        ElseIf TypeOf r Is JoinParenthesisTableReference Then
            CollectTables(DirectCast(r, JoinParenthesisTableReference).Join, items)
        End If
    End Sub
End Class
