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
    ''' <summary>
    ''' Opens the file and reads past its first line, so the header row never reaches readLine
    ''' callers.
    ''' </summary>
    Public Function init(ByVal fileName As String) As IO.StreamReader
        oRead = IO.File.OpenText(fileName)
        oRead.ReadLine()
        Return oRead
    End Function
    Public Function readLine() As String()
        Dim SplitChar As String = ","
        If oRead.Peek <> -1 Then
            LineIn = oRead.ReadLine()
            ReDim Fields(0)
            ' A limit of -1 keeps every field, including empty ones: "a,,c" gives three fields and
            ' fieldCount 3.
            Fields = Split(LineIn, SplitChar, -1, CompareMethod.Binary)
            fieldCount = UBound(Fields) + 1
        End If
        Return Fields

    End Function

    ''' <summary>
    ''' Call once after the last readLine; the reader kept from init is released here.
    ''' </summary>
    Public Function closeFile() As Boolean
        oRead.Close()
        Return True
    End Function

End Class
