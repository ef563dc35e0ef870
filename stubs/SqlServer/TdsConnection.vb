' Part of the stand-in for Microsoft SQL Server: one client connection speaking TDS 7.4 (pre-login
' without encryption, login, SQL batches, RPC calls, attention), handing the work to an ISqlSession.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Npgsql

Public Class TdsConnection
    Implements IResultSink

    Private Shared ReadOnly ProcIds As String() = (",sp_cursor,sp_cursoropen,sp_cursorprepare,sp_cursorexecute,sp_cursorprepexec," &
        "sp_cursorunprepare,sp_cursorfetch,sp_cursoroption,sp_cursorclose,sp_executesql,sp_prepare,sp_execute,sp_prepexec," &
        "sp_prepexecrpc,sp_unprepare").Split(","c)
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly pgBase As String
    Private ReadOnly spid As Integer
    Private session As ISqlSession
    Private packetSize As Integer = 4096
    Private packetId As Byte
    Private ReadOnly reply As New MemoryStream
    Private ReadOnly w As New BinaryWriter(reply)
    ''' <summary>True while an RPC runs: statements end with DONEINPROC instead of DONE.</summary>
    Private inProc As Boolean

    Public Sub New(ByVal client As TcpClient, ByVal pgBase As String, ByVal spid As Integer)
        Me.client = client
        Me.stream = client.GetStream()
        Me.pgBase = pgBase
        Me.spid = spid
    End Sub

    ''' <summary>Serves the client until it disconnects; then disposes the session.</summary>
    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(msg) Then Send() : Exit Do
                    Case 1 : Batch(msg)
                    Case 3 : Rpc(msg)
                    ' Requests are served one at a time, so an attention is read only after the
                    ' request it targets has already run to its end. It stops nothing and is only
                    ' acknowledged with a DONE carrying the attention bit, whereas SQL Server
                    ' interrupts the running request.
                    Case 6 : Done(&HFD, &H20, 0, 0)
                    Case Else
                        Fail(New NotSupportedException("TDS packet type " & type & " is not supported"))
                        Done(&HFD, 2, 0, 0)
                End Select
                Send()
            Loop
        Catch ex As Exception
            If Not TypeOf ex Is IOException Then Console.Error.WriteLine(ex.ToString())
        End Try
        Try
            If session IsNot Nothing Then session.Dispose()
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        End Try
        client.Close()
    End Sub

    ''' <summary>Reads one request message, which may span several packets.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim msg As New MemoryStream
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header, 0, 8)
            type = header(0)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            stream.ReadExactly(body, 0, body.Length)
            msg.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) <> 0
        Return msg.ToArray()
    End Function

    ''' <summary>Sends the reply built so far as tabular-result packets of the negotiated size.</summary>
    Private Sub Send()
        If reply.Length = 0 Then Return
        Dim data = reply.ToArray()
        reply.SetLength(0)
        Dim pos = 0
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos)
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(pos + n = data.Length, 1, 0)
            packet(2) = (n + 8) >> 8
            packet(3) = (n + 8) And &HFF
            packet(4) = (spid >> 8) And &HFF
            packet(5) = spid And &HFF
            packet(6) = packetId
            packetId = CByte((packetId + 1) And &HFF)
            Buffer.BlockCopy(data, pos, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            pos += n
        Loop While pos < data.Length
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS off
        Dim options As Byte()() = {New Byte() {11, 0, 12, 56, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.Write(CByte(i))
            w.Write(New Byte() {CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)})
            offset += options(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each o In options
            w.Write(o)
        Next
    End Sub

    ''' <summary>LOGIN7: any user and password; the session works on the login's database.</summary>
    Private Function Login(ByVal msg As Byte()) As Boolean
        Dim text = Function(at As Integer) Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, at), BitConverter.ToUInt16(msg, at + 2) * 2)
        Dim database = text(68)
        Dim size = BitConverter.ToInt32(msg, 8)
        Try
            Dim pg As New NpgsqlConnectionStringBuilder(pgBase)
            ' SQL Server's master has no counterpart here. An empty name or master opens the
            ' PostgreSQL database postgres, and any other name is lowercased, so database names
            ' that differ only in case reach the same PostgreSQL database.
            pg.Database = If(database = "" OrElse database.Equals("master", StringComparison.OrdinalIgnoreCase), "postgres", database.ToLowerInvariant())
            session = New TSqlSession(pg.ConnectionString)
            session.Database = database
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Fail(If(TryCast(ex, SqlServerException), New SqlServerException(4060, "Cannot open database """ & database & """ requested by the login. The login failed.", 11)))
            Done(&HFD, 2, 0, 0)
            Return False
        End Try
        If size < 512 OrElse size > 32767 Then size = 4096
        EnvChange(1, If(database = "", "master", database), "master")
        Token(&HE3, Bytes(Sub(b)
                              b.Write(CByte(7)) : b.Write(CByte(5)) : b.Write(TdsType.Collation) : b.Write(CByte(0))
                          End Sub))
        EnvChange(2, "us_english", "")
        Token(&HAD, Bytes(Sub(b)
                              b.Write(CByte(1)) : b.Write(New Byte() {&H74, 0, 0, 4})
                              BVarChar(b, "SQL Server stand-in") : b.Write(New Byte() {11, 0, 12, 56})
                          End Sub))
        EnvChange(4, size.ToString(), "4096")
        Done(&HFD, 0, 0, 0)
        Send()
        packetSize = size
        Return True
    End Function

    Private Sub Batch(ByVal msg As Byte())
        Dim skip = BitConverter.ToInt32(msg, 0)
        inProc = False
        Dim status = 0
        Try
            session.ExecuteBatch(Encoding.Unicode.GetString(msg, skip, msg.Length - skip), Me)
        Catch ex As Exception
            Fail(ex)
            status = 2
        End Try
        Done(&HFD, status, 0, 0)
    End Sub

    ''' <summary>One or more RPC requests: a procedure by name or ProcID, each with its parameters.</summary>
    Private Sub Rpc(ByVal msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.BaseStream.Position = BitConverter.ToInt32(msg, 0)
        Dim more = True
        While more
            Dim name As String, params As New List(Of SqlParam), types As New List(Of TdsType)
            more = False
            Try
                Dim nameLength = r.ReadUInt16()
                name = If(nameLength = &HFFFF, ProcIds(r.ReadUInt16()), Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)))
                r.ReadUInt16()
                While r.BaseStream.Position < msg.Length
                    Dim b = r.ReadByte()
                    If b = &H80 OrElse b >= &HFE Then more = True : Exit While
                    Dim p As New SqlParam With {.Name = Encoding.Unicode.GetString(r.ReadBytes(b * 2))}
                    If p.Name = "" Then p.Name = Nothing
                    p.IsOutput = (r.ReadByte() And 1) <> 0
                    Dim t = TdsType.Read(r)
                    p.TypeName = t.SqlName()
                    p.MaxLength = t.MaxLength()
                    p.Precision = t.Precision
                    p.Scale = t.Scale
                    p.Value = t.ReadValue(r)
                    params.Add(p)
                    types.Add(t)
                End While
            Catch ex As Exception
                Fail(ex)
                Done(&HFE, 2, 0, 0)
                Return
            End Try
            CallProcedure(name, params, types, more)
        End While
    End Sub

    Private Sub CallProcedure(ByVal name As String, ByVal params As List(Of SqlParam), ByVal types As List(Of TdsType), ByVal more As Boolean)
        inProc = True
        Dim status = 0
        Try
            Dim result = 0
            If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim args = params.Skip(2).ToList()
                If params.Count > 1 Then
                    Dim declared = Regex.Matches(Convert.ToString(params(1).Value), "@[\w@#$]+")
                    For i = 0 To Math.Min(args.Count, declared.Count) - 1
                        If args(i).Name Is Nothing Then args(i).Name = declared(i).Value
                    Next
                End If
                session.ExecuteSql(Convert.ToString(params(0).Value), args, Me)
            Else
                result = session.ExecuteProcedure(name, params, Me)
            End If
            ' RETURNSTATUS, then a RETURNVALUE for each output parameter with the type the client sent
            w.Write(Bytes(Sub(b)
                              b.Write(CByte(&H79)) : b.Write(result)
                              For i = 0 To params.Count - 1
                                  If Not params(i).IsOutput Then Continue For
                                  b.Write(CByte(&HAC)) : b.Write(CUShort(i)) : BVarChar(b, params(i).Name)
                                  b.Write(CByte(1)) : b.Write(0) : b.Write(CUShort(0))
                                  types(i).Write(b)
                                  types(i).WriteValue(b, params(i).Value)
                              Next
                          End Sub))
        Catch ex As Exception
            Fail(ex)
            status = 2
        End Try
        Done(&HFE, status Or If(more, 1, 0), 0, 0)
    End Sub

    Public Sub SendResultSet(ByVal rs As SqlResultSet) Implements IResultSink.SendResultSet
        Dim types = rs.Columns.Select(Function(c, i) TdsType.ForColumn(c, rs.Rows, i)).ToArray()
        w.Write(Bytes(Sub(b)
                          b.Write(CByte(&H81)) : b.Write(CUShort(types.Length))
                          For i = 0 To types.Length - 1
                              ' Each column goes out with user type 0 and only the nullable flag
                              ' set, whatever the engine's column allows. SQL Server sets these
                              ' flags from the column's real definition, including nullability,
                              ' identity and updatability.
                              b.Write(0) : b.Write(CUShort(1))
                              types(i).Write(b)
                              BVarChar(b, rs.Columns(i).Name)
                          Next
                          For Each row In rs.Rows
                              b.Write(CByte(&HD1))
                              For i = 0 To types.Length - 1
                                  types(i).WriteValue(b, row(i))
                              Next
                          Next
                      End Sub))
        Done(If(inProc, &HFF, &HFD), &H11, &HC1, rs.Rows.Count)
    End Sub

    Public Sub SendRowCount(ByVal count As Long) Implements IResultSink.SendRowCount
        Done(If(inProc, &HFF, &HFD), &H11, &HC3, count)
    End Sub

    Public Sub SendInfo(ByVal message As String) Implements IResultSink.SendInfo
        Notice(&HAB, 0, 1, 0, message, "", 1)
    End Sub

    ''' <summary>An ERROR token for the engine's exception: its number, or 50000 severity 16.</summary>
    Private Sub Fail(ByVal ex As Exception)
        Dim e = TryCast(ex, SqlServerException)
        If e Is Nothing Then
            Console.Error.WriteLine(ex.ToString())
            e = New SqlServerException(50000, ex.Message)
        End If
        Notice(&HAA, e.Number, e.State, e.Severity, e.Message, e.ProcName, e.LineNumber)
    End Sub

    ''' <summary>An ERROR (0xAA) or INFO (0xAB) token.</summary>
    Private Sub Notice(ByVal tokenType As Byte, ByVal number As Integer, ByVal state As Byte, ByVal severity As Byte, ByVal message As String, ByVal proc As String, ByVal line As Integer)
        Token(tokenType, Bytes(Sub(b)
                                   b.Write(number) : b.Write(state) : b.Write(severity)
                                   b.Write(CUShort(message.Length)) : b.Write(Encoding.Unicode.GetBytes(message))
                                   BVarChar(b, Environment.MachineName) : BVarChar(b, If(proc, "")) : b.Write(line)
                               End Sub))
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Private Sub Done(ByVal tokenType As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        w.Write(tokenType) : w.Write(CUShort(status)) : w.Write(CUShort(curCmd)) : w.Write(count)
    End Sub

    Private Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Token(&HE3, Bytes(Sub(b)
                              b.Write(type) : BVarChar(b, newValue) : BVarChar(b, oldValue)
                          End Sub))
    End Sub

    Private Sub Token(ByVal tokenType As Byte, ByVal body As Byte())
        w.Write(tokenType) : w.Write(CUShort(body.Length)) : w.Write(body)
    End Sub

    ''' <summary>Builds bytes apart, so that a failure halfway leaves the reply whole.</summary>
    Private Shared Function Bytes(ByVal write As Action(Of BinaryWriter)) As Byte()
        Dim ms As New MemoryStream
        write(New BinaryWriter(ms))
        Return ms.ToArray()
    End Function

    Private Shared Sub BVarChar(ByVal b As BinaryWriter, ByVal s As String)
        s = If(s, "")
        b.Write(CByte(s.Length)) : b.Write(Encoding.Unicode.GetBytes(s))
    End Sub
End Class
