' Part of the stand-in for Microsoft SQL Server: the TYPE_INFO of TDS values, read from RPC
' parameters and written to result columns and output parameters.
Imports System.Data.SqlTypes
Imports System.Globalization
Imports System.IO

''' <summary>A TDS type: token, maximum length (-1 for a PLP max type), precision and scale.</summary>
Public Class TdsType
    Public Token As Byte
    Public Length As Integer
    Public Precision As Byte
    Public Scale As Byte

    ''' <summary>SQL_Latin1_General_CP1_CI_AS, sent for every character type.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Ansi As Encoding = AnsiEncoding()
    Private Shared ReadOnly Day1900 As New DateTime(1900, 1, 1)

    Public Sub New(ByVal token As Byte, Optional ByVal length As Integer = 0, Optional ByVal precision As Byte = 0, Optional ByVal scale As Byte = 0)
        Me.Token = token
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
    End Sub

    Private Shared Function AnsiEncoding() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    Private ReadOnly Property IsChar As Boolean
        Get
            Return Token = &HA7 OrElse Token = &HAF OrElse Token = &HE7 OrElse Token = &HEF OrElse Token = &H23 OrElse Token = &H63
        End Get
    End Property

    Private ReadOnly Property IsUnicode As Boolean
        Get
            Return Token = &HE7 OrElse Token = &HEF OrElse Token = &H63 OrElse Token = &HF1
        End Get
    End Property

    ''' <summary>Types whose length is a USHORT (BIGVARBINARY, BIGVARCHAR, BIGBINARY, BIGCHAR, NVARCHAR, NCHAR).</summary>
    Private ReadOnly Property IsShortLength As Boolean
        Get
            Return Token = &HA5 OrElse Token = &HA7 OrElse Token = &HAD OrElse Token = &HAF OrElse Token = &HE7 OrElse Token = &HEF
        End Get
    End Property

    ''' <summary>IMAGE, TEXT and NTEXT: a LONG length.</summary>
    Private ReadOnly Property IsLongLength As Boolean
        Get
            Return Token = &H22 OrElse Token = &H23 OrElse Token = &H63
        End Get
    End Property

    Private ReadOnly Property IsPlp As Boolean
        Get
            Return Token = &HF1 OrElse (IsShortLength AndAlso Length = -1)
        End Get
    End Property

    ''' <summary>The SQL Server type name the engine sees in SqlParam.TypeName.</summary>
    Public Function SqlName() As String
        Select Case Token
            Case &H26 : Return If(Length = 1, "tinyint", If(Length = 2, "smallint", If(Length = 8, "bigint", "int")))
            Case &H68 : Return "bit"
            Case &H6A, &H6C : Return "decimal"
            Case &H6D : Return If(Length = 4, "real", "float")
            Case &H6E : Return If(Length = 4, "smallmoney", "money")
            Case &H6F : Return If(Length = 4, "smalldatetime", "datetime")
            Case &H28 : Return "date"
            Case &H29 : Return "time"
            Case &H2A : Return "datetime2"
            Case &H24 : Return "uniqueidentifier"
            Case &HE7 : Return "nvarchar"
            Case &HEF : Return "nchar"
            Case &HA7 : Return "varchar"
            Case &HAF : Return "char"
            Case &H23 : Return "text"
            Case &H63 : Return "ntext"
            Case &HF1 : Return "xml"
            Case &HAD : Return "binary"
            Case &H22 : Return "image"
            Case Else : Return "varbinary"
        End Select
    End Function

    ''' <summary>Characters for character types, bytes for binary types, -1 for max, 0 otherwise.</summary>
    Public Function MaxLength() As Integer
        If IsPlp OrElse IsLongLength Then Return -1
        If Not IsShortLength Then Return 0
        Return If(IsUnicode, Length \ 2, Length)
    End Function

    ''' <summary>Reads a TYPE_INFO as SqlClient sends it for an RPC parameter.</summary>
    Public Shared Function Read(ByVal r As BinaryReader) As TdsType
        Dim t As New TdsType(r.ReadByte())
        Select Case t.Token
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F : t.Length = r.ReadByte()
            Case &H6A, &H6C : t.Length = r.ReadByte() : t.Precision = r.ReadByte() : t.Scale = r.ReadByte()
            Case &H29, &H2A : t.Scale = r.ReadByte()
            Case &H28
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF
                t.Length = r.ReadUInt16()
                If t.Length = &HFFFF Then t.Length = -1
            Case &H22, &H23, &H63 : t.Length = r.ReadInt32()
            Case &HF1
                t.Length = -1
                If r.ReadByte() <> 0 Then Throw New NotSupportedException("xml parameters with a schema collection are not supported")
            ' Types not listed here are refused, while SQL Server accepts them as RPC parameters.
            ' These include datetimeoffset, sql_variant and table-valued parameters.
            Case Else : Throw New NotSupportedException("TDS type 0x" & t.Token.ToString("X2") & " is not supported")
        End Select
        ' The parameter's collation is read past and not used, and varchar, char and text values
        ' are always decoded as code page 1252. SQL Server decodes them with the code page of the
        ' collation the client sent.
        If t.IsChar Then r.ReadBytes(5)
        Return t
    End Function

    Public Sub Write(ByVal w As BinaryWriter)
        w.Write(Token)
        Select Case Token
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F : w.Write(CByte(Length))
            Case &H6A, &H6C : w.Write(CByte(Length)) : w.Write(Precision) : w.Write(Scale)
            Case &H29, &H2A : w.Write(Scale)
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF : w.Write(CUShort(If(Length = -1, &HFFFF, Length)))
            Case &H22, &H23, &H63 : w.Write(Length)
            Case &HF1 : w.Write(CByte(0))
        End Select
        If IsChar Then w.Write(Collation)
    End Sub

    ''' <summary>The type a result column is sent as (see SqlColumn.TypeName); long strings and
    ''' binaries go as PLP max types.</summary>
    Public Shared Function ForColumn(ByVal c As SqlColumn, ByVal rows As List(Of Object()), ByVal i As Integer) As TdsType
        Dim name = If(c.TypeName, "").ToLowerInvariant()
        If name.Contains("(") Then name = name.Substring(0, name.IndexOf("(")).Trim()
        Dim sample = rows.Select(Function(row) row(i)).FirstOrDefault(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull)
        If name = "" Then name = InferName(sample)
        Select Case name
            Case "int" : Return New TdsType(&H26, 4)
            Case "bigint" : Return New TdsType(&H26, 8)
            Case "smallint" : Return New TdsType(&H26, 2)
            Case "tinyint" : Return New TdsType(&H26, 1)
            Case "bit" : Return New TdsType(&H68, 1)
            Case "decimal", "numeric"
                Dim p = Math.Min(38, Math.Max(CInt(c.Precision), Math.Max(1, CInt(c.Scale))))
                ' Decimal columns always go out with the largest length, 17 bytes, whereas SQL
                ' Server sends 5, 9, 13 or 17 according to the precision.
                Return New TdsType(&H6A, 17, CByte(p), c.Scale)
            Case "money" : Return New TdsType(&H6E, 8)
            Case "smallmoney" : Return New TdsType(&H6E, 4)
            Case "float" : Return New TdsType(&H6D, 8)
            Case "real" : Return New TdsType(&H6D, 4)
            ' Date, datetime2 and smalldatetime columns are all sent as 8-byte datetime, so the
            ' client sees datetime with 1/300-second steps. SQL Server sends date and datetime2 as
            ' their own types and smalldatetime as a 4-byte datetime.
            Case "datetime", "smalldatetime", "date", "datetime2" : Return New TdsType(&H6F, 8)
            Case "uniqueidentifier" : Return New TdsType(&H24, 16)
            Case "varbinary", "binary", "image", "timestamp", "rowversion"
                Dim big = name = "image" OrElse c.MaxLength <= 0 OrElse c.MaxLength > 8000 OrElse
                    rows.Any(Function(row) TypeOf row(i) Is Byte() AndAlso CType(row(i), Byte()).Length > 8000)
                ' Binary, image, timestamp and rowversion columns all go out as varbinary, using
                ' max for image or for lengths over 8000. SQL Server sends binary, timestamp and
                ' rowversion as fixed-length binary and image as its own type.
                Return New TdsType(&HA5, If(big, -1, c.MaxLength))
            Case Else
                Dim big = name = "text" OrElse name = "ntext" OrElse c.MaxLength <= 0 OrElse c.MaxLength > 4000 OrElse
                    rows.Any(Function(row) TypeOf row(i) Is String AndAlso CStr(row(i)).Length > 4000)
                ' Every remaining name goes out as nvarchar, including char, varchar, text and
                ' ntext, and becomes max when over 4000 characters, so clients always see Unicode
                ' strings. SQL Server sends each as its own type, for example varchar as an 8-bit
                ' character type.
                Return New TdsType(&HE7, If(big, -1, c.MaxLength * 2))
        End Select
    End Function

    ''' <summary>A column type for a value when the engine gave none.</summary>
    Private Shared Function InferName(ByVal v As Object) As String
        If TypeOf v Is Integer Then Return "int"
        If TypeOf v Is Long Then Return "bigint"
        If TypeOf v Is Short Then Return "smallint"
        If TypeOf v Is Byte Then Return "tinyint"
        If TypeOf v Is Boolean Then Return "bit"
        If TypeOf v Is Double Then Return "float"
        If TypeOf v Is Single Then Return "real"
        If TypeOf v Is DateTime Then Return "datetime"
        If TypeOf v Is Guid Then Return "uniqueidentifier"
        If TypeOf v Is Byte() Then Return "varbinary"
        Return "nvarchar"
    End Function

    ''' <summary>Reads a parameter value (TYPE_VARBYTE) of this type; NULL is DBNull.Value.</summary>
    Public Function ReadValue(ByVal r As BinaryReader) As Object
        Dim data As Byte()
        If IsPlp Then
            If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
            Dim ms As New MemoryStream
            Do
                Dim n = r.ReadInt32()
                If n = 0 Then Exit Do
                ms.Write(r.ReadBytes(n), 0, n)
            Loop
            data = ms.ToArray()
        ElseIf IsShortLength Then
            Dim n = r.ReadUInt16()
            If n = &HFFFF Then Return DBNull.Value
            data = r.ReadBytes(n)
        ElseIf IsLongLength Then
            Dim n = r.ReadInt32()
            If n = -1 Then Return DBNull.Value
            data = r.ReadBytes(n)
        Else
            Dim n = r.ReadByte()
            If n = 0 Then Return DBNull.Value
            data = r.ReadBytes(n)
        End If
        Select Case Token
            Case &H26
                Select Case data.Length
                    Case 1 : Return data(0)
                    Case 2 : Return BitConverter.ToInt16(data, 0)
                    Case 8 : Return BitConverter.ToInt64(data, 0)
                    Case Else : Return BitConverter.ToInt32(data, 0)
                End Select
            Case &H68 : Return data(0) <> 0
            Case &H6A, &H6C
                Dim bits(3) As Integer
                For k = 0 To Math.Min(4, (data.Length - 1) \ 4) - 1
                    bits(k) = BitConverter.ToInt32(data, 1 + k * 4)
                Next
                Return New SqlDecimal(38, Scale, data(0) = 1, bits).Value
            Case &H6D : Return If(data.Length = 4, CObj(BitConverter.ToSingle(data, 0)), BitConverter.ToDouble(data, 0))
            Case &H6E
                If data.Length = 4 Then Return BitConverter.ToInt32(data, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(data, 0)) << 32) Or BitConverter.ToUInt32(data, 4)) / 10000D
            Case &H6F
                If data.Length = 4 Then Return Day1900.AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                Return Day1900.AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(data, 4) * 10 / 3.0))
            Case &H28 : Return DateTime.MinValue.AddDays(LittleEndian(data, 0, 3))
            Case &H29 : Return TimeSpan.FromTicks(LittleEndian(data, 0, data.Length) * CLng(10 ^ (7 - Scale)))
            Case &H2A
                Return DateTime.MinValue.AddDays(LittleEndian(data, data.Length - 3, 3)).AddTicks(LittleEndian(data, 0, data.Length - 3) * CLng(10 ^ (7 - Scale)))
            Case &H24 : Return New Guid(data)
            Case &HE7, &HEF, &H63, &HF1 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23 : Return Ansi.GetString(data)
            Case Else : Return data
        End Select
    End Function

    Private Shared Function LittleEndian(ByVal data As Byte(), ByVal start As Integer, ByVal count As Integer) As Long
        Dim v As Long = 0
        For k = count - 1 To 0 Step -1
            v = (v << 8) Or data(start + k)
        Next
        Return v
    End Function

    ''' <summary>Writes a value (TYPE_VARBYTE) of this type, converting the engine's value to it.</summary>
    Public Sub WriteValue(ByVal w As BinaryWriter, ByVal v As Object)
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            If IsPlp Then
                w.Write(UInt64.MaxValue)
            ElseIf IsShortLength Then
                w.Write(UShort.MaxValue)
            ElseIf IsLongLength Then
                w.Write(-1)
            Else
                w.Write(CByte(0))
            End If
            Return
        End If
        Dim data = Encode(v)
        If IsPlp Then
            w.Write(CLng(data.Length))
            If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
            w.Write(0)
        ElseIf IsShortLength Then
            w.Write(CUShort(data.Length)) : w.Write(data)
        ElseIf IsLongLength Then
            w.Write(data.Length) : w.Write(data)
        Else
            w.Write(CByte(data.Length)) : w.Write(data)
        End If
    End Sub

    Private Function Encode(ByVal v As Object) As Byte()
        Dim inv = CultureInfo.InvariantCulture
        Select Case Token
            Case &H26
                Select Case Length
                    Case 1 : Return {Convert.ToByte(v, inv)}
                    Case 2 : Return BitConverter.GetBytes(Convert.ToInt16(v, inv))
                    Case 8 : Return BitConverter.GetBytes(Convert.ToInt64(v, inv))
                    Case Else : Return BitConverter.GetBytes(Convert.ToInt32(v, inv))
                End Select
            Case &H68 : Return {If(Convert.ToBoolean(v, inv), CByte(1), CByte(0))}
            Case &H6A, &H6C
                Dim d = SqlDecimal.ConvertToPrecScale(New SqlDecimal(Convert.ToDecimal(v, inv)), 38, Scale)
                Dim data(16) As Byte
                data(0) = If(d.IsPositive, CByte(1), CByte(0))
                For k = 0 To 3
                    BitConverter.GetBytes(d.Data(k)).CopyTo(data, 1 + k * 4)
                Next
                Return data
            Case &H6D : Return If(Length = 4, BitConverter.GetBytes(Convert.ToSingle(v, inv)), BitConverter.GetBytes(Convert.ToDouble(v, inv)))
            Case &H6E
                Dim m = CLng(Decimal.Round(Convert.ToDecimal(v, inv) * 10000D))
                If Length = 4 Then Return BitConverter.GetBytes(CInt(m))
                Return BitConverter.GetBytes(CInt(m >> 32)).Concat(BitConverter.GetBytes(CUInt(m And &HFFFFFFFFL))).ToArray()
            Case &H6F
                Dim d = Convert.ToDateTime(v, inv)
                Dim days = (d.Date - Day1900).Days
                If Length = 4 Then Return BitConverter.GetBytes(CUShort(days)).Concat(BitConverter.GetBytes(CUShort(Math.Round(d.TimeOfDay.TotalMinutes)))).ToArray()
                Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300L * 86400 Then days += 1 : ticks -= 300L * 86400
                Return BitConverter.GetBytes(days).Concat(BitConverter.GetBytes(CUInt(ticks))).ToArray()
            Case &H28, &H29, &H2A
                Dim d = If(TypeOf v Is TimeSpan, DateTime.MinValue.Add(CType(v, TimeSpan)), Convert.ToDateTime(v, inv))
                Dim size = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim time = BitConverter.GetBytes(d.TimeOfDay.Ticks \ CLng(10 ^ (7 - Scale))).Take(size)
                Dim day = BitConverter.GetBytes((d.Date - DateTime.MinValue).Days).Take(3)
                Return If(Token = &H28, day, If(Token = &H29, time, time.Concat(day))).ToArray()
            Case &H24 : Return If(TypeOf v Is Guid, CType(v, Guid), New Guid(Convert.ToString(v, inv))).ToByteArray()
            Case &HA5, &HAD, &H22 : Return If(TypeOf v Is Byte(), CType(v, Byte()), Ansi.GetBytes(Convert.ToString(v, inv)))
        End Select
        Dim s = If(TypeOf v Is Byte(), Ansi.GetString(CType(v, Byte())), Convert.ToString(v, inv))
        If Token = &HAF Then s = s.PadRight(Length)
        If Token = &HEF Then s = s.PadRight(Length \ 2)
        Return If(IsUnicode, Encoding.Unicode.GetBytes(s), Ansi.GetBytes(s))
    End Function
End Class
