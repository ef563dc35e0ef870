' Stand-in for Microsoft SQL Server: the T-SQL engine of one client connection. It parses T-SQL with
' ScriptDom, interprets control flow and variables itself and runs each data statement, translated,
' on its own PostgreSQL connection.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql
Imports NpgsqlTypes

''' <summary>A T-SQL variable or parameter.</summary>
Friend Class TVar
    Public Name As String
    Public TypeName As String
    Public Length As Integer = -1
    Public Precision As Integer = 18
    Public Scale As Integer
    Public Value As Object = DBNull.Value
    Public TableName As String
End Class

''' <summary>The variables of one batch, procedure call or dynamic SQL text.</summary>
Friend Class Frame
    Public Vars As New Dictionary(Of String, TVar)(StringComparer.OrdinalIgnoreCase)
    Public ProcName As String = ""
    Public ReturnValue As Integer
    Public Id As Integer
    ''' <summary>Table variables, and #temp tables made in a procedure or dynamic SQL: dropped at the end.</summary>
    Public TableVars As New List(Of String)
    ''' <summary>A client batch: its #temp tables live on with the session.</summary>
    Public KeepTemp As Boolean
    Public SavedNoCount As Boolean
    Public SavedDateFirst As Integer
End Class

Public Class TSqlSession
    Implements ISqlSession

    Friend Const NoNamePrefix As String = "__noname_"
    Private Shared ReadOnly ParseCache As New ConcurrentDictionary(Of String, TSqlFragment)
    Private Shared ReadOnly InstallLock As New Object
    Private Shared frameCounter As Integer

    Private ReadOnly conn As NpgsqlConnection
    Private dbName As String = ""
    Friend NoCount As Boolean
    Friend DateFirst As Integer = 7
    Friend TranCount As Integer
    Friend RowCount As Long
    Friend LastIdentity As Object = DBNull.Value
    Friend LastError As SqlServerException
    Private frames As New Stack(Of Frame)
    Private curParams As List(Of NpgsqlParameter)
    Private curParamIndex As Dictionary(Of String, Integer)
    Private ReadOnly tableInfo As New Dictionary(Of String, List(Of KeyValuePair(Of String, Boolean)))(StringComparer.Ordinal)

    Public Sub New(ByVal pgConnectionString As String)
        Dim csb As New NpgsqlConnectionStringBuilder(pgConnectionString) With {.IncludeErrorDetail = True}
        conn = New NpgsqlConnection(csb.ConnectionString)
        conn.Open()
        dbName = conn.Database
        Using cmd As New NpgsqlCommand("SET DateStyle = 'ISO, MDY'; SET client_min_messages = warning; SET lc_messages = 'C'", conn)
            Try
                cmd.ExecuteNonQuery()
            Catch ex As PostgresException
                Using c2 As New NpgsqlCommand("SET DateStyle = 'ISO, MDY'; SET client_min_messages = warning", conn)
                    c2.ExecuteNonQuery()
                End Using
            End Try
        End Using
        InstallSupport()
    End Sub

    Private Sub InstallSupport()
        Dim current As Object = Nothing
        Using cmd As New NpgsqlCommand("SELECT to_regproc('ts_support_version') IS NOT NULL", conn)
            If CBool(cmd.ExecuteScalar()) Then
                cmd.CommandText = "SELECT ts_support_version()"
                current = cmd.ExecuteScalar()
            End If
        End Using
        If CStr(current) = SupportVersion Then Return
        Using cmd As New NpgsqlCommand("SELECT pg_advisory_lock(740315)", conn)
            cmd.ExecuteNonQuery()
        End Using
        Try
            Using cmd As New NpgsqlCommand(SupportSql, conn)
                cmd.ExecuteNonQuery()
            End Using
        Finally
            Using cmd As New NpgsqlCommand("SELECT pg_advisory_unlock(740315)", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Try
    End Sub

    Public Property Database As String Implements ISqlSession.Database
        Get
            Return dbName
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value <> "" Then dbName = value
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            conn.Dispose()
        Catch
        End Try
    End Sub

    ' ================================================================ public entry points
    Public Sub ExecuteBatch(ByVal sql As String, ByVal sink As IResultSink) Implements ISqlSession.ExecuteBatch
        Guard(Sub() RunBatch(sql, sink))
    End Sub

    ''' <summary>Anything that is not already a SQL Server error reaches the client as error 50000.</summary>
    Private Sub Guard(ByVal work As Action)
        Try
            work()
        Catch ex As SqlServerException
            Throw
        Catch ex As PostgresException
            Throw MapError(ex, "")
        Catch ex As ControlSignal
        Catch ex As Exception
            Throw New SqlServerException(50000, ex.Message)
        End Try
    End Sub

    Private Sub RunBatch(ByVal sql As String, ByVal sink As IResultSink)
        Dim script = Parse(sql)
        Dim f = NewFrame("")
        f.KeepTemp = True
        frames.Push(f)
        Try
            For Each b In DirectCast(script, TSqlScript).Batches
                RunList(b.Statements, sink)
            Next
        Catch ex As ControlSignal
        Finally
            EndFrame()
        End Try
    End Sub

    Public Function ExecuteProcedure(ByVal name As String, ByVal params As List(Of SqlParam), ByVal sink As IResultSink) As Integer Implements ISqlSession.ExecuteProcedure
        Dim rc = 0
        Guard(Sub() rc = RunProcedure(name, params, sink))
        Return rc
    End Function

    Private Function RunProcedure(ByVal name As String, ByVal params As List(Of SqlParam), ByVal sink As IResultSink) As Integer
        Dim n = BareName(name)
        Select Case n
            Case "sp_reset_connection"
                If TranCount > 0 Then
                    RawExec("ROLLBACK")
                    TranCount = 0
                End If
                RawExec("DISCARD TEMP")
                NoCount = False
                DateFirst = 7
                Return 0
            Case "sp_executesql"
                If params Is Nothing OrElse params.Count = 0 Then Throw New SqlServerException(102, "Procedure expects parameter '@statement'.")
                Dim rest = params.Skip(1).ToList()
                If rest.Count > 0 AndAlso rest(0).Name Is Nothing OrElse (rest.Count > 0 AndAlso String.Equals(rest(0).Name, "@params", StringComparison.OrdinalIgnoreCase)) Then
                    Dim decl = CStr(If(IsDBNull(rest(0).Value), "", rest(0).Value))
                    ExecuteSqlDeclared(CStr(params(0).Value), decl, rest.Skip(1).ToList(), sink)
                Else
                    RunSql(CStr(params(0).Value), rest, sink)
                End If
                Return 0
        End Select
        Dim args As New List(Of CallArg)
        For Each p In params
            args.Add(New CallArg With {.Name = p.Name, .Value = If(p.Value, DBNull.Value), .IsOutput = p.IsOutput, .Client = p})
        Next
        Dim rc = CallProcedure(n, args, sink)
        For Each a In args
            If a.IsOutput AndAlso a.Client IsNot Nothing Then a.Client.Value = ClientValue(a.OutValue, a.Client.TypeName)
        Next
        Return rc
    End Function

    Public Sub ExecuteSql(ByVal sql As String, ByVal params As List(Of SqlParam), ByVal sink As IResultSink) Implements ISqlSession.ExecuteSql
        Guard(Sub() RunSql(sql, params, sink))
    End Sub

    Private Sub RunSql(ByVal sql As String, ByVal params As List(Of SqlParam), ByVal sink As IResultSink)
        Dim f = NewFrame("")
        For Each p In If(params, New List(Of SqlParam))
            If p.Name Is Nothing Then Continue For
            Dim v = VarFromClient(p)
            f.Vars(v.Name) = v
        Next
        RunText(sql, f, sink)
        For Each p In If(params, New List(Of SqlParam))
            If p.IsOutput AndAlso p.Name IsNot Nothing AndAlso f.Vars.ContainsKey(p.Name) Then p.Value = ClientValue(f.Vars(p.Name).Value, p.TypeName)
        Next
    End Sub

    ''' <summary>sp_executesql with its parameter declarations as text (N'@a int, @b varchar(10) OUTPUT').</summary>
    Private Sub ExecuteSqlDeclared(ByVal sql As String, ByVal decl As String, ByVal values As List(Of SqlParam), ByVal sink As IResultSink)
        Dim f = NewFrame("")
        Dim declared = ParseParamDecl(decl)
        For i = 0 To declared.Count - 1
            f.Vars(declared(i).Name) = declared(i)
        Next
        For i = 0 To values.Count - 1
            Dim target As TVar = Nothing
            If values(i).Name IsNot Nothing Then f.Vars.TryGetValue(values(i).Name, target)
            If target Is Nothing AndAlso i < declared.Count Then target = declared(i)
            If target IsNot Nothing Then target.Value = Coerce(values(i).Value, target)
        Next
        RunText(sql, f, sink)
        For i = 0 To values.Count - 1
            If Not values(i).IsOutput Then Continue For
            Dim target As TVar = Nothing
            If values(i).Name IsNot Nothing Then f.Vars.TryGetValue(values(i).Name, target)
            If target Is Nothing AndAlso i < declared.Count Then target = declared(i)
            If target IsNot Nothing Then values(i).Value = ClientValue(target.Value, values(i).TypeName)
        Next
    End Sub

    Friend Function ParseParamDecl(ByVal decl As String) As List(Of TVar)
        Dim list As New List(Of TVar)
        If decl Is Nothing OrElse decl.Trim() = "" Then Return list
        Dim frag = Parse("CREATE PROCEDURE ts_decl " & decl & " AS RETURN")
        Dim cp = DirectCast(DirectCast(frag, TSqlScript).Batches(0).Statements(0), ProcedureStatementBody)
        For Each p In cp.Parameters
            list.Add(NewVar(p.VariableName.Value, p.DataType))
        Next
        Return list
    End Function

    ''' <summary>Runs T-SQL text in the given frame (dynamic SQL, sp_executesql).</summary>
    Friend Sub RunText(ByVal sql As String, ByVal f As Frame, ByVal sink As IResultSink)
        Dim script = Parse(sql)
        frames.Push(f)
        Try
            For Each b In DirectCast(script, TSqlScript).Batches
                RunList(b.Statements, sink)
            Next
        Catch ex As ControlSignal
        Finally
            EndFrame()
        End Try
    End Sub

    ' ================================================================ parsing
    Friend Function Parse(ByVal sql As String) As TSqlFragment
        Dim cached As TSqlFragment = Nothing
        If ParseCache.TryGetValue(sql, cached) Then Return cached
        Dim errs As IList(Of ParseError) = Nothing
        Dim frag = New TSql160Parser(False).Parse(New IO.StringReader(sql), errs)
        If errs.Count > 0 Then
            Dim errs80 As IList(Of ParseError) = Nothing
            Dim frag80 = New TSql80Parser(False).Parse(New IO.StringReader(sql), errs80)
            If errs80.Count = 0 Then
                frag = frag80
            Else
                Dim e = errs(0)
                ' Every parse error is reported as error 102 here, while SQL Server gives some
                ' syntax errors other numbers, such as 156 for a misplaced keyword.
                Throw New SqlServerException(102, e.Message) With {.LineNumber = e.Line}
            End If
        End If
        If ParseCache.Count > 5000 Then ParseCache.Clear()
        ParseCache(sql) = frag
        Return frag
    End Function

    Friend Shared Function FragmentText(ByVal f As TSqlFragment) As String
        Dim sb As New StringBuilder
        For i = f.FirstTokenIndex To f.LastTokenIndex
            sb.Append(f.ScriptTokenStream(i).Text)
        Next
        Return sb.ToString()
    End Function

    Friend Shared Function BareName(ByVal name As String) As String
        Dim n = name.Trim()
        Dim parts = n.Split("."c)
        n = parts(parts.Length - 1).Trim()
        If n.StartsWith("[") AndAlso n.EndsWith("]") Then n = n.Substring(1, n.Length - 2)
        Return n.ToLowerInvariant()
    End Function

    ' ================================================================ frames and variables
    Private Function NewFrame(ByVal procName As String) As Frame
        Return New Frame With {.ProcName = procName, .Id = Threading.Interlocked.Increment(frameCounter),
                               .SavedNoCount = NoCount, .SavedDateFirst = DateFirst}
    End Function

    Private Sub EndFrame()
        Dim f = frames.Pop()
        If Not f.KeepTemp Then
            ' SET options made inside a procedure or dynamic SQL end with it
            NoCount = f.SavedNoCount
            DateFirst = f.SavedDateFirst
        End If
        For Each t In f.TableVars
            Try
                RawExec("DROP TABLE IF EXISTS " & t)
            Catch
            End Try
        Next
    End Sub

    Friend ReadOnly Property CurFrame As Frame
        Get
            Return frames.Peek()
        End Get
    End Property

    Friend Function GetVar(ByVal name As String) As TVar
        Dim v As TVar = Nothing
        If frames.Count > 0 AndAlso CurFrame.Vars.TryGetValue(name, v) Then Return v
        Throw New SqlServerException(137, "Must declare the scalar variable """ & name & """.")
    End Function

    Friend Shared Function TypeNameOf(ByVal t As DataTypeReference) As String
        If TypeOf t Is SqlDataTypeReference Then
            Dim o = DirectCast(t, SqlDataTypeReference).SqlDataTypeOption
            Return o.ToString().ToLowerInvariant()
        End If
        If TypeOf t Is XmlDataTypeReference Then Return "xml"
        If t.Name IsNot Nothing Then Return t.Name.BaseIdentifier.Value.ToLowerInvariant()
        Return "sql_variant"
    End Function

    Friend Shared Function NewVar(ByVal name As String, ByVal t As DataTypeReference) As TVar
        Dim v As New TVar With {.Name = name, .TypeName = TypeNameOf(t)}
        If v.TypeName = "integer" Then v.TypeName = "int"
        If v.TypeName = "sysname" Then v.TypeName = "nvarchar" : v.Length = 128
        If TypeOf t Is ParameterizedDataTypeReference Then
            Dim ps = DirectCast(t, ParameterizedDataTypeReference).Parameters
            If ps.Count > 0 Then
                If TypeOf ps(0) Is MaxLiteral Then
                    v.Length = -1
                Else
                    v.Length = CInt(ps(0).Value)
                    v.Precision = v.Length
                End If
                If ps.Count > 1 Then v.Scale = CInt(ps(1).Value)
            ElseIf v.TypeName.Contains("char") Then
                v.Length = 1
            End If
        End If
        If v.TypeName = "money" Then v.Precision = 19 : v.Scale = 4
        If v.TypeName = "smallmoney" Then v.Precision = 10 : v.Scale = 4
        Return v
    End Function

    Private Function VarFromClient(ByVal p As SqlParam) As TVar
        Dim v As New TVar With {.Name = p.Name, .TypeName = If(p.TypeName, "nvarchar").ToLowerInvariant(), .Length = -1,
                                .Precision = p.Precision, .Scale = p.Scale}
        v.Value = Coerce(If(p.Value, DBNull.Value), v)
        Return v
    End Function

    Friend Shared Function IsStringType(ByVal t As String) As Boolean
        Select Case t
            Case "char", "nchar", "varchar", "nvarchar", "text", "ntext", "xml", "sysname"
                Return True
        End Select
        Return False
    End Function

    Friend Function VarIsString(ByVal name As String) As Boolean
        Dim v As TVar = Nothing
        If frames.Count > 0 AndAlso CurFrame.Vars.TryGetValue(name, v) Then Return IsStringType(v.TypeName)
        Return False
    End Function

    Friend Function VarTypeName(ByVal name As String) As String
        Dim v As TVar = Nothing
        If frames.Count > 0 AndAlso CurFrame.Vars.TryGetValue(name, v) Then Return v.TypeName
        Return Nothing
    End Function

    ''' <summary>A variable used in a statement: a $n parameter with its current value (one per use,
    ''' so each use takes its type from its own context).</summary>
    Friend Function VarParam(ByVal name As String) As String
        Dim v = GetVar(name)
        If v.TypeName = "table" Then Return v.TableName
        curParams.Add(ToPgParam(v.Value, v.TypeName))
        Return "$" & curParams.Count
    End Function

    Friend Shared Function ToPgParam(ByVal value As Object, ByVal typeName As String) As NpgsqlParameter
        Dim p As New NpgsqlParameter()
        Dim t As NpgsqlDbType
        Select Case typeName
            Case "int" : t = NpgsqlDbType.Integer
            Case "bigint" : t = NpgsqlDbType.Bigint
            Case "smallint", "tinyint", "bit" : t = NpgsqlDbType.Smallint
            Case "decimal", "numeric", "money", "smallmoney" : t = NpgsqlDbType.Numeric
            Case "float" : t = NpgsqlDbType.Double
            Case "real" : t = NpgsqlDbType.Real
            Case "datetime", "smalldatetime", "date", "datetime2" : t = NpgsqlDbType.Timestamp
            Case "uniqueidentifier" : t = NpgsqlDbType.Uuid
            Case "varbinary", "binary", "image" : t = NpgsqlDbType.Bytea
            Case Else : t = NpgsqlDbType.Unknown
        End Select
        p.NpgsqlDbType = t
        If value Is Nothing OrElse IsDBNull(value) Then
            p.Value = DBNull.Value
        ElseIf t = NpgsqlDbType.Unknown Then
            p.Value = ToText(value)
        ElseIf t = NpgsqlDbType.Timestamp Then
            p.Value = DateTime.SpecifyKind(CDate(value), DateTimeKind.Unspecified)
        ElseIf t = NpgsqlDbType.Smallint Then
            p.Value = CShort(If(TypeOf value Is Boolean, If(CBool(value), 1, 0), value))
        Else
            p.Value = value
        End If
        Return p
    End Function

    Friend Shared Function ToText(ByVal v As Object) As String
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function

    Friend Function GlobalVar(ByVal name As String) As String
        Select Case name.ToUpperInvariant()
            Case "@@ROWCOUNT" : Return RowCount.ToString(CultureInfo.InvariantCulture) & "::int"
            Case "@@IDENTITY"
                If IsDBNull(LastIdentity) Then Return "NULL::numeric"
                Return ToText(LastIdentity) & "::numeric"
            ' @@ERROR is always 0 in this stub. In SQL Server it holds the number of the error
            ' raised by the statement just before it, and is 0 only when that statement succeeded.
            Case "@@ERROR" : Return "0"
            Case "@@TRANCOUNT" : Return TranCount.ToString()
            Case "@@SPID" : Return "pg_backend_pid()"
            ' @@VERSION is a fixed text here, whereas SQL Server returns its own product version,
            ' build and operating-system details.
            Case "@@VERSION" : Return "'Microsoft SQL Server (stand-in on PostgreSQL)'"
            ' @@SERVERNAME is a fixed address here, whereas SQL Server returns the name of the
            ' server instance.
            Case "@@SERVERNAME" : Return "'127.0.0.1'"
            Case "@@DATEFIRST" : Return DateFirst.ToString()
            Case "@@FETCH_STATUS" : Return FetchStatus.ToString()
        End Select
        Throw New SqlServerException(137, "Must declare the scalar variable """ & name & """.")
    End Function

    Friend Function TableVarName(ByVal name As String) As String
        Dim v = GetVar(name)
        If v.TypeName <> "table" Then Throw New SqlServerException(1087, "Must declare the table variable """ & name & """.")
        Return v.TableName
    End Function

    ' ================================================================ value conversion
    ''' <summary>Converts a value to a variable's declared type, as T-SQL assignment does.</summary>
    Friend Shared Function Coerce(ByVal value As Object, ByVal v As TVar) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        Try
            Select Case v.TypeName
                ' An int, bigint or smallint value out of range makes CInt, CLng or CShort throw,
                ' which the catch below turns into error 245. SQL Server raises arithmetic
                ' overflow error 8115 instead, for example when 3000000000 is assigned to an int.
                Case "int" : Return CInt(ToNumber(value, True))
                Case "bigint" : Return CLng(ToNumber(value, True))
                ' tinyint is kept as a 16-bit value, so -5 or 300 are accepted here. SQL Server
                ' allows tinyint only 0 to 255 and raises an overflow error outside that range.
                Case "smallint", "tinyint" : Return CShort(ToNumber(value, True))
                Case "bit"
                    If TypeOf value Is String Then
                        Dim s = CStr(value).Trim()
                        If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return CShort(1)
                        If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return CShort(0)
                    End If
                    If TypeOf value Is Boolean Then Return CShort(If(CBool(value), 1, 0))
                    Return CShort(If(ToNumber(value, False) <> 0, 1, 0))
                Case "decimal", "numeric", "money", "smallmoney"
                    Dim d = ToNumber(value, False)
                    ' Only the scale is applied. A value with more integer digits than the
                    ' declared precision is kept here, while SQL Server raises arithmetic overflow
                    ' error 8115. Rounding half away from zero matches SQL Server: 2.345 into
                    ' decimal(5,2) gives 2.35.
                    Return Math.Round(d, Math.Min(v.Scale, 28), MidpointRounding.AwayFromZero)
                Case "float" : Return CDbl(If(TypeOf value Is String, ToNumber(value, False), value))
                Case "real" : Return CSng(If(TypeOf value Is String, ToNumber(value, False), value))
                Case "datetime", "smalldatetime", "date", "datetime2"
                    ' A DateTime is returned unchanged for every date type. A date variable
                    ' therefore keeps its time of day and a smalldatetime keeps its seconds,
                    ' whereas SQL Server drops the time for date and rounds smalldatetime to the
                    ' minute.
                    If TypeOf value Is DateTime Then Return value
                    If TypeOf value Is String Then Return ParseDate(CStr(value))
                    ' A number counts days from 1900-01-01 for all four types, so 1.5 gives
                    ' 1900-01-02 12:00. SQL Server does this for datetime and smalldatetime, but
                    ' rejects an explicit conversion from int to date or datetime2.
                    Return New DateTime(1900, 1, 1).AddDays(CDbl(value))
                Case "uniqueidentifier"
                    If TypeOf value Is Guid Then Return value
                    Return Guid.Parse(CStr(value))
                Case "varbinary", "binary", "image"
                    If TypeOf value Is Byte() Then Return value
                    ' Text becomes UTF-8 bytes here. SQL Server converts nvarchar to its UTF-16
                    ' bytes and varchar to bytes of its code page, so N'A' gives 0x41 here but
                    ' 0x4100 in SQL Server.
                    Return Encoding.UTF8.GetBytes(ToText(value))
                Case "table" : Return value
            End Select
            Dim s2 = If(TypeOf value Is String, CStr(value), ToText(value))
            If TypeOf value Is DateTime Then s2 = CDate(value).ToString("MMM d yyyy h:mmtt", CultureInfo.InvariantCulture)
            If v.Length > 0 AndAlso s2.Length > v.Length Then s2 = s2.Substring(0, v.Length)
            Return s2
        Catch ex As SqlServerException
            Throw
        Catch ex As Exception
            Throw New SqlServerException(245, "Conversion failed when converting the value '" & ToText(value) & "' to data type " & v.TypeName & ".")
        End Try
    End Function

    Private Shared Function ToNumber(ByVal value As Object, ByVal integral As Boolean) As Decimal
        Dim d As Decimal
        If TypeOf value Is String Then
            Dim s = CStr(value).Trim()
            ' An empty or blank string counts as 0 here for every numeric and bit target. SQL
            ' Server does the same for int but rejects it for decimal with error 8114.
            If s = "" Then Return 0
            If Not Decimal.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
                ' This message names int for every target, even bigint, decimal or bit, and
                ' NumberStyles.Float lets exponent forms such as '1e3' through. SQL Server names
                ' the real target type, uses error 8114 for decimal targets and rejects '1e3' as
                ' an int.
                Throw New SqlServerException(245, "Conversion failed when converting the varchar value '" & CStr(value) & "' to data type int.")
            End If
            If integral AndAlso s.Contains(".") Then
                Throw New SqlServerException(245, "Conversion failed when converting the varchar value '" & CStr(value) & "' to data type int.")
            End If
        ElseIf TypeOf value Is Boolean Then
            d = If(CBool(value), 1D, 0D)
        ElseIf TypeOf value Is DateTime Then
            d = CDec((CDate(value) - New DateTime(1900, 1, 1)).TotalDays)
        Else
            d = System.Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        End If
        If integral Then d = Decimal.Truncate(d)
        Return d
    End Function

    Friend Shared Function ParseDate(ByVal s As String) As DateTime
        Dim d As DateTime
        Dim t = s.Trim()
        If t = "" Then Return New DateTime(1900, 1, 1)
        Dim fmts = {"yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.fff"}
        If DateTime.TryParseExact(t, fmts, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        If DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Throw New SqlServerException(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    ''' <summary>A value as the client expects it for its declared parameter type.</summary>
    Private Shared Function ClientValue(ByVal value As Object, ByVal typeName As String) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        Dim t = If(typeName, "").ToLowerInvariant()
        Try
            Select Case t
                Case "int" : Return System.Convert.ToInt32(value)
                Case "bigint" : Return System.Convert.ToInt64(value)
                Case "smallint" : Return System.Convert.ToInt16(value)
                Case "tinyint" : Return System.Convert.ToByte(value)
                Case "bit" : Return System.Convert.ToInt32(value) <> 0
                Case "decimal", "numeric", "money", "smallmoney" : Return System.Convert.ToDecimal(value)
                Case "float" : Return System.Convert.ToDouble(value)
                Case "real" : Return System.Convert.ToSingle(value)
                Case "datetime", "smalldatetime", "date", "datetime2"
                    If TypeOf value Is DateTime Then Return value
                    Return ParseDate(ToText(value))
                Case "char", "nchar", "varchar", "nvarchar", "text", "ntext"
                    If TypeOf value Is String Then Return value
                    Return ToText(value)
            End Select
        Catch ex As Exception
        End Try
        Return value
    End Function

    ' ================================================================ running SQL on PostgreSQL
    Friend Sub RawExec(ByVal sql As String)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Starts translating one statement: a fresh parameter list.</summary>
    Friend Function BeginStatement() As Translator
        curParams = New List(Of NpgsqlParameter)
        curParamIndex = New Dictionary(Of String, Integer)
        Return New Translator(Me)
    End Function

    Private Function MakeCommand(ByVal sql As String, ByVal ps As List(Of NpgsqlParameter)) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, conn)
        cmd.CommandTimeout = 0
        If ps IsNot Nothing Then
            For Each p In ps
                cmd.Parameters.Add(p)
            Next
        End If
        Return cmd
    End Function

    ''' <summary>Runs one translated statement with the current parameters; inside a transaction a
    ''' failing statement is rolled back to a savepoint so the session stays usable.</summary>
    Friend Function Run(Of T)(ByVal sql As String, ByVal work As Func(Of NpgsqlCommand, T)) As T
        Dim ps = curParams
        curParams = New List(Of NpgsqlParameter)
        curParamIndex = New Dictionary(Of String, Integer)
        Dim inTran = TranCount > 0
        If inTran Then RawExec("SAVEPOINT ts_stmt")
        Try
            Dim r As T
            Using cmd = MakeCommand(sql, ps)
                r = work(cmd)
            End Using
            If inTran Then RawExec("RELEASE SAVEPOINT ts_stmt")
            Return r
        Catch ex As PostgresException
            If inTran Then
                RawExec("ROLLBACK TO SAVEPOINT ts_stmt")
                RawExec("RELEASE SAVEPOINT ts_stmt")
            End If
            Throw MapError(ex, sql)
        End Try
    End Function

    Friend Function RunNonQuery(ByVal sql As String) As Integer
        Return Run(sql, Function(cmd) cmd.ExecuteNonQuery())
    End Function

    Friend Function RunQuery(ByVal sql As String) As SqlResultSet
        Return Run(sql, Function(cmd)
                            Using r = cmd.ExecuteReader()
                                Return ReadResult(r)
                            End Using
                        End Function)
    End Function

    ''' <summary>Evaluates a scalar SQL expression (SET, IF, WHILE, defaults).</summary>
    Friend Function RunScalar(ByVal sqlExpr As String) As Object
        Dim rs = RunQuery("SELECT " & sqlExpr)
        If rs.Rows.Count = 0 Then Return DBNull.Value
        Return rs.Rows(0)(0)
    End Function

    Private Shared Function ReadResult(ByVal r As NpgsqlDataReader) As SqlResultSet
        Dim rs As New SqlResultSet
        Dim schema = r.GetColumnSchema()
        Dim kinds As New List(Of String)
        For i = 0 To r.FieldCount - 1
            Dim c As New SqlColumn With {.Name = r.GetName(i)}
            If c.Name.StartsWith(NoNamePrefix) OrElse c.Name = "?column?" Then c.Name = ""
            Dim pgName = r.GetDataTypeName(i)
            Dim sc = schema(i)
            Dim internal = If(sc.PostgresType IsNot Nothing, sc.PostgresType.InternalName, pgName)
            kinds.Add(internal)
            Select Case internal
                Case "int4" : c.TypeName = "int"
                Case "int8" : c.TypeName = "bigint"
                Case "int2" : c.TypeName = "smallint"
                Case "numeric"
                    c.TypeName = "decimal"
                    c.Precision = CByte(If(sc.NumericPrecision.HasValue AndAlso sc.NumericPrecision.Value > 0, Math.Min(38, sc.NumericPrecision.Value), 38))
                    c.Scale = CByte(If(sc.NumericScale.HasValue AndAlso sc.NumericPrecision.HasValue AndAlso sc.NumericPrecision.Value > 0, sc.NumericScale.Value, 255))
                Case "float8" : c.TypeName = "float"
                Case "float4" : c.TypeName = "real"
                Case "bool" : c.TypeName = "bit"
                Case "bpchar"
                    c.TypeName = "nchar"
                    c.MaxLength = If(sc.ColumnSize.HasValue AndAlso sc.ColumnSize.Value > 0, sc.ColumnSize.Value, 1)
                Case "varchar", "text", "name", "unknown"
                    c.TypeName = "nvarchar"
                    c.MaxLength = If(sc.ColumnSize.HasValue AndAlso sc.ColumnSize.Value > 0 AndAlso sc.ColumnSize.Value <= 4000, sc.ColumnSize.Value, 4000)
                Case "timestamp", "date", "timestamptz" : c.TypeName = "datetime"
                Case "uuid" : c.TypeName = "uniqueidentifier"
                Case "bytea" : c.TypeName = "varbinary" : c.MaxLength = 8000
                Case Else : c.TypeName = "nvarchar"
            End Select
            rs.Columns.Add(c)
        Next
        While r.Read()
            Dim row(r.FieldCount - 1) As Object
            For i = 0 To r.FieldCount - 1
                If r.IsDBNull(i) Then
                    row(i) = DBNull.Value
                    Continue For
                End If
                Select Case kinds(i)
                    Case "timestamptz" : row(i) = r.GetDateTime(i).ToLocalTime()
                    Case "date", "timestamp" : row(i) = r.GetDateTime(i)
                    Case "int4", "int8", "int2", "numeric", "float8", "float4", "bool", "uuid", "bytea", "bpchar", "varchar", "text"
                        row(i) = r.GetValue(i)
                    Case Else
                        row(i) = r.GetValue(i).ToString()
                End Select
            Next
            rs.Rows.Add(row)
        End While
        ' computed numerics: a scale that fits the values; long strings: max
        For i = 0 To rs.Columns.Count - 1
            Dim c = rs.Columns(i)
            If c.TypeName = "decimal" AndAlso c.Scale = 255 Then
                Dim sc = 0
                For Each row In rs.Rows
                    If TypeOf row(i) Is Decimal Then sc = Math.Max(sc, (Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF)
                Next
                ' A numeric column with no reported precision takes its scale from the largest
                ' scale among the returned values, capped at 18, with precision 38. Values 1.5 and
                ' 2.125 give decimal(38,3), so the reported type can change from one result to the
                ' next. SQL Server fixes a computed column's precision and scale from the
                ' expression's types alone.
                c.Scale = CByte(Math.Min(sc, 18))
                c.Precision = 38
            ElseIf c.TypeName = "nvarchar" Then
                For Each row In rs.Rows
                    If TypeOf row(i) Is String AndAlso CStr(row(i)).Length > c.MaxLength Then c.MaxLength = -1 : Exit For
                Next
            End If
        Next
        Return rs
    End Function

    ''' <summary>Column names of a FROM item (PIVOT source).</summary>
    Friend Function SourceColumns(ByVal fromItem As String) As List(Of String)
        Dim ps = curParams
        Using cmd = MakeCommand("SELECT * FROM " & fromItem & " LIMIT 0", ps.Select(Function(p) p.Clone()).ToList())
            Using r = cmd.ExecuteReader()
                Dim list As New List(Of String)
                For i = 0 To r.FieldCount - 1
                    list.Add(r.GetName(i))
                Next
                Return list
            End Using
        End Using
    End Function

    ''' <summary>Columns of a table in order, with whether each is an identity column.</summary>
    Friend Function TableColumns(ByVal quotedName As String) As List(Of KeyValuePair(Of String, Boolean))
        Dim list As List(Of KeyValuePair(Of String, Boolean)) = Nothing
        If tableInfo.TryGetValue(quotedName, list) Then Return list
        list = New List(Of KeyValuePair(Of String, Boolean))
        Using cmd As New NpgsqlCommand("SELECT attname::text, attidentity <> '' FROM pg_attribute WHERE attrelid = to_regclass(@n) AND attnum > 0 AND NOT attisdropped ORDER BY attnum", conn)
            cmd.Parameters.AddWithValue("n", quotedName)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    list.Add(New KeyValuePair(Of String, Boolean)(r.GetString(0), r.GetBoolean(1)))
                End While
            End Using
        End Using
        If list.Count > 0 Then tableInfo(quotedName) = list
        Return list
    End Function

    Friend Sub SchemaChanged()
        tableInfo.Clear()
    End Sub

    ' ================================================================ errors
    Friend Function MapError(ByVal ex As PostgresException, ByVal sql As String) As SqlServerException
        Dim num = 50000
        Dim msg = ex.MessageText
        Dim tbl = If(ex.TableName, "")
        Select Case ex.SqlState
            Case "23505"
                ' Every unique violation becomes 2627 here. SQL Server uses 2627 only for PRIMARY
                ' KEY and UNIQUE constraints and raises 2601 for a unique index that is not a
                ' constraint.
                num = 2627
                Dim kind = If(If(ex.ConstraintName, "").EndsWith("_pkey") OrElse If(ex.ConstraintName, "").StartsWith("pk", StringComparison.OrdinalIgnoreCase), "PRIMARY KEY", "UNIQUE KEY")
                Dim dup = ""
                Dim m = System.Text.RegularExpressions.Regex.Match(If(ex.Detail, ""), "\)=\((.*)\) already exists")
                If m.Success Then dup = " The duplicate key value is (" & m.Groups(1).Value & ")."
                msg = "Violation of " & kind & " constraint '" & ex.ConstraintName & "'. Cannot insert duplicate key in object 'dbo." & tbl & "'." & dup
            Case "23502"
                num = 515
                msg = "Cannot insert the value NULL into column '" & ex.ColumnName & "', table '" & dbName & ".dbo." & tbl & "'; column does not allow nulls. " &
                      If(sql.TrimStart().StartsWith("UPDATE", StringComparison.OrdinalIgnoreCase), "UPDATE", "INSERT") & " fails."
            Case "23503"
                num = 547
                Dim verb = StatementVerb(sql)
                If verb = "DELETE" OrElse (verb = "UPDATE" AndAlso If(ex.MessageText, "").Contains("still referenced")) Then
                    msg = "The " & verb & " statement conflicted with the REFERENCE constraint """ & ex.ConstraintName & """. The conflict occurred in database """ & dbName & """, table ""dbo." & tbl & """."
                Else
                    msg = "The " & verb & " statement conflicted with the FOREIGN KEY constraint """ & ex.ConstraintName & """. The conflict occurred in database """ & dbName & """, table ""dbo." & tbl & """."
                End If
            Case "23514"
                num = 547
                msg = "The " & StatementVerb(sql) & " statement conflicted with the CHECK constraint """ & ex.ConstraintName & """. The conflict occurred in database """ & dbName & """, table ""dbo." & tbl & """."
            Case "22P02"
                num = 245
                Dim m = System.Text.RegularExpressions.Regex.Match(ex.MessageText, "invalid input syntax for type (\w+( \w+)*): ""(.*)""")
                If m.Success Then
                    Dim t = m.Groups(1).Value
                    t = If(t = "integer" OrElse t = "bigint", "int", If(t = "smallint", t, If(t = "numeric", "numeric", If(t = "double precision", "float", t))))
                    If t = "numeric" Then num = 8114
                    msg = If(num = 8114, "Error converting data type varchar to numeric.",
                             "Conversion failed when converting the varchar value '" & m.Groups(3).Value & "' to data type " & t & ".")
                Else
                    msg = "Conversion failed: " & ex.MessageText
                End If
            Case "22007", "22008"
                num = 241
                msg = "Conversion failed when converting date and/or time from character string."
            Case "22012"
                num = 8134
                msg = "Divide by zero error encountered."
            Case "22001"
                num = 8152
                msg = "String or binary data would be truncated."
            Case "22003"
                num = 8115
                msg = "Arithmetic overflow error converting expression to data type numeric."
            Case "42P01"
                num = 208
                msg = "Invalid object name '" & ExtractQuoted(ex.MessageText) & "'."
            Case "42703"
                num = 207
                msg = "Invalid column name '" & ExtractQuoted(ex.MessageText) & "'."
            Case "42883"
                num = If(ex.MessageText.StartsWith("function"), 195, 402)
                msg = ex.MessageText
            Case "42601"
                num = 102
                msg = "Incorrect syntax: " & ex.MessageText
            Case "42P07"
                num = 2714
                msg = "There is already an object named '" & ExtractQuoted(ex.MessageText) & "' in the database."
            Case "42701"
                num = 2705
            Case "21000"
                num = 512
                msg = "Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression."
            Case "40P01"
                num = 1205
                msg = "Transaction was deadlocked on lock resources with another process and has been chosen as the deadlock victim. Rerun the transaction."
            Case "3D000"
                num = 911
                msg = "Database '" & ExtractQuoted(ex.MessageText) & "' does not exist. Make sure that the name is entered correctly."
            Case "42P04"
                num = 1801
                msg = "Database '" & ExtractQuoted(ex.MessageText) & "' already exists. Choose a different database name."
        End Select
        Dim e As New SqlServerException(num, msg)
        If frames.Count > 0 Then e.ProcName = CurFrame.ProcName
        Return e
    End Function

    Private Shared Function StatementVerb(ByVal sql As String) As String
        Dim s = sql.TrimStart().ToUpperInvariant()
        If s.StartsWith("DELETE") Then Return "DELETE"
        If s.StartsWith("UPDATE") Then Return "UPDATE"
        Return "INSERT"
    End Function

    Private Shared Function ExtractQuoted(ByVal m As String) As String
        Dim a = m.IndexOf(""""c)
        If a < 0 Then Return m
        Dim b = m.IndexOf(""""c, a + 1)
        If b < 0 Then Return m
        Return m.Substring(a + 1, b - a - 1)
    End Function
End Class
