''' <summary>
''' Reads a comma-separated text file one record at a time and turns each line into a string array.
''' init must be called first: it opens the file into oRead and drops the first line. Each readLine
''' call then reads and splits one line through SplitFields, and returns Nothing once the stream is
''' exhausted. closeFile releases the reader.
''' </summary>
Public Class CSVFileReader
    Private FSO As Object                    ' File system object
    Private TS As Object                     ' TextStream object
    Private fileName As String               ' File name
    Private fieldCount As Integer            ' Number of fiels per record
    Private status As Boolean                ' Status flag
    Private strRecord As String              ' Individual record retreived from file
    Private Fields() As String               ' Array of fields
    Private strErrMsg As String              ' Error message returned during failure
    Private fieldSeperator As String
    Private fileReader As String
    Private oRead As IO.StreamReader
    Private LineIn As String
    Public Function init(ByVal fileName As String) As IO.StreamReader
        oRead = IO.File.OpenText(fileName)
        oRead.ReadLine()
        Return oRead
    End Function
    Public Function readLine() As String()
        Dim SplitChar As String = ","
        ' Peek returns -1 at the end of the stream, so callers can loop until readLine returns
        ' Nothing and fieldCount is 0.
        If oRead.Peek <> -1 Then
            LineIn = oRead.ReadLine()
            ReDim Fields(0)
            ' Every field is kept, including empty ones: "a,,c" gives three fields and
            ' fieldCount 3.
            Fields = SplitFields(LineIn, SplitChar(0))
            fieldCount = UBound(Fields) + 1
        Else
            Fields = Nothing
            fieldCount = 0
        End If
        Return Fields

    End Function

    ''' <summary>
    ''' Walks the line once and splits on sep only outside quotes. A quote opens quoting only at the
    ''' start of a field, and a doubled quote inside quotes yields one quote. For example, "a,b",c
    ''' gives a,b and c, and "x""y" gives x"y.
    ''' </summary>
    Private Function SplitFields(ByVal line As String, ByVal sep As Char) As String()
        Dim result As New System.Collections.Generic.List(Of String)
        Dim current As New System.Text.StringBuilder()
        Dim inQuotes As Boolean = False
        Dim i As Integer = 0
        While i < line.Length
            Dim c As Char = line(i)
            If c = """"c AndAlso (inQuotes OrElse current.Length = 0) Then
                If inQuotes AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                    current.Append(""""c)
                    i += 1
                Else
                    inQuotes = Not inQuotes
                End If
            ElseIf c = sep AndAlso Not inQuotes Then
                result.Add(current.ToString())
                current.Length = 0
            Else
                current.Append(c)
            End If
            i += 1
        End While
        ' Adding the last field after the loop means an empty line still yields one empty field.
        result.Add(current.ToString())
        Return result.ToArray()
    End Function

    Public Function closeFile() As Boolean
        oRead.Close()
        Return True
    End Function

End Class
