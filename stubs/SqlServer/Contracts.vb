' Stand-in for Microsoft SQL Server: the types that join the TDS front end (Tds*.vb, Program.vb)
' to the T-SQL engine (Engine*.vb), which runs the work on PostgreSQL.

''' <summary>A column of a result set, typed as SQL Server would type it.</summary>
Public Class SqlColumn
    Public Name As String
    ''' <summary>int, bigint, smallint, tinyint, bit, decimal, money, float, real, char, varchar,
    ''' nvarchar, nchar, text, ntext, datetime, uniqueidentifier, varbinary</summary>
    Public TypeName As String
    Public Precision As Byte = 18
    Public Scale As Byte = 0
    ''' <summary>Characters (or bytes) for char/varchar/nvarchar/varbinary; -1 or 0 for max.</summary>
    Public MaxLength As Integer = 4000
End Class

''' <summary>One result set, buffered. Values are .NET values (Integer, Long, Short, Byte,
''' Boolean, Decimal, Double, Single, String, DateTime, Guid, Byte()) or DBNull.Value.</summary>
Public Class SqlResultSet
    Public Columns As New List(Of SqlColumn)
    Public Rows As New List(Of Object())
End Class

''' <summary>A parameter of an RPC call or of sp_executesql. Name keeps its @; an unnamed
''' parameter (positional) has Name Nothing. After the call the engine writes output values back
''' into Value.</summary>
Public Class SqlParam
    Public Name As String
    Public TypeName As String
    Public Precision As Byte
    Public Scale As Byte
    Public MaxLength As Integer
    Public Value As Object
    Public IsOutput As Boolean
End Class

''' <summary>An error the client sees as a SqlException with this number.</summary>
Public Class SqlServerException
    Inherits Exception
    Public Number As Integer
    Public Severity As Byte
    Public State As Byte = 1
    Public ProcName As String = ""
    Public LineNumber As Integer = 1
    Public Sub New(ByVal number As Integer, ByVal message As String, Optional ByVal severity As Byte = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

''' <summary>Where the engine sends what a batch or call produces, in order.</summary>
Public Interface IResultSink
    ''' <summary>A result set, followed by its DONE (DONEINPROC inside a procedure) with the row count.</summary>
    Sub SendResultSet(ByVal rs As SqlResultSet)
    ''' <summary>A statement that changed rows (INSERT/UPDATE/DELETE), when NOCOUNT is off: DONE(INPROC) with that count.</summary>
    Sub SendRowCount(ByVal count As Long)
    ''' <summary>A PRINT or informational message (severity 0..10).</summary>
    Sub SendInfo(ByVal message As String)
End Interface

''' <summary>The engine side of one client connection (one PostgreSQL connection each).</summary>
Public Interface ISqlSession
    Inherits IDisposable
    ''' <summary>Database named at login (Initial Catalog); may be ignored.</summary>
    Property Database As String
    ''' <summary>Runs a T-SQL batch.</summary>
    Sub ExecuteBatch(ByVal sql As String, ByVal sink As IResultSink)
    ''' <summary>Runs a stored procedure; returns its return status; writes output parameters back.</summary>
    Function ExecuteProcedure(ByVal name As String, ByVal params As List(Of SqlParam), ByVal sink As IResultSink) As Integer
    ''' <summary>sp_executesql: a T-SQL text with declared parameters; writes output parameters back.</summary>
    Sub ExecuteSql(ByVal sql As String, ByVal params As List(Of SqlParam), ByVal sink As IResultSink)
End Interface
